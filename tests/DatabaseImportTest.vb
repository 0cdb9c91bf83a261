' Job 3: "Start import", with the SQL Server Express stand-in.
Public Class DatabaseImportTest
    <Fact>
    Public Sub RestoresTheChosenBackupAndStartsSkyttecenteret()
        Using run As New Run()
            Dim backup = Path.Combine(run.Folder, "mine.bak")
            File.WriteAllText(backup, "TAPE backup of the database")
            run.Start("database")
            run.Click("Start import")
            run.OnWindow("databasefil", "mousemove --window %1 100 10 type " & backup)
            run.Click("Open")
            run.OnWindow("^SkyttecenteretUpdater$", "")
            run.Click("OK")

            Assert.True(run.Ended(60000))
            Assert.Equal("TAPE backup of the database", File.ReadAllText(Path.Combine(run.Work, "data/skyttecenteret")))
            Assert.Equal("0", run.Flag("database"))
            Assert.Contains("started in " & run.App, run.Started())
        End Using
    End Sub

    <Fact>
    Public Sub AnUnreadableBackupKeepsTheDatabase()
        Using run As New Run()
            Dim backup = Path.Combine(run.Folder, "corrupt.bak")
            File.WriteAllText(backup, "not a backup")
            run.Start("database")
            run.Click("Start import")
            run.OnWindow("databasefil", "mousemove --window %1 100 10 type " & backup)
            run.Click("Open")
            run.OnWindow("^SkyttecenteretUpdater$", "")
            run.Click("OK")

            Assert.False(run.Ended(5000))
            Assert.Equal("skyttecenteret database" & vbLf, File.ReadAllText(Path.Combine(run.Work, "data/skyttecenteret")))
            Assert.Equal("1", run.Flag("database"))
        End Using
    End Sub

    <Fact>
    Public Sub CancelInTheDialogChangesNothing()
        Using run As New Run()
            run.Start("database")
            run.Click("Start import")
            run.Click("Cancel")

            Assert.False(run.Ended(5000))
            Assert.Equal("skyttecenteret database" & vbLf, File.ReadAllText(Path.Combine(run.Work, "data/skyttecenteret")))
            Assert.Equal("1", run.Flag("database"))
        End Using
    End Sub
End Class
