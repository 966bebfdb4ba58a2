Public Class RepositoryTest
    Implements IDisposable

    Private ReadOnly dir As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())

    Public Sub New()
        Directory.CreateDirectory(dir)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(dir, True)
    End Sub

    ' Form1.loadRepository の呼び出し順で読む。
    Private Shared Function load(ByVal path As String) As String()
        Dim repository As New Repository(path)
        Dim id As String = repository.getGameIdentifier(0)
        Return {id, repository.getGameTitle(id), repository.getGameVersion(id), repository.getGameLastUpdate(id)}
    End Function

    <Fact>
    Public Sub StartShowsDefaultGameOrTheLocalRepository()
        Dim path As String = IO.Path.Combine(dir, "repository.xml")
        Assert.Equal({"stardustMemories", "Holy KnightsII-星屑の記憶-", "0.9.00", "2009/12/12 00:00"}, load(path))

        File.WriteAllText(path, "<repository version=""1.0"" lastUpdate=""x""><game identifier=""g"" name=""ゲーム"" version=""1.2.00"" lastUpdate=""2011/01/01 10:00""/></repository>")
        Assert.Equal({"g", "ゲーム", "1.2.00", "2011/01/01 10:00"}, load(path))
    End Sub

End Class
