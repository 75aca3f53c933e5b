' Stand-in for the maker's updater.exe. The real one asks the maker's server for a new version;
' neither can be had here. Started with /checknow, this writes one dated line to updater.log
' beside itself, saying so, and exits.

Module Updater

    Sub Main(ByVal args As String())
        If args.Contains("/checknow", StringComparer.OrdinalIgnoreCase) Then
            Dim logPath As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "updater.log")
            IO.File.AppendAllText(logPath, Date.Now.ToString("yyyy-MM-dd HH:mm:ss") & " /checknow: an update check was asked for; no update source is reachable here." & Environment.NewLine)
        End If
    End Sub

End Module
