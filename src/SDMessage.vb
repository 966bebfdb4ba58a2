''' <summary>
''' Maps numeric message codes to user-facing Japanese texts and shows them in message boxes. Codes
''' 2–8 are information and confirmations, 101–104 local problems, 201–208 connection, file and
''' input problems, 300 a broken server repository and 900 an internal error. Each box prefixes the
''' code with INFO or ERROR, e.g. ERROR102. The overloads taking a string replace $1 with the
''' caller's detail, so showErrorMessage(201, "timeout") shows the connection failure text with
''' timeout in place of $1. showConfirmMessage returns the Yes or No the user chose.
''' </summary>
Public Class SDMessage

    Private MSG_MAP As Hashtable = New Hashtable

    Sub New()
        MSG_MAP.Add(2, "新しいバージョンが見つかりました.")
        MSG_MAP.Add(3, "インストールデータは最新バージョンです.")
        MSG_MAP.Add(4, "最新バージョンへのアップデートが完了しました.")
        MSG_MAP.Add(5, "変更した設定が反映されませんが、" & vbNewLine & "このままプログラムを終了してもよろしいですか？")
        MSG_MAP.Add(6, "処理を中断してもよろしいですか？")
        MSG_MAP.Add(7, "更新確認時よりも新しいバージョンが見つかりました。" & vbNewLine & "アップデート処理は自動的に最新バージョンを取得します。")
        MSG_MAP.Add(8, "インストールの準備ができました。" & vbNewLine & "インストール処理を実行してもよろしいですか？")

        MSG_MAP.Add(101, "ローカルリポジトリが存在しません.")
        MSG_MAP.Add(102, "ローカルリポジトリが壊れています.")
        MSG_MAP.Add(103, "ゲームデータが存在しません.")
        MSG_MAP.Add(104, "必要なDLLファイルが存在しません.[DLLファイル=$1]")

        MSG_MAP.Add(201, "サーバとの接続に失敗しました.[エラー内容=$1]")
        MSG_MAP.Add(204, "サーバリポジトリが存在しません.[ファイル=$1]")
        MSG_MAP.Add(205, "一時ファイルの削除に失敗しました.")
        MSG_MAP.Add(206, "不正な値が入力されました.[項目名=$1]")
        MSG_MAP.Add(207, "ファイルの書き込みに失敗しました.")
        MSG_MAP.Add(208, "パッチの展開に失敗しました.[内容=$1]")

        MSG_MAP.Add(300, "サーバリポジトリが壊れています.")

        MSG_MAP.Add(900, "内部エラーが発生しました.[内容=$1]")
    End Sub

    Public Sub showOkMessage(ByVal msgCode As Integer)
        MsgBox("INFO" & msgCode & " " & MSG_MAP.Item(msgCode), MsgBoxStyle.Information, "INFO" & msgCode & " ")
    End Sub

    Public Sub showErrorMessage(ByVal msgCode As Integer)
        MsgBox("ERROR" & msgCode & " " & MSG_MAP.Item(msgCode), MsgBoxStyle.Critical, "ERROR" & msgCode & " ")
    End Sub
    Public Sub showErrorMessage(ByVal msgCode As Integer, ByVal msgObject As String)
        Dim baseMsg As Object = MSG_MAP.Item(msgCode)
        baseMsg = Replace(baseMsg, "$1", msgObject)

        MsgBox("ERROR" & msgCode & " " & baseMsg, MsgBoxStyle.Critical, "ERROR" & msgCode & " ")
    End Sub

    Public Function showConfirmMessage(ByVal msgCode) As MsgBoxResult
        Return MsgBox("INFO" & msgCode & " " & MSG_MAP.Item(msgCode), MsgBoxStyle.YesNo Or MsgBoxStyle.Information, "INFO" & msgCode & " ")
    End Function

    Public Sub showErrorMessage(ByVal msg As Object)
        MsgBox("ERROR " & msg, MsgBoxStyle.Critical, "ERROR")
    End Sub

    Public Function getMessage(ByVal msgCode As Integer, Optional ByVal msgObject As String = "") As String
        Dim baseMsg As Object = MSG_MAP.Item(msgCode)
        baseMsg = Replace(baseMsg, "$1", msgObject)

        Return baseMsg
    End Function

End Class
