''' <summary>
''' Writes timestamped entries to a single shared application log; each writeLog overload swallows
''' its own failures so logging cannot throw to the caller, and the exception overload logs the
''' exception and then its full text.
''' </summary>
Public Class SDLog
    Private Shared logOutPath As String
	'ワーカースレッドの My.Application は別の Log を作り、Mono ではそれが同じログファイルを開けないため、最初の Log を使い続ける。
	Private Shared ReadOnly applicationLog As Logging.Log = My.Application.Log

	Shared Sub init(ByVal logOutPath As String)
		SDLog.logOutPath = logOutPath
	End Sub

	Shared Sub writeLog(ByVal msg As String)
		Try
			applicationLog.WriteEntry("[" & DateTime.Now & "] " & msg)
		Catch ex As Exception
			'何もしない
		End Try
	End Sub

	Shared Sub writeLog(ByVal ex As Exception)
		Try
			applicationLog.WriteException(ex)
			applicationLog.WriteEntry("[" & DateTime.Now & "] " & ex.ToString)
		Catch e As Exception
			'何もしない
		End Try
	End Sub

End Class
