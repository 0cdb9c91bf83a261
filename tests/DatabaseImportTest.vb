' The database import ("Start import"), with the SQL Server Express stand-in.
Public Class DatabaseImportTest
    <Fact>
    Public Sub RestoresTheChosenBackupAndStartsSkyttecenteret()
        Using run As New Run()
            ImportBackup(run, "TAPE backup of the database")

            ' A good backup must let the updater close by itself within a minute. By then the data
            ' file holds the chosen file's text byte for byte, and the database flag is back to 0.
            Assert.True(run.Ended(60000))
            Assert.Equal("TAPE backup of the database", File.ReadAllText(Path.Combine(run.Work, "data/skyttecenteret")))
            Assert.Equal("0", run.Flag("database"))
            Assert.Contains("started in " & run.App, run.Started())
        End Using
    End Sub

    <Fact>
    Public Sub AnUnreadableBackupKeepsTheDatabase()
        Using run As New Run()
            ImportBackup(run, "not a backup")

            ' False here means the updater is still open five seconds after the message was
            ' answered. The data file keeps its earlier content and the flag stays 1.
            Assert.False(run.Ended(5000))
            Assert.Equal("skyttecenteret database" & vbLf, File.ReadAllText(Path.Combine(run.Work, "data/skyttecenteret")))
            Assert.Equal("1", run.Flag("database"))
        End Using
    End Sub

    ' Chooses a backup file of this text in "Start import", then answers the message that follows.
    Private Sub ImportBackup(run As Run, text As String)
        Dim backup = Path.Combine(run.Folder, "chosen.bak")
        File.WriteAllText(backup, text)
        run.Start("database")
        run.Click("Start import")
        ' The dialog is found by a title containing databasefil. The pointer is moved into it
        ' before the path is typed.
        run.OnWindow("databasefil", "mousemove --window %1 100 10 type " & backup)
        run.Click("Open")
        ' An empty command only waits until the updater's message box, titled exactly
        ' SkyttecenteretUpdater, has stood for a second, so the OK clicked next is its button.
        run.OnWindow("^SkyttecenteretUpdater$", "")
        run.Click("OK")
    End Sub

    <Fact>
    Public Sub CancelInTheDialogChangesNothing()
        Using run As New Run()
            run.Start("database")
            run.Click("Start import")
            ' Cancel closes the file dialog with no file chosen, so nothing is restored or
            ' started, and the updater stays open.
            run.Click("Cancel")

            Assert.False(run.Ended(5000))
            Assert.Equal("skyttecenteret database" & vbLf, File.ReadAllText(Path.Combine(run.Work, "data/skyttecenteret")))
            Assert.Equal("1", run.Flag("database"))
        End Using
    End Sub
End Class
