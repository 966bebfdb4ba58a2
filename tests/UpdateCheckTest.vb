''' <summary>
''' Tests the update check against the local stub server: a newer version is found with its notes
''' shown newest first, and a missing server is reported as error 201 carrying the WebException.
''' </summary>
Public Class UpdateCheckTest
    Implements IDisposable

    Private ReadOnly site As New TestSite

    Public Sub Dispose() Implements IDisposable.Dispose
        site.Dispose()
    End Sub

    Private Shared Function updateInfo(ByVal version As String, ByVal ParamArray contents As String()) As String
        ' Each updateInfo gets the header "Ver" followed by its version, which the expected detail
        ' text relies on.
        Return "<updateInfo version=""" & version & """><header>Ver" & version & "</header>" & String.Join("", contents) & "</updateInfo>"
    End Function

    <Fact>
    Public Sub CheckFindsTheNewerVersionAndItsNotesNewestFirst()
        ' 版の各部は数として比べる (0.10.00 は 0.9.00 より新しい)。
        site.loadServerRepository("<game identifier=""stardustMemories"" name=""n"" version=""0.10.00"" lastUpdate=""2010/09/01 00:00"">" &
            updateInfo("0.9.10", "<content type=""debugg"">バグ1</content>") &
            updateInfo("0.10.00", "<content type=""change order"">変更1</content>", "<content type=""debugg"">バグ2</content>", "<content type=""change order"">変更2</content>") &
            "</game>", New Repository(Path.Combine(site.Dir, "repository.xml")), "stardustMemories")

        Using form As Form1 = site.showForm1()
            form.Button1.PerformClick()
            Assert.Equal({"INFO2"}, site.Captions)
            Assert.Equal("0.10.00", form.LabelValueNewVersion.Text)
            Assert.True(form.ButtonValueUpdate.Enabled)
            ' Within each version the bug-fix section comes before the spec-change section,
            ' whatever the content order. An empty section still gets its heading and a blank
            ' line.
            Assert.Equal(String.Join(vbNewLine, "Ver0.10.00", "■バグ修正", "バグ2", "", "■仕様変更", "変更1", "変更2", "",
                                     "Ver0.9.10", "■バグ修正", "バグ1", "", "■仕様変更", "", ""),
                         form.TextBoxValueUpdateDetail.Text)
        End Using
    End Sub

    <Fact>
    Public Sub NoServerIsError201WithTheWebException()
        ' Nothing listens on this port, because no server was started, so the constructor itself
        ' throws.
        Dim ex As SDException = Assert.Throws(Of SDException)(Function() New Repository(site.ServerUrl & "services/GetNewVersionInfo.php?gameid=g&version=1"))
        Assert.Equal(201, ex.getErrorCode())
        Assert.IsType(Of Net.WebException)(ex.getErrorObject())
    End Sub

End Class
