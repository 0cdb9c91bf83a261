' Job 2: "Start opdatering", with the update server stand-in behind http_proxy.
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
            Assert.Equal("font", File.ReadAllText(Path.Combine(run.Folder, ".fonts/Skytte.ttf")))
            Assert.Contains("started in " & run.App, run.Started())
        End Using
    End Sub

    <Fact>
    Public Sub WithoutNetworkKeepsAndStartsTheOldProgram()
        Using run As New Run()
            Dim old = Path.Combine(Run.Root, "stubs/Skyttecenteret/bin/Debug/net48/Skyttecenteret.exe")
            File.Copy(old, Path.Combine(run.App, "Skyttecenteret.exe"))
            run.Start("program 2.5", network:="down")
            run.Click("Start opdatering")
            run.OnWindow("Ingen internetforbindelse", "")
            run.Click("OK")

            Assert.True(run.Ended(60000))
            Assert.Equal(File.ReadAllBytes(old), File.ReadAllBytes(Path.Combine(run.App, "Skyttecenteret.exe")))
            Assert.Contains("started in " & run.App, run.Started())
        End Using
    End Sub
End Class
