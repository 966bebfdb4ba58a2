''' <summary>
''' Form that checks for and applies game updates. On load it reads the saved settings, confirms
''' that the data folder and DotNetZip.dll sit beside the executable, and shows the local
''' repository's game info; it can also query the server at once. confirmUpdate builds a request URL
''' from the server text box, the game id and the local version, then fetches the server repository
''' and compares versions. The update button then fetches the patch list and shows ProgressDialog
''' modally. If that dialog returns OK, the local repository is rewritten with the server's version
''' and last-update values. isModified tracks unapplied setting edits, which are checked when the
''' form closes.
''' </summary>
Public Class Form1

    ''' <summary>
    ''' Used with Me.Invoke in startUpdate to run showProgress on the form's thread; Invoke waits
    ''' for it to return, so isUpdated is already set when startUpdate finishes.
    ''' </summary>
    Private Delegate Sub showProgressDelegate(ByVal patchInfoList As ArrayList)


    '***************************************************
    'フィールド
    '***************************************************

    '更新状態を表す定数
    Public Const CODE_CAN_UPDATE_FILE As Integer = 2
    Public Const CODE_CAN_NOT_UPDATE_FILE As Integer = 3
    Public Const CODE_UPDATING_HAS_BEEN_FINISHED As Integer = 4
    Public Const CODE_CONFIGURATION_IS_NOT_APPLYING As Integer = 5
    Public Const CODE_SERVER_REPOSITORY_HAS_BEEN_UPDATED As Integer = 7
    Public Const CODE_CONFIRM_INSTALLING As Integer = 8


    '入力値エラー(1XX)####################################
    Public Const CODE_NO_GAME_DATA As Integer = 103
    Public Const CODE_NO_DLL_FILE As Integer = 104
    '通信エラー(2XX)######################################
    Public Const CODE_SERVER_ERROR_RECEIVED As Integer = 201
    Public Const CODE_SERVER_REPOSITORY_NOT_FOUND As Integer = 204
    '変換処理エラー(2XX)##################################
    Public Const CODE_CAN_NOT_DELETE_FILE As Integer = 205
    Public Const CODE_CAN_NOT_WRITE_FILE As Integer = 207
    Public Const CODE_FAILED_TO_UNZIP As Integer = 208
    '内部エラー(3XX)######################################
    Public Const CODE_INVALID_SERVER_REPOSITORY As Integer = 300

    Public Const CODE_INTERNAL_ERROR As Integer = 900

    Public Const STATE_NEW_VERSION As String = "最新バージョン"
    Public Const STATE_UPDATE_AVAILABLE As String = "アップデート可能"
    Public Const STATE_UPDATE_COMPLETE As String = "アップデート完了"

    ''' <summary>
    ''' The server setting is joined directly in front of this path with no separator added, so a
    ''' server value without a trailing slash runs straight into "services".
    ''' </summary>
    Public Const REPOSITORY_NAME As String = "services/GetNewVersionInfo.php"

    Public Const TMP_DIR As String = "tmp"
    Public Const DATA_DIR As String = "data"
    Private Const DLL_NAME As String = "DotNetZip.dll"

    '設定変更時の初期値。後でセットする。
    Public DOWNLOAD_FOLDER_PATH As String = System.IO.Directory.GetCurrentDirectory & "\downloaded\"

    '設定が変更されたかどうかを表すフラグ
    Private isModified As Boolean = False
    ''' <summary>
    ''' localRepository is read from the repository file beside the executable; serverRepository is
    ''' filled by confirmUpdate and is read later by the update button.
    ''' </summary>
    Private localRepository As Repository
    Private serverRepository As Repository
    ''' <summary>
    ''' First taken from settings, then overwritten in loadRepository by the first identifier in the
    ''' local repository.
    ''' </summary>
    Private gameIdentifier As String

    Private isUpdateWithLoad As Boolean = False
    ''' <summary>
    ''' Set by showProgress from the dialog result and checked right after startUpdate returns.
    ''' </summary>
    Private isUpdated As Boolean = False

    '***************************************************
    'メソッド
    '***************************************************

    'フォームロード時の処理
    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim message As New SDMessage

        Try

            writeLog("【Start】星屑アップデータを開始します。")
            '設定情報の読み込み
            loadSettings()
            ' Assigning the text box and check box in loadSettings raises the change handler,
            ' which sets isModified; resetting it here stops the close prompt from firing when
            ' nothing was edited.
            isModified = False
            ButtonSettingApply.Enabled = False

            'データフォルダの存在チェック
            If Not System.IO.Directory.Exists(My.Application.Info.DirectoryPath & "\" & DATA_DIR) Then
                ' Either missing item ends the form before the repository is read, so later
                ' handlers never run against a missing data folder.
                message.showErrorMessage(CODE_NO_GAME_DATA)
                Call writeLog(message.getMessage(CODE_NO_GAME_DATA))
                Call Me.Close()
                Exit Sub
            End If

            '必要なライブラリの存在チェック
            If Not System.IO.File.Exists(My.Application.Info.DirectoryPath & "\" & DLL_NAME) Then
                message.showErrorMessage(CODE_NO_DLL_FILE, DLL_NAME)
                Call writeLog(message.getMessage(CODE_NO_DLL_FILE, DLL_NAME))
                Call Me.Close()
                Exit Sub
            End If

            '保存されているレポジトリを読み込む
            Call loadRepository()

            'すぐに接続する設定になっていたら更新情報をサーバから取得する。
            If (isUpdateWithLoad) Then
                confirmUpdate()
            End If

        Catch sdEx As SDException
            ' SDException codes are shown directly; any other exception gets a generic message,
            ' and the form closes in both cases.
            message.showErrorMessage(sdEx.getErrorCode())
            Call writeLog(sdEx)
            Call writeLog(message.getMessage(sdEx.getErrorCode()))
            Call Me.Close()
        Catch ex As Exception
            message.showErrorMessage("プログラムエラーが発生しました。" & vbLf & "ログを開発元に送付すると、不具合が修正されるかもしれません。" & vbLf & vbLf & "【詳細】" & ex.Message)
            Call writeLog(ex)
            Call Me.Close()
        End Try

    End Sub

    Private Sub loadSettings()
        '設定値の取得
        TextBoxValueServer.Text = My.Settings.server
        isUpdateWithLoad = My.Settings.autoReception
        CheckBoxAutoConection.Checked = isUpdateWithLoad
        gameIdentifier = My.Settings.gameIdentifier
        TextBoxValueServer.ReadOnly = My.Settings.serverValueReadOnly

    End Sub

    Private Sub loadRepository()
        ' Reading this file can throw; that is caught by Form1_Load's handlers, which close the
        ' form.
        localRepository = New Repository(My.Application.Info.DirectoryPath & "\" & My.Settings.repositoryName)
        gameIdentifier = localRepository.getGameIdentifier(0)
        LabelValueName.Text = localRepository.getGameTitle(gameIdentifier)
        LabelValuePreVersion.Text = localRepository.getGameVersion(gameIdentifier)
        LabelValueLastUpdate.Text = localRepository.getGameLastUpdate(gameIdentifier)
    End Sub

    'フォームクロース時の処理
    Private Sub Form1_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        If (isModified) Then
            Dim message As New SDMessage
            Dim result As MsgBoxResult
            ' Only the answer No cancels the close; any other answer lets the form close with the
            ' edits unapplied.
            result = message.showConfirmMessage(CODE_CONFIGURATION_IS_NOT_APPLYING)

            If result = MsgBoxResult.No Then
                e.Cancel = True
            End If

        End If
    End Sub

    '設定変更を認識するメソッド。
    Private Sub TextBoxValueServer_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBoxValueServer.TextChanged, CheckBoxAutoConection.CheckedChanged
        ' Shared by the text box and the check box, so an edit to either one arms the apply button
        ' and the close prompt.
        isModified = True
        ButtonSettingApply.Enabled = True
    End Sub

    '設定適応時の処理
    Private Sub ButtonSettingApply_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonSettingApply.Click
        My.Settings.server = TextBoxValueServer.Text
        My.Settings.autoReception = CheckBoxAutoConection.Checked
        ButtonSettingApply.Enabled = False
        isModified = False
    End Sub


    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        confirmUpdate()
    End Sub

    'サーバへの接続要求を行うメソッド
    Private Sub confirmUpdate()
        'サーバ上のレポジトリのURLを生成。
        Dim repositoryURL As String = TextBoxValueServer.Text & REPOSITORY_NAME & "?gameid=" & _
            gameIdentifier & "&version=" & localRepository.getGameVersion(gameIdentifier)
        Dim message As New SDMessage
        Try
            Call writeLog(repositoryURL & "を取得します。")
            serverRepository = New Repository(repositoryURL)

            Call writeLog(serverRepository.getGameTitle(gameIdentifier))

            ' System.Version compares numerically part by part, so "1.10" counts as newer than
            ' "1.9". A malformed version string throws and reaches the last catch, which reports
            ' it as code 201. An equal or older server version takes the Else branch.
            If New Version(localRepository.getGameVersion(gameIdentifier)) < New Version(serverRepository.getGameVersion(gameIdentifier)) Then
                message.showOkMessage(CODE_CAN_UPDATE_FILE)
                LabelValueState.Text = STATE_UPDATE_AVAILABLE
                LabelValueNewVersion.Text = serverRepository.getGameVersion(gameIdentifier)
                TextBoxValueUpdateDetail.Text = serverRepository.getGameUpdateInfo(gameIdentifier)
                ' Within this file the update button is enabled only here, after serverRepository
                ' has loaded successfully.
                ButtonValueUpdate.Enabled = True
            Else
                message.showOkMessage(CODE_CAN_NOT_UPDATE_FILE)
                LabelValueState.Text = STATE_NEW_VERSION
            End If

        Catch sdEx As SDException
            Dim errorcode As Integer

            ' A missing repository is reported with the URL that was tried; code 201 carries the
            ' underlying exception as its error object; every other code is shown as an invalid
            ' server repository (300).
            If sdEx.getErrorCode = Repository.CODE_NO_REPOSITORY Then
                errorcode = CODE_SERVER_REPOSITORY_NOT_FOUND
                message.showErrorMessage(errorcode, repositoryURL)
            ElseIf sdEx.getErrorCode = CODE_SERVER_ERROR_RECEIVED Then
                errorcode = CODE_SERVER_ERROR_RECEIVED
                Dim ex As Exception = CType(sdEx.getErrorObject(), Exception)
                message.showErrorMessage(sdEx.getErrorCode(), ex.Message)
            Else
                errorcode = CODE_INVALID_SERVER_REPOSITORY
                message.showErrorMessage(errorcode, sdEx.Message)
            End If
            Call writeLog(sdEx)
            Call writeLog(message.getMessage(errorcode, sdEx.Message))

        Catch ex As System.Net.WebException
            ' The SDException is only built to supply code 201 for the message and log; it is not
            ' thrown.
            Dim wrappedException As New SDException(CODE_SERVER_ERROR_RECEIVED)

            message.showErrorMessage(wrappedException.getErrorCode(), ex.Message)

            Call writeLog(ex)
            Call writeLog(message.getMessage(wrappedException.getErrorCode(), ex.Message))

        Catch ex As Exception
            Dim wrappedException As New SDException(CODE_SERVER_ERROR_RECEIVED)

            message.showErrorMessage(wrappedException.getErrorCode(), ex.Message)

            Call writeLog(ex)
            ' The log gets ex.ToString, which includes the stack trace, while the dialog shows
            ' only ex.Message.
            Call writeLog(message.getMessage(wrappedException.getErrorCode(), ex.ToString))

        End Try

    End Sub

    Private Sub ButtonValueUpdate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonValueUpdate.Click
        Dim message As New SDMessage
        Try

            'アップデートを開始する。
            Call startUpdate()
            ' If the progress dialog closed with anything other than OK, the repository file and
            ' the labels are left untouched.
            If Not isUpdated Then Exit Sub

            '更新開始に伴い、更新ボタンを使用不能に
            ButtonValueUpdate.Enabled = False

            'Form1_Loadメソッド同様、アップデート後にもrepositoryファイルの再作成が必要になる。
            '再作成時に使用する変数を用意する。
            Dim version As String = serverRepository.getGameVersion(gameIdentifier)
            Dim lastUpdate As String = serverRepository.getGameLastUpdate(gameIdentifier)

            'XMLファイルにアップデート後の状態を書き込む
            localRepository.setGameInfo(gameIdentifier, version, lastUpdate)

            Call localRepository.save(My.Application.Info.DirectoryPath & "\" & My.Settings.repositoryName)

            '画面を同期する。
            LabelValueState.Text = STATE_UPDATE_COMPLETE
            LabelValueNewVersion.Text = ""
            TextBoxValueUpdateDetail.Text = ""
            LabelValuePreVersion.Text = version
            LabelValueLastUpdate.Text = lastUpdate
            ButtonValueUpdate.Enabled = False


            message.showOkMessage(CODE_UPDATING_HAS_BEEN_FINISHED)

        Catch ex As Exception

            ' Any failure here, including one from startUpdate or save, is reported as internal
            ' error 900 rather than being thrown.
            Dim wrappedException As New SDException(CODE_INTERNAL_ERROR)

            message.showErrorMessage(wrappedException.getErrorCode(), ex.Message)

            Call writeLog(ex)
            Call writeLog(message.getMessage(wrappedException.getErrorCode(), ex.ToString))

        End Try
    End Sub

    Private Sub startUpdate()
        Dim asynchronous As showProgressDelegate = AddressOf showProgress

        Call writeLog("アップデートを開始します。")

        '更新対象のリストを取得し、取得したリストをもとに更新処理を実行する
        Dim patchInfoList As ArrayList = serverRepository.getPatchList(gameIdentifier)

        Me.Invoke(asynchronous, New Object() {patchInfoList})
    End Sub

    Private Sub showProgress(ByVal patchInfoList As ArrayList)
        Dim dialog As New ProgressDialog

        dialog.setPatchInfoList(patchInfoList)
        ' The dialog gets absolute tmp and data paths under the executable's folder, the same data
        ' folder that Form1_Load checked.
        dialog.setTmpDirectory(My.Application.Info.DirectoryPath & "\" & TMP_DIR)
        dialog.setDataDirectory(My.Application.Info.DirectoryPath & "\" & DATA_DIR)

        ' Only DialogResult.OK counts as success; a cancel or any other result leaves isUpdated
        ' False.
        isUpdated = (dialog.ShowDialog(Me) = Windows.Forms.DialogResult.OK)
    End Sub

End Class
