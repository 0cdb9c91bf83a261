' Stand-in, compiled into the updater off Windows only, for two members of Microsoft.VisualBasic that fail
' under Mono: Network.IsAvailable answers True whatever the network, and Network.DownloadFile with
' showUI:=True fails in its progress dialog (NullReferenceException) before anything is downloaded.
' The rest of My.Computer.Network is the real one.
Namespace My
    Partial Friend Class MyComputer
        Public Shadows ReadOnly Property Network As MonoNetwork
            Get
                Return New MonoNetwork()
            End Get
        End Property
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
End Namespace
