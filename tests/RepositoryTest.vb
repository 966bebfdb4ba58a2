''' <summary>
''' Tests reading a Repository the way Form1 does, its rejection of malformed server entries with
''' error 300, and its per-file versions. Each test writes its own repository.xml into the TestSite
''' folder through write, wrapped in a repository root. The constructors succeed on the broken
''' entries, and the error comes only from the getter that reads them.
''' </summary>
Public Class RepositoryTest
    Implements IDisposable

    Private ReadOnly site As New TestSite

    Public Sub Dispose() Implements IDisposable.Dispose
        site.Dispose()
    End Sub

    ' Form1.loadRepository の呼び出し順で読む。
    Private Shared Function load(ByVal path As String) As String()
        Dim repository As New Repository(path)
        ' The identifier at index 0 is read first, and every other value is then looked up by that
        ' identifier.
        Dim id As String = repository.getGameIdentifier(0)
        Return {id, repository.getGameTitle(id), repository.getGameVersion(id), repository.getGameLastUpdate(id)}
    End Function

    Private Function write(ByVal gameXml As String) As String
        Dim path As String = IO.Path.Combine(site.Dir, "repository.xml")
        File.WriteAllText(path, "<repository version=""1.0"" lastUpdate=""x"">" & gameXml & "</repository>")
        Return path
    End Function

    Private Shared Sub assertError(ByVal code As Integer, ByVal action As Action)
        ' Assert.Throws returns the exception it caught, so its error code can be compared.
        Assert.Equal(code, Assert.Throws(Of SDException)(action).getErrorCode())
    End Sub

    <Fact>
    Public Sub StartShowsDefaultGameOrTheLocalRepository()
        ' Nothing has been written at this path, so the expected values are those of the built-in
        ' default game.
        Assert.Equal({"stardustMemories", "Holy KnightsII-星屑の記憶-", "0.9.00", "2009/12/12 00:00"}, load(Path.Combine(site.Dir, "repository.xml")))
        Assert.Equal({"g", "ゲーム", "1.2.00", "2011/01/01 10:00"}, load(write("<game identifier=""g"" name=""ゲーム"" version=""1.2.00"" lastUpdate=""2011/01/01 10:00""/>")))
    End Sub

    <Fact>
    Public Sub BrokenServerEntriesAreError300()
        ' The three cases are an updateInfo without a header, a content element whose type is not
        ' recognised, and a patch without a url.
        Dim noHeader As New Repository(write("<game identifier=""g"" version=""1""><updateInfo version=""1""><content type=""debugg"">a</content></updateInfo></game>"))
        assertError(300, Sub() noHeader.getGameUpdateInfo("g"))
        Dim noContent As New Repository(write("<game identifier=""g"" version=""1""><updateInfo version=""1""><header>h</header><content type=""other"">a</content></updateInfo></game>"))
        assertError(300, Sub() noContent.getGameUpdateInfo("g"))
        Dim noUrl As New Repository(write("<game identifier=""g"" version=""1""><patch version=""1"" name=""p.zip""/></game>"))
        assertError(300, Sub() noUrl.getPatchList("g"))
    End Sub

    <Fact>
    Public Sub FileVersionsAndGameInfo()
        Dim repository As New Repository(write("<game identifier=""g"" version=""1"" lastUpdate=""x""><file path=""a"" version=""2""/></game>"))
        ' A path with no file entry reads as 0.
        Assert.Equal(0.0, repository.getFileVersion("b"))
        repository.setFileVersion("a", 3)
        ' Setting a path that is not there yet adds it, as the read below shows.
        repository.setFileVersion("b", 4)
        Assert.Equal(3.0, repository.getFileVersion("a"))
        Assert.Equal(4.0, repository.getFileVersion("b"))
        ' Game info can only be set for an identifier that is already in the repository.
        assertError(Repository.CODE_INVALID_REPOSITORY, Sub() repository.setGameInfo("unknown", "2", "y"))
    End Sub

End Class
