''' <summary>
''' Stand-in for the self-update's StartAlretixUpdater.exe: records the arguments it gets as one
''' line in StartAlretixUpdater.log ($STUB_LOG_DIR, else the home folder).
''' </summary>
Module Updater
    Sub Main()
        Dim TheFolder = If(Environment.GetEnvironmentVariable("STUB_LOG_DIR"), Environment.GetFolderPath(Environment.SpecialFolder.UserProfile))
        System.IO.File.AppendAllText(System.IO.Path.Combine(TheFolder, "StartAlretixUpdater.log"), String.Join(" ", Environment.GetCommandLineArgs().Skip(1)) & vbLf)
    End Sub
End Module
