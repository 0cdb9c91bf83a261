' The window that the updater opens for the flag that Skyttecenteret left, through the real frmUpdater.
Public Class StartTest
    <Fact>
    Public Sub ShowsTheTextAndTheOneButtonOfTheFlag()
        Registry.SetValue("HKEY_CURRENT_USER\ammo\update", "program", 1)
        File.WriteAllText(Path.GetTempPath() & "skyttecenteretversion2.txt", "2.5")
        Using form As New SkyttecenteretUpdater.frmUpdater()
            form.Show()
            Assert.Equal("Tryk i 'Start opdatering', for at opdatere til version 2.5", form.Controls("lblInfo").Text)
            Assert.True(form.Controls("butUpdateProgram").Visible)
            Assert.False(form.Controls("butUpdateDatabase").Visible)
        End Using

        Registry.SetValue("HKEY_CURRENT_USER\ammo\update", "program", 0)
        Registry.SetValue("HKEY_CURRENT_USER\ammo\update", "database", 1)
        Using form As New SkyttecenteretUpdater.frmUpdater()
            form.Show()
            Assert.Equal("Importer database.", form.Controls("lblInfo").Text)
            Assert.False(form.Controls("butUpdateProgram").Visible)
            Assert.True(form.Controls("butUpdateDatabase").Visible)
            Assert.Equal(form.Controls("butUpdateProgram").Location, form.Controls("butUpdateDatabase").Location)
        End Using
        ' lets Mono take the windows off the display, where the other tests look for buttons of these names
        Windows.Forms.Application.DoEvents()
    End Sub
End Class
