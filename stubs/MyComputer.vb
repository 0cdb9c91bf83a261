' Stand-in, compiled into the updater off Windows only, for three members of Microsoft.VisualBasic that fail
' under Mono: Network.IsAvailable answers True whatever the network; Network.DownloadFile with showUI:=True
' fails in its progress dialog (NullReferenceException) before anything is downloaded; and a value set by
' Registry.SetValue reaches the disk seconds later or when the program ends cleanly, so it is lost when the
' updater's End is cut short by an error in Mono's Windows Forms. The rest of My.Computer is the real one.
Namespace My
    Partial Friend Class MyComputer
        Public Shadows ReadOnly Property Network As New MonoNetwork()
        Public Shadows ReadOnly Property Registry As New MonoRegistry()
    End Class

    Friend Class MonoNetwork
        Inherits Devices.Network

        ' As on Windows: an interface that is neither loopback nor tunnel and is up (Mono reads Unknown where Linux has no state).
        Public Shadows ReadOnly Property IsAvailable As Boolean
            Get
                Return NetworkInterface.GetAllNetworkInterfaces().Any(Function(n) n.NetworkInterfaceType <> NetworkInterfaceType.Loopback AndAlso
                    n.NetworkInterfaceType <> NetworkInterfaceType.Tunnel AndAlso n.OperationalStatus <> OperationalStatus.Down)
            End Get
        End Property

        ' Downloads to the file named, without the progress dialog.
        Public Shadows Sub DownloadFile(address As String, destinationFileName As String, userName As String, password As String, showUI As Boolean, connectionTimeout As Integer, overwrite As Boolean)
            MyBase.DownloadFile(address, destinationFileName, userName, password, False, connectionTimeout, overwrite)
        End Sub
    End Class

    ' HKEY_CURRENT_USER, the hive that the updater uses; a value set is written to disk at once.
    Friend Class MonoRegistry
        Public Function GetValue(keyName As String, valueName As String, defaultValue As Object) As Object
            Return Microsoft.Win32.Registry.GetValue(keyName, valueName, defaultValue)
        End Function

        Public Sub SetValue(keyName As String, valueName As String, value As Object)
            Microsoft.Win32.Registry.SetValue(keyName, valueName, value)
            Using key = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(keyName.Substring(keyName.IndexOf("\"c) + 1).TrimEnd("\"c))
                key.Flush()
            End Using
        End Sub
    End Class
End Namespace
