Public Class SDLog
    Private Shared logOutPath As String

	Shared Sub init(ByVal logOutPath As String)
		logOutPath = logOutPath
	End Sub

	''' <summary>
	''' Any logging failure is swallowed so that logging never interrupts the caller.
	''' </summary>
	Shared Sub writeLog(ByVal msg As String)
		Try
			My.Application.Log.WriteEntry("[" & DateTime.Now & "] " & msg)
		Catch ex As Exception
			'何もしない
		End Try
	End Sub

	Shared Sub writeLog(ByVal ex As Exception)
		Try
			' The exception is written twice: once as an exception entry and once as a timestamped
			' text line.
			My.Application.Log.WriteException(ex)
			My.Application.Log.WriteEntry("[" & DateTime.Now & "] " & ex.ToString)
		Catch e As Exception
			'何もしない
		End Try
	End Sub

End Class
