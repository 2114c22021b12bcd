''' <summary>
''' Server folders (Install, Update, Berichte) and a SoftwareApp folder in a new temp folder, and
''' the program's settings in the registry, all with absolute paths.
''' </summary>
Friend Class Workstation
    Public ReadOnly Root As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "alretix-" & Guid.NewGuid.ToString("N"))).FullName
    Public ReadOnly Install As String = Directory.CreateDirectory(Path.Combine(Root, "Server", "Install")).FullName
    Public ReadOnly Update As String = Directory.CreateDirectory(Path.Combine(Root, "Server", "Update")).FullName
    Public ReadOnly Berichte As String = Directory.CreateDirectory(Path.Combine(Root, "Server", "Berichte")).FullName
    Public ReadOnly SoftwareApp As String = Path.Combine(Root, "App")
    Public Shared ReadOnly FileDate As New Date(2024, 3, 1, 10, 30, 0)

    Public Sub New(Optional ByVal TheWithSettings As Boolean = True)
        ClearSettings()
        Environment.SetEnvironmentVariable("STUB_LOG_DIR", Root)
        If TheWithSettings Then
            SaveSetting("JUMASXP", "PfadDefinition", "SoftwareApp", SoftwareApp)
            SaveSetting("JUMASXP", "PfadDefinition", "IsTerminalServerConnected", "N")
            SaveSetting("JUMASXP", "PfadDefinition", "APUpdateInstallServerPath", Install)
            SaveSetting("JUMASXP", "PfadDefinition", "APUpdateUpdateServerPath", Update)
            SaveSetting("JUMASXP", "PfadDefinition", "APUpdateBerichteServerPath", Berichte)
        End If
    End Sub

    ''' <summary>Removes all the program's settings (JUMASXP) from the registry.</summary>
    Public Shared Sub ClearSettings()
        Try
            DeleteSetting("JUMASXP")
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Writes the file list ("name _$#_ date" per line after a header line) into the server
    ''' folder, and each named file with its content (BACKSLASH stands for a subfolder).
    ''' </summary>
    Public Sub WriteList(ByVal TheFolder As String, ByVal TheListName As String, ParamArray TheFiles() As String)
        Dim TheList As New Text.StringBuilder("Dateiliste" & vbNewLine)
        For Each TheName In TheFiles
            TheList.Append(TheName & " _$#_ " & FileDate.ToString("yyyy-MM-dd HH:mm:ss") & vbNewLine)
            File.WriteAllText(Path.Combine(TheFolder, TheName), "Inhalt " & TheName)
        Next
        File.WriteAllText(Path.Combine(TheFolder, TheListName), TheList.ToString)
    End Sub

    ''' <summary>
    ''' A small program (shell script) that leaves its arguments in the file TheMark and runs TheThen.
    ''' </summary>
    Public Sub WriteProgram(ByVal TheFile As String, ByVal TheMark As String, Optional ByVal TheThen As String = "")
        File.WriteAllText(TheFile, "#!/bin/sh" & vbLf & "echo ""started $@"" >> """ & Path.Combine(Root, TheMark) & """" & vbLf & TheThen & vbLf)
        Process.Start("chmod", "+x """ & TheFile & """").WaitForExit()
    End Sub

    ''' <summary>
    ''' The usual server content: an install list with a file, a control to register and the
    ''' AlreTixXp stand-in; an update list with a file and the RegisterUpdate stand-in.
    ''' </summary>
    Public Sub WriteServer()
        WriteList(Install, "FileListeInstall.txt", "a.txt", "MSCOMCTL.OCX", "AlreTixXp.exe")
        WriteProgram(Path.Combine(Install, "AlreTixXp.exe"), "AlreTixXp.log")
        WriteList(Update, "FileListeAndOrderUpdate.txt", "b.txt", "RegisterUpdate.exe")
        WriteProgram(Path.Combine(Update, "RegisterUpdate.exe"), "RegisterUpdate.log", "cmd.exe /c ""$2""")
    End Sub

    ''' <summary>The log of a started program, once it is there (up to ten seconds).</summary>
    Public Function WaitForLog(ByVal TheName As String) As String
        Dim TheEnd = Date.Now.AddSeconds(10)
        While Log(TheName) = "" AndAlso Date.Now < TheEnd
            Threading.Thread.Sleep(100)
        End While
        Return Log(TheName)
    End Function

    Public Function Log(ByVal TheName As String) As String
        Dim TheFile = Path.Combine(Root, TheName)
        Return If(File.Exists(TheFile), File.ReadAllText(TheFile), "")
    End Function
End Class
