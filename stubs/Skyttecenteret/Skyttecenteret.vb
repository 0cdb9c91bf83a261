' Stand-in for Skyttecenteret, the main program that starts the updater and is started by it: it records
' that it started, and in which folder, in <temp>skyttecenteret-started.txt, then stays up a few seconds.
Module Skyttecenteret
    Sub Main()
        File.AppendAllText(Path.GetTempPath() & "skyttecenteret-started.txt", "Skyttecenteret started in " & Environment.CurrentDirectory & vbLf)
        Threading.Thread.Sleep(5000)
    End Sub
End Module
