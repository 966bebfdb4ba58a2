Imports System
Imports System.Collections
Imports System.IO
Imports System.Net
Imports System.Threading
Imports Ionic.Zip

''' <summary>
''' Dialog that runs an update on a worker thread. On load it wipes and recreates the temp folder,
''' downloads every patch into it, extracts the archives and merges their contents into the data
''' folder. Every control update is sent back to the UI thread through Invoke. The three setters
''' must run before the form is shown, because Load starts the work at once.
''' </summary>
Public Class ProgressDialog
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    'Consts
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Private Const READ_BYTES_SIZE As Integer = 1024
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    'variables
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Private patchInfoList As ArrayList
    Private tmpDir As String
    Private dataDir As String
    ''' <summary>
    ''' Step counter shared by both phases. Only the worker thread advances it, and it passes the
    ''' value to the bar on each step.
    ''' </summary>
    Private progressValue As Integer
    ''' <summary>
    ''' Set only when download, install and temp cleanup all succeed; disposeForm turns it into
    ''' DialogResult.OK.
    ''' </summary>
    Private isUpdated As Boolean = False
    ''' <summary>
    ''' Stays False until disposeForm runs, so the Closing handler cancels every close attempt while
    ''' the worker is busy.
    ''' </summary>
    Private isFinished As Boolean = False

    Private updateThread As Thread

    ''' <summary>
    ''' Built once and used by both the download and install loops. Invoke with these runs the
    ''' setter synchronously on the UI thread.
    ''' </summary>
    Private setCurrentStatelabelMethod = New setCurrentStatelabelDelegate(AddressOf Me.setCurrentStatelabel)
    Private setCurrentProgressValueMethod = New setCurrentProgressValueDelegate(AddressOf Me.setCurrentProgressValue)

    Public Declare Sub Sleep Lib "kernel32" (ByVal dwMilliseconds As Long)

    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    'constructor
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Sub New()

        ' この呼び出しはデザイナーで必要です。
        InitializeComponent()

    End Sub

    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    'setter
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Sub setTmpDirectory(ByVal tmpDir As String)
        Me.tmpDir = tmpDir
        Return
    End Sub
    Public Sub setDataDirectory(ByVal dataDir As String)
        Me.dataDir = dataDir
        Return
    End Sub
    Public Sub setPatchInfoList(ByVal patchInfoList As ArrayList)
        Me.patchInfoList = patchInfoList
        Return
    End Sub

    Public Sub startUpdate()
        updateThread = New Threading.Thread(New ThreadStart(AddressOf updateFiles))
        ' A background thread, so a lingering download does not keep the process alive after the
        ' application exits.
        updateThread.IsBackground = True
        updateThread.Start()
        Return
    End Sub
    Private Sub updateFiles()
        Dim setProgressMaximumMethod = New setProgressMaximumDelegate(AddressOf Me.setProgressMaximum)
        Dim setDownloadStateLabelMethod = New setDownloadStateLabelDelegate(AddressOf Me.setDownloadStateLabel)
        Dim setInstallStateLabelMethod = New setInstallStateLabelDelegate(AddressOf Me.setInstallStateLabel)
        Dim diposeMethod = New disposeDelegate(AddressOf Me.disposeForm)
        Dim msg = New SDMessage

        Try
            ' Two steps per patch, one for its download and one for its archive install. With 3
            ' patches the maximum is 6, which is reached only if every downloaded file matches
            ' *.zip.
            Invoke(setProgressMaximumMethod, patchInfoList.Count * 2)
            progressValue = 0
            ' Leftovers from an earlier run are removed, so installFiles sees only this run's
            ' archives.
            If Directory.Exists(tmpDir) Then Directory.Delete(tmpDir, True)
            Directory.CreateDirectory(tmpDir)
            downloadFiles()
            Invoke(setDownloadStateLabelMethod, "完了")
            Invoke(setInstallStateLabelMethod, "インストール中...")
            installFiles()
            SDLog.writeLog(tmpDir + "を削除します。")
            Directory.Delete(tmpDir, True)
            SDLog.writeLog("アップデートが完了しました。")
            isUpdated = True
        Catch ex As SDException
            SDLog.writeLog(ex)
            SDLog.writeLog(msg.getMessage(ex.getErrorCode, ex.Message))
        Catch ex As System.Exception When TypeOf ex Is System.IO.IOException OrElse TypeOf ex Is System.UnauthorizedAccessException
            Dim sdEx = New SDException(Form1.CODE_CAN_NOT_DELETE_FILE)
            msg.showErrorMessage(sdEx.getErrorCode, ex.Message)
            SDLog.writeLog(ex)
            SDLog.writeLog(msg.getMessage(sdEx.getErrorCode, ex.ToString))
        Catch ex As System.Exception
            Dim sdEx = New SDException(Form1.CODE_INTERNAL_ERROR)
            msg.showErrorMessage(sdEx.getErrorCode, ex.Message)
            SDLog.writeLog(ex)
            SDLog.writeLog(msg.getMessage(sdEx.getErrorCode, ex.ToString))
        End Try
        ' Reached after success and after each caught failure, so the worker ends by closing the
        ' dialog itself.
        Invoke(diposeMethod)
    End Sub
    Private Sub downloadFiles()
        Dim ns As Stream = Nothing
        Dim br As BinaryReader = Nothing
        Dim outfs As Stream = Nothing
        Dim bw As BinaryWriter = Nothing
        Dim msg = New SDMessage

        Try
            For Each patch As PatchInfo In patchInfoList
                SDLog.writeLog(patch.getUrl + "をダウンロードします。")
                Invoke(setCurrentStatelabelMethod, patch.getName + "をダウンロードしています。")
                ' Progress advances before the request is sent, so the bar counts a patch as
                ' started rather than finished.
                progressValue += 1
                Invoke(setCurrentProgressValueMethod, progressValue)

                Dim url As String = patch.getUrl()
                Dim request As HttpWebRequest = CType( _
                   WebRequest.Create(url), _
                   HttpWebRequest)

                Dim response As HttpWebResponse = CType( _
                   request.GetResponse(), _
                   HttpWebResponse)
                Try
                    ns = response.GetResponseStream()
                    br = New BinaryReader(ns)
                    ' getTmpFilePath throws IOException for names that resolve outside tmpDir. The
                    ' IOException handler below reports that as a write failure.
                    outfs = File.Open(getTmpFilePath(patch.getName), _
                                                 FileMode.Create, FileAccess.Write)
                    bw = New BinaryWriter(outfs)

                    ' br is never Nothing here, so the loop ends only when ReadBytes returns an
                    ' empty array at the end of the stream.
                    While br IsNot Nothing
                        Dim bytes() As Byte = br.ReadBytes(READ_BYTES_SIZE)
                        If bytes.Length = 0 Then
                            Exit While
                        End If
                        bw.Write(bytes)
                    End While
                Finally
                    If (bw IsNot Nothing) Then
                        bw.Close()
                    End If
                    If (outfs IsNot Nothing) Then
                        outfs.Close()
                    End If
                    If (br IsNot Nothing) Then
                        br.Close()
                    End If
                    If (ns IsNot Nothing) Then
                        ns.Close()
                    End If
                End Try
            Next
        Catch ex As WebException
            Dim sdEx = New SDException(Form1.CODE_SERVER_ERROR_RECEIVED)

            msg.showErrorMessage(sdEx.getErrorCode(), ex.Message)
            SDLog.writeLog(ex)
            SDLog.writeLog(msg.getMessage(sdEx.getErrorCode(), ex.Message))
            Throw sdEx
        Catch ex As System.IO.IOException
            Dim sdEx = New SDException(Form1.CODE_CAN_NOT_WRITE_FILE)

            msg.showErrorMessage(sdEx.getErrorCode(), ex.Message)
            SDLog.writeLog(ex)
            SDLog.writeLog(msg.getMessage(sdEx.getErrorCode(), ex.Message))
            Throw sdEx
        Catch ex As System.Exception
            Dim sdEx = New SDException(Form1.CODE_SERVER_ERROR_RECEIVED)

            msg.showErrorMessage(sdEx.getErrorCode(), ex.Message)
            SDLog.writeLog(ex)
            SDLog.writeLog(msg.getMessage(sdEx.getErrorCode(), ex.ToString))
            Throw sdEx
        End Try

    End Sub
    Private Sub installFiles()
        Dim msg = New SDMessage

        Try
            SDLog.writeLog(tmpDir)
            ' Installs whatever .zip files are in tmpDir, not the patch list itself. A patch whose
            ' name lacks the .zip extension is downloaded but never installed.
            Dim pathes As String() = Directory.GetFiles(tmpDir, "*.zip")
            ' Archives install in sorted name order. Because CopyDirectory overwrites, a later
            ' archive's files replace an earlier one's in dataDir.
            Array.Sort(pathes)
            For Each zipPath As String In pathes
                SDLog.writeLog(zipPath + "を展開します。")
                Invoke(setCurrentStatelabelMethod, Path.GetFileNameWithoutExtension(zipPath) + "をインストールしています。")
                progressValue += 1
                Invoke(setCurrentProgressValueMethod, progressValue)

                ' Entry names are decoded as Shift_JIS, so Japanese file names inside the archives
                ' extract correctly.
                Using zip As ZipFile = ZipFile.Read(zipPath, New ReadOptions With {.Encoding = System.Text.Encoding.GetEncoding("shift_jis")})
                    For Each e As Ionic.Zip.ZipEntry In zip
                        ' Called only for its check: an entry whose name escapes tmpDir throws
                        ' before Extract writes anything.
                        getTmpFilePath(e.FileName)
                        e.Extract(tmpDir)
                        ' Expects each archive to unpack into a folder named after it. For
                        ' example, tmpDir\p001.zip yields tmpDir\p001, and that tree is merged
                        ' into dataDir.
                        CopyDirectory(tmpDir + "\" + Path.GetFileNameWithoutExtension(zipPath), dataDir)
                    Next
                End Using
            Next
        Catch ex As System.Exception
            Dim sdEx = New SDException(Form1.CODE_FAILED_TO_UNZIP)

            msg.showErrorMessage(sdEx.getErrorCode(), ex.Message)
            SDLog.writeLog(ex)
            SDLog.writeLog(msg.getMessage(sdEx.getErrorCode(), ex.Message))
            Throw sdEx
        End Try


    End Sub

    ''' <summary>
    ''' Resolves name against tmpDir and returns the full path, rejecting any result outside it.
    ''' With tmpDir C:\tmp, "a.zip" gives C:\tmp\a.zip, while "..\a.zip" resolves to C:\a.zip and
    ''' throws.
    ''' </summary>
    Private Function getTmpFilePath(ByVal name As String) As String
        ' Trimming and then adding one separator makes C:\tmp and C:\tmp\ give the same base. It
        ' also stops a sibling path such as C:\tmp2\x from passing the prefix test.
        Dim basePath As String = Path.GetFullPath(tmpDir).TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar) + Path.DirectorySeparatorChar
        Dim fullPath As String = Path.GetFullPath(tmpDir + "\" + name)
        If Not fullPath.StartsWith(basePath, StringComparison.OrdinalIgnoreCase) Then
            Throw New IOException(name + "は一時フォルダーの外を指しています。")
        End If
        Return fullPath
    End Function

    ''' <summary>
    ''' Recursively merges the source tree into the destination. Files with the same name are
    ''' overwritten, and files that exist only in the destination are kept.
    ''' </summary>
    Public Shared Sub CopyDirectory(ByVal stSourcePath As String, ByVal stDestPath As String)
        If Not Directory.Exists(stDestPath) Then
            Directory.CreateDirectory(stDestPath)
            ' Attributes are copied only when the folder is newly created; existing destination
            ' folders keep their own.
            File.SetAttributes(stDestPath, File.GetAttributes(stSourcePath))
        End If

        For Each stCopyFrom As String In Directory.GetFiles(stSourcePath)
            Dim stCopyTo As String = Path.Combine(stDestPath, Path.GetFileName(stCopyFrom))
            File.Copy(stCopyFrom, stCopyTo, True)
        Next

        For Each stCopyFrom As String In Directory.GetDirectories(stSourcePath)
            Dim stCopyTo As String = Path.Combine(stDestPath, Path.GetFileName(stCopyFrom))
            CopyDirectory(stCopyFrom, stCopyTo)
        Next
    End Sub

    ''' <summary>
    ''' These setters touch controls, so the worker reaches them only through Invoke on the UI
    ''' thread.
    ''' </summary>
    Private Sub setCurrentStatelabel(ByVal label As String)
        currentState.Text = label
        Return
    End Sub
    Private Sub setDownloadStateLabel(ByVal label As String)
        downloadState.Text = label
        Return
    End Sub
    Private Sub setInstallStateLabel(ByVal label As String)
        installState.Text = label
        Return
    End Sub
    Private Sub setCurrentProgressValue(ByVal value As Integer)
        ProgressBar1.Value = value
        Return
    End Sub
    Private Sub setProgressMaximum(ByVal value As Integer)
        ProgressBar1.Maximum = value
        Return
    End Sub
    'Load
    Private Sub ProgressDialog_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The worker starts as soon as the form loads, so the directories and patch list must
        ' already be set.
        startUpdate()

        Return
    End Sub
    
    Private Delegate Sub setCurrentStatelabelDelegate(ByVal label As String)
    Private Delegate Sub setDownloadStateLabelDelegate(ByVal label As String)
    Private Delegate Sub setInstallStateLabelDelegate(ByVal label As String)
    Private Delegate Sub setCurrentProgressValueDelegate(ByVal value As Integer)
    Private Delegate Sub setProgressMaximumDelegate(ByVal value As Integer)
    Private Delegate Sub disposeDelegate()
    Private Sub disposeForm()
        ' Set before Close, so the Closing handler lets this close go through.
        isFinished = True
        ' DialogResult becomes OK only after full success, which lets the caller tell a completed
        ' update from a failed one.
        If isUpdated Then DialogResult = Windows.Forms.DialogResult.OK
        Close()
    End Sub
    '更新中は閉じない。作業スレッドが閉じたダイアログを呼ぶと落ちるため、終わったら disposeForm が閉じる。
    Private Sub ProgressDialog_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        e.Cancel = Not isFinished
    End Sub
End Class
