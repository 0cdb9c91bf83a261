Imports System.IO
Imports System.Reflection
Imports System.Data.SqlClient

Module modDatabase

    ''' <summary>
    ''' Shared by restoreDatabaseManual and sletDatabase. sletDatabase replaces and closes it before
    ''' restoreDatabaseManual opens its own.
    ''' </summary>
    Dim conn As SqlConnection
    Public strSti As String = Path.GetDirectoryName(Assembly.GetEntryAssembly().Location)
    ''' <summary>
    ''' Nothing if the appPath value is absent. frmUpdater prefixes it to the executable name.
    ''' </summary>
    Public strAppPath As String = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\ammo", "appPath", Nothing)
    ''' <summary>
    ''' GetTempPath ends with a directory separator, so file names are appended by plain
    ''' concatenation.
    ''' </summary>
    Public strTempPath As String = Path.GetTempPath()

    Sub restoreDatabaseManual()
        Dim ofd As New OpenFileDialog()

        ofd.Title = "Vælg databasefil (skyttecenteret.bak)"
        ofd.InitialDirectory = strSti
        ofd.Filter = "Skyttecenteret database backup filer (*.bak)|*.bak"
        ofd.FilterIndex = 2
        ofd.RestoreDirectory = True

        If ofd.ShowDialog() = DialogResult.OK Then
            frmUpdater.Cursor = Cursors.WaitCursor
            Try
                ' Verifies the chosen backup and drops the existing database first. If either step
                ' raises SqlException, the Catch below shows its message and nothing is restored.
                sletDatabase(ofd.FileName)

                ' The Database part is empty, so the login's default database is used rather than
                ' the one being restored. Pooling=False makes Close drop the physical connection
                ' instead of keeping it in a pool.
                Dim connectionString As String = "Server = " & System.Environment.MachineName &
                    "\SQLEXPRESS; " &
                    "Database = ;" &
                    "Integrated Security=True;" &
                    "Pooling=False"

                ' Create new SqlConnection object.
                conn = New System.Data.SqlClient.SqlConnection(connectionString)

                ' Open the connection.
                conn.Open()

                Dim myQuery As String = "RESTORE DATABASE skyttecenteret FROM DISK = @disk"

                Dim cmd As New SqlCommand(myQuery, conn)
                cmd.CommandType = CommandType.Text
                cmd.Parameters.AddWithValue("@disk", ofd.FileName)

                cmd.ExecuteNonQuery()
                cmd.Dispose()
            Catch ex As SqlException
                frmUpdater.Cursor = Cursors.Default
                MsgBox("Backup af database kunne ikke gennemføres." & vbNewLine & vbNewLine & ex.Message, MsgBoxStyle.Critical)
                Return
            Finally
                conn.Close()
            End Try

            MsgBox("Backup af database gennemført." & vbNewLine & vbNewLine & "Skyttecenteret genstartes.",
                   MsgBoxStyle.Information)

            ' Clearing the database flag stops frmUpdater from opening in database mode on its
            ' next start.
            My.Computer.Registry.SetValue("HKEY_CURRENT_USER\ammo\update\", "database", 0)
            System.Diagnostics.Process.Start("Skyttecenteret.exe")

            ' Wait until it starts.
            Dim res As Boolean = False
            ' Polls with no delay until a process with that name appears. End then terminates the
            ' updater.
            While res = False
                If System.Diagnostics.Process.GetProcessesByName("Skyttecenteret").Length > 0 Then
                    ' The application started.
                    res = True
                End If
            End While

            frmUpdater.Cursor = Cursors.Default
            End

        End If
    End Sub

    Private Sub sletDatabase(strBackup As String)
        Dim connectionString As String = "Server = " & System.Environment.MachineName &
            "\SQLEXPRESS; " &
            "Database = ;" &
            "Integrated Security=True;" &
            "Pooling=False"

        ' Create new SqlConnection object.
        conn = New System.Data.SqlClient.SqlConnection(connectionString)

        ' Open the connection.
        conn.Open()

        ' RESTORE VERIFYONLY throws SqlException for an unreadable backup, so DROP DATABASE is
        ' reached only after the file checks out. The Finally closes the connection either way,
        ' and the exception passes on to restoreDatabaseManual.
        Try
            ' the database is kept when the backup can't be read
            Dim cmdVerify As New SqlCommand("RESTORE VERIFYONLY FROM DISK = @disk", conn)
            cmdVerify.Parameters.AddWithValue("@disk", strBackup)
            cmdVerify.ExecuteNonQuery()
            cmdVerify.Dispose()

            Dim myQuery As String = "DROP DATABASE skyttecenteret"

            Dim cmd As New SqlCommand(myQuery, conn)
            cmd.CommandType = CommandType.Text

            cmd.ExecuteNonQuery()
            cmd.Dispose()
        Finally
            conn.Close()
        End Try
    End Sub

End Module
