Imports System.Net
Imports System.Net.Sockets

' Form1 とダイアログの表示が重ならないよう、テストは一つずつ動かす。
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' テストごとの一時フォルダ (Dir) と、その site フォルダを配る更新サーバ (stubs/UpdateServer)。
' 出たメッセージボックスは見出しを Captions に残して閉じる (Mono ではメッセージボックスも Form)。
Public Class TestSite
    Implements IDisposable

    Public ReadOnly Dir As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
    Public ReadOnly SiteDir As String = Path.Combine(Dir, "site")
    ''' <summary>
    ''' The port is chosen here, but the server only starts on it in loadServerRepository.
    ''' </summary>
    Public ReadOnly ServerUrl As String = "http://127.0.0.1:" & freePort() & "/"
    ' Form1 が data と repository.xml を探す場所 (本体の My.Application.Info.DirectoryPath)
    Public ReadOnly ExeDir As String = Global.HoshikuzuUpdater.My.MyProject.Application.Info.DirectoryPath
    Public ReadOnly Captions As New List(Of String)
    ''' <summary>
    ''' This stays Nothing until loadServerRepository runs, and Dispose checks for that.
    ''' </summary>
    Private server As Global.UpdateServer.UpdateServer
    Private ReadOnly boxCloser As Threading.Timer
    ''' <summary>
    ''' Remembers the boxes already recorded, so a box that is still open when the next tick comes
    ''' is not counted twice.
    ''' </summary>
    Private ReadOnly closedBoxes As New HashSet(Of Form)

    Public Sub New()
        Directory.CreateDirectory(SiteDir)
        ' The timer runs on a pool thread every 100 ms after a 100 ms delay, and ticks can
        ' overlap, which is why the handler takes a lock.
        boxCloser = New Threading.Timer(AddressOf closeMessageBoxes, Nothing, 100, 100)
    End Sub

    Private Sub closeMessageBoxes(ByVal state As Object)
        SyncLock closedBoxes
            Try
                ' A snapshot is taken because forms open and close on other threads. If the
                ' collection changes during the copy, the catch below skips that tick.
                For Each box As Form In Application.OpenForms.Cast(Of Form).ToList()
                    If box.GetType().Name = "MessageBoxForm" AndAlso box.IsHandleCreated AndAlso closedBoxes.Add(box) Then
                        Captions.Add(box.Text.Trim())
                        ' The box is closed through BeginInvoke so that Close runs on its own UI
                        ' thread, which needs the handle checked above.
                        box.BeginInvoke(New MethodInvoker(AddressOf box.Close))
                    End If
                Next
            Catch ex As InvalidOperationException
                ' 数えている間に開いたり閉じたりした。次の回に見る。
            End Try
        End SyncLock
    End Sub

    ' 本体の exe と同じく ExeDir に data と DotNetZip.dll を置き、このサイトを接続先にして Form1 を開く。
    Public Function showForm1() As Form1
        ' ExeDir is shared by all tests, so files left from earlier tests are cleared first.
        ' File.Delete does not fail when the file is missing.
        For Each old As String In {"data", "tmp"}
            If Directory.Exists(Path.Combine(ExeDir, old)) Then Directory.Delete(Path.Combine(ExeDir, old), True)
        Next
        File.Delete(Path.Combine(ExeDir, "repository.xml"))
        Directory.CreateDirectory(Path.Combine(ExeDir, "data"))
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "DotNetZip.dll"), Path.Combine(ExeDir, "DotNetZip.dll"), True)
        ' These settings are set before the form is created, so it is built pointing at this site.
        Global.HoshikuzuUpdater.My.MySettings.Default.server = ServerUrl
        Global.HoshikuzuUpdater.My.MySettings.Default.autoReception = False
        Dim form As New Form1
        form.Show()
        Return form
    End Function

    Public Shared Function freePort() As Integer
        ' Port 0 lets the system pick an unused port, which is then read back and released.
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        Dim port As Integer = CType(listener.LocalEndpoint, IPEndPoint).Port
        listener.Stop()
        Return port
    End Function

    ' catalog.xml にゲームを書いてサーバを起動し、confirmUpdate と同じ URL でサーバのリポジトリを読む。
    Public Function loadServerRepository(ByVal gameXml As String, ByVal local As Repository, ByVal id As String) As Repository
        File.WriteAllText(Path.Combine(SiteDir, "catalog.xml"), "<repository version=""1.0"" lastUpdate=""2010/09/01 00:00"">" & gameXml & "</repository>")
        server = New Global.UpdateServer.UpdateServer(New Uri(ServerUrl).Port, SiteDir)
        server.Start()
        ' The query carries the local version, so the server answers only the entries newer than
        ' it.
        Return New Repository(ServerUrl & "services/GetNewVersionInfo.php?gameid=" & id & "&version=" & local.getGameVersion(id))
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        boxCloser.Dispose()
        If server IsNot Nothing Then server.Stop()
        ' The recursive delete removes the site folder and any local repository.xml with it.
        Directory.Delete(Dir, True)
    End Sub

End Class
