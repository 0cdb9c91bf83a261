' The updater started as a user starts it, by stubs/start.sh, in a folder of its own that serves as HOME and
' TMPDIR; xdotool clicks and types into its windows on the test's display.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class Run
    Implements IDisposable

    Public Shared ReadOnly Root As String = Path.GetFullPath(Path.Combine(GetType(Run).Assembly.Location, "../../../../.."))
    Public ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
    Public ReadOnly Work As String = Path.Combine(Folder, "skyttecenteret")
    Public ReadOnly App As String = Path.Combine(Work, "app")
    Private updater As Process

    Public Sub New()
        Directory.CreateDirectory(App)
    End Sub

    Public Sub Start(arguments As String, Optional network As String = "up")
        Dim info As New ProcessStartInfo("setsid", "bash " & Root & "/stubs/start.sh " & arguments) With {.UseShellExecute = False}
        info.EnvironmentVariables("HOME") = Folder
        info.EnvironmentVariables("TMPDIR") = Folder
        info.EnvironmentVariables("NETWORK") = network
        updater = Process.Start(info)
    End Sub

    Public Sub Click(button As String)
        OnWindow("^" & button & "$", "mousemove 0 0 mousemove --window %1 5 5 click 1")
    End Sub

    ' Runs an xdotool command on the window whose name fits once it has stood for a second: Mono may replace
    ' a new window by another of that name.
    Public Sub OnWindow(name As String, command As String)
        Dim search = "--onlyvisible --name """ & name & """ "
        For attempt = 1 To 3
            Dim xdotool = Process.Start(New ProcessStartInfo("timeout", "20 xdotool search --sync " & search & "sleep 1 search " & search & command) With {.UseShellExecute = False})
            xdotool.WaitForExit()
            If xdotool.ExitCode = 0 Then Return
        Next
        Assert.Fail("No window " & name)
    End Sub

    Public Function Ended(milliseconds As Integer) As Boolean
        Return updater.WaitForExit(milliseconds)
    End Function

    Public Function Flag(name As String) As String
        Dim values = XDocument.Load(Path.Combine(Folder, ".mono/registry/CurrentUser/ammo/update/values.xml"))
        Return values.Root.Elements("value").Single(Function(v) v.@name = name).Value
    End Function

    ' What the Skyttecenteret stand-in records when it starts, waiting a while for it.
    Public Function Started() As String
        Dim record = Path.Combine(Folder, "skyttecenteret-started.txt")
        For i = 1 To 100
            If File.Exists(record) Then Return File.ReadAllText(record)
            Threading.Thread.Sleep(100)
        Next
        Return ""
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Process.Start("kill", "-9 -- -" & updater.Id).WaitForExit()
        Directory.Delete(Folder, True)
    End Sub
End Class
