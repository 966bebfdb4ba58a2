Imports Ionic.Zip

Public Class ApplyUpdateTest
    Implements IDisposable

    ''' <summary>
    ''' Each test gets its own TestSite, and Dispose stops its update server and deletes its whole
    ''' temporary folder.
    ''' </summary>
    Private ReadOnly site As New TestSite

    Public Sub Dispose() Implements IDisposable.Dispose
        site.Dispose()
    End Sub

    <Fact>
    Public Sub ApplyDownloadsUnpacksIntoDataAndRecordsTheNewVersion()
        Directory.CreateDirectory(Path.Combine(site.SiteDir, "patches"))
        Using zip As New ZipFile
            ' The entry names are always written in Shift_JIS, so the later read of セーブ.txt only
            ' passes if the dialog decodes the names the same way when it unpacks.
            zip.AlternateEncoding = Encoding.GetEncoding("shift_jis")
            zip.AlternateEncodingUsage = ZipOption.Always
            ' The entries sit under a patch1 folder, but the assertions expect them directly in
            ' data, so the unpacking must drop that top folder.
            zip.AddEntry("patch1/セーブ.txt", "セーブ 1.0.00", Encoding.UTF8)
            zip.AddEntry("patch1/map/01.txt", "map", Encoding.UTF8)
            zip.Save(Path.Combine(site.SiteDir, "patches", "patch1.zip"))
        End Using
        ' This file does not exist yet, so the local repository falls back to its built-in game at
        ' version 0.9.00. The server therefore answers the 1.0.00 patch, because 1.0.00 is newer
        ' than 0.9.00.
        Dim repositoryPath As String = site.Dir & "\repository.xml"
        Dim local As New Repository(repositoryPath)
        Dim server As Repository = site.loadServerRepository("<game identifier=""stardustMemories"" name=""n"" version=""1.0.00"" lastUpdate=""2010/09/01 00:00"">" &
            "<patch version=""1.0.00"" url=""patches/patch1.zip"" name=""patch1.zip""/></game>", local, "stardustMemories")

        ' Form1.showProgress と同じ渡し方。更新中に閉じようとしても最後まで続き、終わった後、持ち主のウィンドウは使えるままであること。
        Using owner As New Windows.Forms.Form, dialog As New ProgressDialog
            owner.Show()
            dialog.setPatchInfoList(server.getPatchList("stardustMemories"))
            dialog.setTmpDirectory(site.Dir & "\" & Form1.TMP_DIR)
            dialog.setDataDirectory(site.Dir & "\" & Form1.DATA_DIR)
            ' The Close request is queued on the owner's message loop and runs only once
            ' ShowDialog is pumping, which is while the update is still in progress. ShowDialog
            ' must still return OK.
            owner.BeginInvoke(New MethodInvoker(AddressOf dialog.Close))
            Assert.Equal(DialogResult.OK, dialog.ShowDialog(owner))
            Assert.True(owner.Enabled)
        End Using

        Dim dataDir As String = Path.Combine(site.Dir, "data")
        Assert.Equal("セーブ 1.0.00", File.ReadAllText(Path.Combine(dataDir, "セーブ.txt")))
        Assert.Equal("map", File.ReadAllText(Path.Combine(dataDir, "map", "01.txt")))
        ' The temporary folder must be gone once the install has finished.
        Assert.False(Directory.Exists(Path.Combine(site.Dir, "tmp")))

        ' Form1.ButtonValueUpdate_Click と同じ記録
        local.setGameInfo("stardustMemories", server.getGameVersion("stardustMemories"), server.getGameLastUpdate("stardustMemories"))
        local.save(repositoryPath)
        ' Reading into a fresh Repository proves that the version and date went to disk, not only
        ' to memory.
        Dim saved As New Repository(repositoryPath)
        Assert.Equal("1.0.00", saved.getGameVersion("stardustMemories"))
        Assert.Equal("2010/09/01 00:00", saved.getGameLastUpdate("stardustMemories"))
    End Sub

    <Fact>
    Public Sub FailedDownloadInstallsNothingAndRecordsNoVersion()
        Directory.CreateDirectory(Path.Combine(site.SiteDir, "patches"))
        Using zip As New ZipFile
            zip.AddEntry("patch1/save.txt", "1.0.00")
            zip.Save(Path.Combine(site.SiteDir, "patches", "patch1.zip"))
        End Using
        ' 二つ目のパッチはサーバにない (404)。
        site.loadServerRepository("<game identifier=""stardustMemories"" name=""n"" version=""1.0.00"" lastUpdate=""2010/09/01 00:00"">" &
            "<patch version=""1.0.00"" url=""patches/patch1.zip"" name=""patch1.zip""/><patch version=""1.0.00"" url=""patches/patch2.zip"" name=""patch2.zip""/></game>",
            New Repository(Path.Combine(site.Dir, "repository.xml")), "stardustMemories")

        ' showForm1 works in the shared ExeDir, not in site.Dir, so the asserts after the form
        ' closes look there.
        Using form As Form1 = site.showForm1()
            form.Button1.PerformClick()
            form.ButtonValueUpdate.PerformClick()
            ' INFO2 comes from the check and ERROR201 from the second download, which gets a 404.
            Assert.Equal({"INFO2", "ERROR201"}, site.Captions)
            Assert.True(form.ButtonValueUpdate.Enabled)
            Assert.Equal("0.9.00", form.LabelValuePreVersion.Text)
        End Using
        ' The first patch downloaded fine, yet data stays empty, so nothing is installed unless
        ' every patch is fetched.
        Assert.Empty(Directory.GetFileSystemEntries(Path.Combine(site.ExeDir, "data")))
        Assert.False(File.Exists(Path.Combine(site.ExeDir, "repository.xml")))
    End Sub

    <Fact>
    Public Sub CopyDirectoryCopiesNestedFoldersAndOverwrites()
        Dim source As String = Path.Combine(site.Dir, "source")
        Dim dest As String = Path.Combine(site.Dir, "dest")
        Directory.CreateDirectory(Path.Combine(source, "a", "b"))
        Directory.CreateDirectory(dest)
        File.WriteAllText(Path.Combine(source, "a", "b", "c.txt"), "new")
        File.WriteAllText(Path.Combine(source, "d.txt"), "new")
        ' An older d.txt is placed first, so the test shows that CopyDirectory replaces an
        ' existing file rather than failing on it.
        File.WriteAllText(Path.Combine(dest, "d.txt"), "old")

        ProgressDialog.CopyDirectory(source, dest)

        Assert.Equal("new", File.ReadAllText(Path.Combine(dest, "a", "b", "c.txt")))
        Assert.Equal("new", File.ReadAllText(Path.Combine(dest, "d.txt")))
    End Sub

End Class
