Public Class UpdateCheckTest
    Implements IDisposable

    Private ReadOnly site As New TestSite

    Public Sub Dispose() Implements IDisposable.Dispose
        site.Dispose()
    End Sub

    Private Shared Function updateInfo(ByVal version As String, ByVal ParamArray contents As String()) As String
        Return "<updateInfo version=""" & version & """><header>Ver" & version & "</header>" & String.Join("", contents) & "</updateInfo>"
    End Function

    <Fact>
    Public Sub CheckFindsTheNewerVersionAndItsNotesNewestFirst()
        Dim local As New Repository(Path.Combine(site.Dir, "repository.xml"))
        Dim server As Repository = site.loadServerRepository("<game identifier=""stardustMemories"" name=""n"" version=""1.0.00"" lastUpdate=""2010/09/01 00:00"">" &
            updateInfo("0.9.10", "<content type=""debugg"">バグ1</content>") &
            updateInfo("1.0.00", "<content type=""change order"">変更1</content>", "<content type=""debugg"">バグ2</content>", "<content type=""change order"">変更2</content>") &
            "</game>", local, "stardustMemories")

        Assert.True(local.getGameVersion("stardustMemories") < server.getGameVersion("stardustMemories"))
        Assert.Equal(String.Join(vbNewLine, "Ver1.0.00", "■バグ修正", "バグ2", "", "■仕様変更", "変更1", "変更2", "",
                                 "Ver0.9.10", "■バグ修正", "バグ1", "", "■仕様変更", "", ""),
                     server.getGameUpdateInfo("stardustMemories"))
    End Sub

    <Fact>
    Public Sub NoServerIsError201WithTheWebException()
        Dim ex As SDException = Assert.Throws(Of SDException)(Function() New Repository(site.ServerUrl & "services/GetNewVersionInfo.php?gameid=g&version=1"))
        Assert.Equal(201, ex.getErrorCode())
        Assert.IsType(Of Net.WebException)(ex.getErrorObject())
    End Sub

End Class
