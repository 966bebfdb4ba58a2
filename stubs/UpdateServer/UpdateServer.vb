' 更新サーバ (services/GetNewVersionInfo.php) の代わりに、このマシンの 127.0.0.1 だけで動く小さなサーバです。
' 使い方: mono UpdateServer.exe <ポート> <サイトフォルダ>
' サイトフォルダの catalog.xml (Repository.vb が読む形式) から、ゲーム G のうちバージョン V より新しい
' updateInfo と patch だけを返します。それ以外の GET にはサイトフォルダのファイル (パッチの zip) を返します。
Public Class UpdateServer

    Private Const CATALOG_NAME As String = "catalog.xml"
    Private Const SERVICE_PATH As String = "/services/GetNewVersionInfo.php"

    Private ReadOnly listener As New HttpListener
    Private ReadOnly siteDir As String

    Public Sub New(ByVal port As Integer, ByVal siteDir As String)
        Me.siteDir = Path.GetFullPath(siteDir)
        listener.Prefixes.Add("http://127.0.0.1:" & port & "/")
    End Sub

    Public Shared Sub Main(ByVal args As String())
        Dim server As New UpdateServer(CInt(args(0)), args(1))
        server.Start()
        Console.WriteLine("http://127.0.0.1:" & args(0) & "/ で待っています。Enter で終了します。")
        Console.ReadLine()
        server.Stop()
    End Sub

    Public Sub Start()
        listener.Start()
        listener.BeginGetContext(AddressOf onRequest, Nothing)
    End Sub

    Public Sub [Stop]()
        listener.Close()
    End Sub

    Private Sub onRequest(ByVal result As IAsyncResult)
        Dim context As HttpListenerContext
        Try
            context = listener.EndGetContext(result)
            listener.BeginGetContext(AddressOf onRequest, Nothing)
        Catch ex As Exception
            Return
        End Try
        Dim response As HttpListenerResponse = context.Response
        Try
            Dim body As Byte()
            If context.Request.Url.AbsolutePath = SERVICE_PATH Then
                body = answerVersionInfo(context.Request)
                response.ContentType = "text/xml; charset=utf-8"
            Else
                Dim filePath As String = Path.Combine(siteDir, Uri.UnescapeDataString(context.Request.Url.AbsolutePath).TrimStart("/"c))
                body = If(File.Exists(filePath), File.ReadAllBytes(filePath), Nothing)
            End If
            If body Is Nothing Then
                response.StatusCode = 404
            Else
                response.OutputStream.Write(body, 0, body.Length)
            End If
        Catch ex As Exception
            Console.Error.WriteLine(ex)
            response.StatusCode = 500
        Finally
            response.Close()
        End Try
    End Sub

    ' ゲーム G の情報と、V より新しい (クライアントと同じく System.Version で比べて大きい) updateInfo と patch だけを返す。
    Private Function answerVersionInfo(ByVal request As HttpListenerRequest) As Byte()
        Dim gameId As String = request.QueryString("gameid")
        Dim version As String = request.QueryString("version")
        Dim catalog As New XmlDocument
        catalog.Load(Path.Combine(siteDir, CATALOG_NAME))

        Dim game As XmlElement = Nothing
        For Each candidate As XmlElement In catalog.GetElementsByTagName("game")
            If candidate.GetAttribute("identifier") = gameId Then
                game = candidate
                Exit For
            End If
        Next
        If game Is Nothing Then Return Nothing

        Dim answer As New XmlDocument
        Dim root As XmlElement = CType(answer.ImportNode(catalog.DocumentElement, False), XmlElement)
        answer.AppendChild(root)
        Dim gameAnswer As XmlElement = CType(answer.ImportNode(game, False), XmlElement)
        root.AppendChild(gameAnswer)

        Dim baseUri As New Uri(request.Url.GetLeftPart(UriPartial.Authority) & "/")
        For Each child As XmlNode In game.ChildNodes
            Dim entry As XmlElement = TryCast(child, XmlElement)
            If entry Is Nothing OrElse Not entry.HasAttribute("version") OrElse New Version(entry.GetAttribute("version")) <= New Version(version) Then Continue For
            Dim copy As XmlElement = CType(answer.ImportNode(entry, True), XmlElement)
            If copy.Name = "patch" AndAlso copy.HasAttribute("url") Then
                copy.SetAttribute("url", New Uri(baseUri, copy.GetAttribute("url")).ToString())
            End If
            gameAnswer.AppendChild(copy)
        Next

        Using stream As New MemoryStream
            answer.Save(stream)
            Return stream.ToArray()
        End Using
    End Function

End Class
