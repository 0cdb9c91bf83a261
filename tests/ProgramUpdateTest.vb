' The program update ("Start opdatering"), with the update server stand-in behind http_proxy.
Public Class ProgramUpdateTest
    <Fact>
    Public Sub ReplacesTheProgramInstallsTheFontAndStartsTheNewProgram()
        Using run As New Run()
            File.WriteAllText(Path.Combine(run.App, "Skyttecenteret.exe"), "old version")
            File.WriteAllText(Path.Combine(run.App, "Skytte.ttf"), "font")
            run.Start("program 2.5")
            run.Click("Start opdatering")

            Assert.True(run.Ended(60000))
            Assert.Equal(File.ReadAllBytes(Path.Combine(run.Work, "server/program/skyttecenteret2/Skyttecenteret.exe")), File.ReadAllBytes(Path.Combine(run.App, "Skyttecenteret.exe")))
            Assert.Equal("0", run.Flag("program"))
            Assert.Equal("1", run.Flag("opdaterDatabase"))
            ' HOME is run.Folder, so the font is expected in that folder's .fonts.
            Assert.Equal("font", File.ReadAllText(Path.Combine(run.Folder, ".fonts/Skytte.ttf")))
            Assert.Contains("started in " & run.App, run.Started())
        End Using
    End Sub

    ' With no network, or when the server has no new version, the old program stays and is started.
    <Theory>
    <InlineData("down", "Ingen internetforbindelse")>
    <InlineData("up", "Opdatering fejlede")>
    Public Sub WithoutTheNewVersionKeepsAndStartsTheOldProgram(network As String, message As String)
        Using run As New Run()
            Dim old = Path.Combine(Run.Root, "stubs/Skyttecenteret/bin/Debug/net48/Skyttecenteret.exe")
            File.Copy(old, Path.Combine(run.App, "Skyttecenteret.exe"))
            run.Start("program 2.5", network)
            ' The main window must be up before the server's new program is deleted, so that the
            ' click below finds no new version to download.
            run.OnWindow("Skyttecenteret updater", "")
            File.Delete(Path.Combine(run.Work, "server/program/skyttecenteret2/Skyttecenteret.exe"))
            run.Click("Start opdatering")
            ' With the network down, the message is Ingen internetforbindelse. With it up, the
            ' missing file on the server gives Opdatering fejlede.
            run.OnWindow(message, "")
            run.Click("OK")

            Assert.True(run.Ended(60000))
            Assert.Equal(File.ReadAllBytes(old), File.ReadAllBytes(Path.Combine(run.App, "Skyttecenteret.exe")))
            Assert.Contains("started in " & run.App, run.Started())
        End Using
    End Sub
End Class
