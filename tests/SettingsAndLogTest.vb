Imports System.Threading
Imports Microsoft.VisualBasic.Logging

Public Class SettingsAndLogTest

    <Fact>
    Public Sub AppliedSettingsAreSavedAndReadAgainWithTheOthers()
        Dim settings As Global.HoshikuzuUpdater.My.MySettings = Global.HoshikuzuUpdater.My.MySettings.Default
        ' user.config のない初回の状態から始める (Mono はテストの user.config を <会社名>/HoshikuzuUpdater.Tests_*/ に置く)。
        Dim localData As String = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData)
        ' Folders left by earlier runs are deleted so that Reload starts from the default values.
        For Each company As String In Directory.GetDirectories(localData)
            For Each stale As String In Directory.GetDirectories(company, "HoshikuzuUpdater.Tests_*")
                Directory.Delete(stale, True)
            Next
        Next
        settings.Reload()
        ' 適用 (ButtonSettingApply_Click) の後、終了時の AutoSaveSettings と同じく保存する。
        settings.autoReception = True
        settings.Save()
        ' Reloading after Save reads back from disk, so autoReception must have been stored while
        ' the other settings keep their defaults.
        settings.Reload()
        Assert.True(settings.autoReception)
        Assert.Equal("repository.xml", settings.repositoryName)
        Assert.Equal("stardustMemories", settings.gameIdentifier)
    End Sub

    <Fact>
    Public Sub LogLinesFromEveryThreadReachTheLogFile()
        ' A fresh marker keeps lines from earlier runs in the same log file from matching.
        Dim marker As String = Guid.NewGuid().ToString()
        SDLog.writeLog("main " & marker)
        Dim worker As New Thread(Sub() SDLog.writeLog("worker " & marker))
        worker.Start()
        worker.Join()

        ' The listener is created only to learn the file name used for the log named FileLog.
        ' ReadWrite sharing lets the file be read while a writer may still hold it open.
        Using reader As New StreamReader(New FileStream(New FileLogTraceListener("FileLog").FullLogFileName, FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
            Dim text As String = reader.ReadToEnd()
            Assert.Contains("main " & marker, text)
            Assert.Contains("worker " & marker, text)
        End Using
    End Sub

End Class
