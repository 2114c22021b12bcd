''' <summary>
''' The basic and the update installation from the server folders into SoftwareApp, run from the
''' start window.
''' </summary>
Public Class InstallTests

    <Fact>
    Public Sub BasicInstallationCopiesChangedFilesWithTheListedDatesAndRegistersThem()
        ' Each test builds a fresh Workstation and prepares the server side before the start
        ' window runs.
        Dim TheStation As New Workstation()
        TheStation.WriteServer()
        ' The list holds a file already in place, an OCX, the program to start, a file in a
        ' subfolder and an entry that climbs out with two dots.
        TheStation.WriteList(TheStation.Install, "FileListeInstall.txt", "a.txt", "MSCOMCTL.OCX", "AlreTixXp.exe", "subBACKSLASHc.txt", "..BACKSLASHoutside.txt")
        TheStation.WriteProgram(Path.Combine(TheStation.Install, "AlreTixXp.exe"), "AlreTixXp.log")
        Directory.CreateDirectory(TheStation.SoftwareApp)
        Dim TheUnchanged = Path.Combine(TheStation.SoftwareApp, "a.txt")
        File.WriteAllText(TheUnchanged, "schon da")
        ' a.txt already carries the listed date, so it is expected to be left as it is.
        File.SetLastWriteTime(TheUnchanged, Workstation.FileDate)

        Dim TheRun As New MainFormRun
        ' Run without a job starts the start window itself, which performs the installation.
        TheRun.Run()

        Assert.Empty(TheRun.Messages)
        Assert.Equal("schon da", File.ReadAllText(TheUnchanged))
        Dim TheCopied = Path.Combine(TheStation.SoftwareApp, "sub", "c.txt")
        Assert.Equal("Inhalt subBACKSLASHc.txt", File.ReadAllText(TheCopied))
        Assert.Equal(Workstation.FileDate, File.GetLastWriteTime(TheCopied))
        ' The entry with two dots must not create a file beside the station root.
        Assert.False(File.Exists(Path.Combine(TheStation.Root, "outside.txt")))
        ' Only the OCX is registered, silently with /s.
        Assert.Equal("/s " & TheStation.SoftwareApp & "\MSCOMCTL.OCX" & vbLf, TheStation.Log("regsvr32.log"))
        ' WaitForLog is needed because AlreTixXp.exe is started and writes its log on its own.
        Assert.Contains("started", TheStation.WaitForLog("AlreTixXp.log"))

        ' A second start with nothing changed on the server copies and registers nothing.
        File.WriteAllText(TheCopied, "lokal")
        ' With the local date matching the listed one, the second run neither copies over lokal
        ' nor registers the OCX again.
        File.SetLastWriteTime(TheCopied, Workstation.FileDate)
        Dim TheSecondRun As New MainFormRun
        TheSecondRun.Run()
        Assert.Equal("lokal", File.ReadAllText(TheCopied))
        Assert.Equal(1, TheStation.Log("regsvr32.log").Split({vbLf}, StringSplitOptions.RemoveEmptyEntries).Length)
    End Sub

    <Fact>
    Public Sub AClientMsiInAFolderWithASpaceIsInstalledQuietly()
        Dim TheStation As New Workstation()
        TheStation.WriteServer()
        TheStation.WriteList(TheStation.Install, "FileListeInstall.txt", "sqlncli_x64.msi", "AlreTixXp.exe")
        TheStation.WriteProgram(Path.Combine(TheStation.Install, "sqlncli_x64.msi"), "msi.log")
        TheStation.WriteProgram(Path.Combine(TheStation.Install, "AlreTixXp.exe"), "AlreTixXp.log")
        ' Points SoftwareApp at a folder whose name contains a space.
        SaveSetting("JUMASXP", "PfadDefinition", "SoftwareApp", Path.Combine(TheStation.Root, "Arbeits Platz"))

        Dim TheRun As New MainFormRun
        TheRun.Run()

        Assert.Empty(TheRun.Messages)
        ' The log holds only started /quiet, so the msi received /quiet as its whole argument list
        ' despite the space.
        Assert.Equal("started /quiet", TheStation.WaitForLog("msi.log").Trim)
    End Sub

    <Fact>
    Public Sub UpdateInstallationRunsRegisterUpdateWithTheRegisterList()
        Dim TheStation As New Workstation()
        TheStation.WriteServer()
        TheStation.WriteList(TheStation.Update, "FileListeAndOrderUpdate.txt", "b.txt", "AlretixNetLib.dll", "JuMaSEC.ocx", "RegisterUpdate.exe")
        ' The extra command hands the program's second argument to cmd.exe, so the register list
        ' it is given gets run.
        TheStation.WriteProgram(Path.Combine(TheStation.Update, "RegisterUpdate.exe"), "RegisterUpdate.log", "cmd.exe /c ""$2""")

        Dim TheRun As New MainFormRun
        TheRun.Run()

        Assert.Empty(TheRun.Messages)
        Assert.Equal(Workstation.FileDate, File.GetLastWriteTime(Path.Combine(TheStation.SoftwareApp, "b.txt")))
        ' RegisterUpdate.exe is started with the path of JuMaSXP.exe and, last,
        ' RegisterListeUpdate.bat.
        Assert.Matches("^started .*/App/JuMaSXP\.exe .*RegisterListeUpdate\.bat$", TheStation.Log("RegisterUpdate.log").Trim)
        ' The DLL is registered with regasm /codebase and the OCX with regsvr32 /s.
        Assert.Equal(TheStation.SoftwareApp & "\AlretixNetLib.dll /codebase", TheStation.Log("regasm.log").Trim)
        Assert.Contains("/s " & TheStation.SoftwareApp & "\JuMaSEC.ocx", TheStation.Log("regsvr32.log"))
        ' GetSetting reads JuMaSXP while the other calls write JUMASXP; the two names differ only
        ' in letter case.
        Assert.Equal("4", GetSetting("JuMaSXP", "PfadDefinition", "UpdateInformationToPresent"))
    End Sub
End Class
