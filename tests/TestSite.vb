Imports System.Net
Imports System.Net.Sockets

' テストごとの一時フォルダ (Dir) と、その site フォルダを配る更新サーバ (stubs/UpdateServer)。
Public Class TestSite
    Implements IDisposable

    Public ReadOnly Dir As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
    Public ReadOnly SiteDir As String = Path.Combine(Dir, "site")
    Public ReadOnly ServerUrl As String = "http://127.0.0.1:" & freePort() & "/"
    Private server As Global.UpdateServer.UpdateServer

    Public Sub New()
        Directory.CreateDirectory(SiteDir)
    End Sub

    Public Shared Function freePort() As Integer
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
        Return New Repository(ServerUrl & "services/GetNewVersionInfo.php?gameid=" & id & "&version=" & local.getGameVersion(id))
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        If server IsNot Nothing Then server.Stop()
        Directory.Delete(Dir, True)
    End Sub

End Class
