Public Class frmUpdater
    Private Sub frmUpdater_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        If My.Computer.Registry.GetValue("HKEY_CURRENT_USER\ammo\update", "database", Nothing) = 1 Then
            lblInfo.Text = "Importer database."
            PictureBox1.Image = My.Resources.headerDatabase1
            butUpdateDatabase.Visible = True
            butUpdateDatabase.Left = butUpdateProgram.Left
            butUpdateDatabase.Top = butUpdateProgram.Top
            butUpdateProgram.Visible = False
        End If

        If My.Computer.Registry.GetValue("HKEY_CURRENT_USER\ammo\update", "program", Nothing) = 1 Then
            ' The version text is read from a file that must already be in the temp folder.
            ' ReadAllText throws if the file is absent.
            Dim strVersion As String = System.IO.File.ReadAllText(strTempPath + "skyttecenteretversion2.txt")

            butUpdateProgram.Visible = True
            butUpdateProgram.Enabled = True
            butUpdateDatabase.Visible = False

            lblInfo.Text = "Tryk i 'Start opdatering', for at opdatere til version " & strVersion
        End If
    End Sub

    Public Sub hentProgram()
        Me.lblInfo.Refresh()
        Me.Cursor = Cursors.WaitCursor

        ' The old temp copy is deleted first, and any error from that is ignored. The Finally
        ' block then downloads in every case, with progress UI, a 60000 ms timeout and overwrite
        ' enabled. It then moves the file over the copy in strAppPath.
        If My.Computer.Network.IsAvailable = True Then
            Try
                My.Computer.FileSystem.DeleteFile(strTempPath + "Skyttecenteret.exe")
            Catch ex As Exception
                ' file did not exist
            Finally

                Try
                    My.Computer.Network.DownloadFile("http://updates.example/program/skyttecenteret2/Skyttecenteret.exe", strTempPath + "Skyttecenteret.exe", "", "", True, 60000, True)
                    My.Computer.FileSystem.MoveFile(strTempPath + "Skyttecenteret.exe", strAppPath + "Skyttecenteret.exe", True)

                    Me.lblInfo.Text = "Opdatering hentet, starter Skyttecenteret."
                    Me.lblInfo.Refresh()
                    butUpdateProgram.Visible = False

                Catch exe As Exception
                    ' Failure is only reported in a message box. The caller carries on after this
                    ' method returns whatever happened.
                    MsgBox("Den nye version kunne ikke hentes, opdatering kan ikke gennemføres.",
                           MsgBoxStyle.Information, "Opdatering fejlede")
                End Try

            End Try

        Else
            MsgBox("Der kunne ikke skabes forbindelse til internettet, opdatering kan ikke gennemføres.",
                   MsgBoxStyle.Information, "Ingen internetforbindelse")
        End If

        Me.Cursor = Cursors.Default
    End Sub

    Public Sub installerFont()
        Try
            Dim strFonts As String = Environment.GetFolderPath(Environment.SpecialFolder.Fonts)
            System.IO.Directory.CreateDirectory(strFonts)

            ' Each .ttf file beside the running executable is copied into the system Fonts folder
            ' unless a file of that name is already there. Any error ends the loop silently so the
            ' update can proceed.
            For Each strFont As String In System.IO.Directory.GetFiles(strSti, "*.ttf")
                Dim strDest As String = System.IO.Path.Combine(strFonts, System.IO.Path.GetFileName(strFont))
                If Not System.IO.File.Exists(strDest) Then System.IO.File.Copy(strFont, strDest)
            Next
        Catch ex As Exception
            ' font could not be installed
        End Try
    End Sub

    Private Sub butStart_Click(sender As Object, e As EventArgs) Handles butUpdateProgram.Click
        installerFont()
        lblInfo.Text = "Henter ny version af programmet. Vent venligst...."
        hentProgram()
        ' The program flag is cleared and opdaterDatabase is set to 1 before the new executable is
        ' started. End then stops this process at once.
        My.Computer.Registry.SetValue("HKEY_CURRENT_USER\ammo\update\", "program", 0)
        My.Computer.Registry.SetValue("HKEY_CURRENT_USER\ammo\update\", "opdaterDatabase", 1)
        System.Diagnostics.Process.Start(strAppPath + "Skyttecenteret.exe")
        End
    End Sub

    Private Sub butUpdateDatabase_Click(sender As Object, e As EventArgs) Handles butUpdateDatabase.Click
        restoreDatabaseManual()
    End Sub
End Class
