<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The start window's run (frm_Main shown as ModuleMain shows it) on folders and settings made
''' here; message boxes and folder dialogs are answered by the test.
''' </summary>
Public Class StartFlowTests

    <Fact>
    Public Sub FirstRunAsksForEachMissingSettingAndSavesIt()
        ' Without settings the constructor clears every JUMASXP value and saves none, so each path
        ' setting is missing and must be asked for.
        Dim TheStation As New Workstation(False)
        TheStation.WriteServer()
        Dim TheRun As New MainFormRun
        ' The dialog's text picks the answer: "Installation" gives Install, "Update" gives Update,
        ' "Berichte" gives Berichte, and any other text gives SoftwareApp.
        TheRun.Folder = Function(d) If(d.Contains("Installation"), TheStation.Install, If(d.Contains("Update"), TheStation.Update, If(d.Contains("Berichte"), TheStation.Berichte, TheStation.SoftwareApp)))
        TheRun.Run()
        ' Four dialogs match the four folder settings; IsTerminalServerConnected is still saved as
        ' "N", so it is set without a folder dialog.
        Assert.Equal(4, TheRun.FolderDialogs.Count)
        Assert.Equal(TheStation.SoftwareApp, GetSetting("JUMASXP", "PfadDefinition", "SoftwareApp"))
        Assert.Equal("N", GetSetting("JUMASXP", "PfadDefinition", "IsTerminalServerConnected"))
        Assert.Equal(TheStation.Install, GetSetting("JUMASXP", "PfadDefinition", "APUpdateInstallServerPath"))
        Assert.Equal(TheStation.Update, GetSetting("JUMASXP", "PfadDefinition", "APUpdateUpdateServerPath"))
        Assert.Equal(TheStation.Berichte, GetSetting("JUMASXP", "PfadDefinition", "APUpdateBerichteServerPath"))
        Assert.Contains("started", TheStation.WaitForLog("AlreTixXp.log"))
    End Sub

    <Fact>
    Public Sub CancelInTheFirstRunEndsTheStart()
        Dim TheStation As New Workstation(False)
        TheStation.WriteServer()
        ' Folder is left unset, so the first folder dialog gets no path from the test.
        Dim TheRun As New MainFormRun
        TheRun.Run()
        ' Only one dialog was shown, so the start stopped at the first unanswered setting.
        Assert.Equal(1, TheRun.FolderDialogs.Count)
        ' GetSetting returns "" for a key that was never saved, so nothing from this run was
        ' stored.
        Assert.Equal("", GetSetting("JUMASXP", "PfadDefinition", "IsTerminalServerConnected"))
        Assert.False(Directory.Exists(TheStation.SoftwareApp))
    End Sub

    <Fact>
    Public Sub MissingServerListGivesTheConnectionMessageAndEnds()
        Dim TheStation As New Workstation()
        ' Only the install list is written, so the update folder has no
        ' FileListeAndOrderUpdate.txt.
        TheStation.WriteList(TheStation.Install, "FileListeInstall.txt", "a.txt")
        Dim TheRun As New MainFormRun
        TheRun.Run()
        Assert.Contains("keine Verbindung zum Server", Assert.Single(TheRun.Messages))
        Assert.False(Directory.Exists(TheStation.SoftwareApp))
    End Sub

    <Fact>
    Public Sub TheWorkstationSectionIsWrittenIntoTheReportIni()
        Dim TheStation As New Workstation()
        TheStation.WriteServer()
        Dim TheRun As New MainFormRun
        TheRun.Run()
        ' The report ini lives in the Berichte folder.
        Dim TheIni = File.ReadAllText(Path.Combine(TheStation.Berichte, "AlreTixKundenUpdateAll.ini"))
        ' The ^ anchor requires the workstation section to open the file, with USER and PC on the
        ' next two CRLF-ended lines.
        Assert.Matches("^\[Arbeitsplatz\w*\]\r\nUSER=" & Environment.UserName & "\r\nPC=" & Environment.MachineName & "\r\n", TheIni)
        Assert.Contains("SoftwareApp=" & TheStation.SoftwareApp & vbCrLf, TheIni)
        Assert.Contains("APUpdateInstallServerPath=" & TheStation.Install & vbCrLf, TheIni)
        ' The date is in dd.MM.yyyy form, followed by a space before the time.
        Assert.Matches("LastTryUpdate=\d\d\.\d\d\.\d{4} ", TheIni)
        Assert.Matches("LastPositivUpdate=\d\d\.\d\d\.\d{4} ", TheIni)
    End Sub

    <Fact>
    Public Sub TheTerminalServerWorkstationIsOnlyToldToUpdateOnTheMainWorkstation()
        Dim TheStation As New Workstation()
        TheStation.WriteServer()
        ' Connected to a terminal server but not marked as its update PC, so this workstation
        ' should only be told to update on HAUPT-PC.
        SaveSetting("JUMASXP", "PfadDefinition", "IsTerminalServerConnected", "J")
        SaveSetting("JUMASXP", "PfadDefinition", "NameHauptarbeitsplatz", "HAUPT-PC")
        Dim TheRun As New MainFormRun
        TheRun.Run()
        Assert.Contains("HAUPT-PC", Assert.Single(TheRun.Messages))
        Assert.False(File.Exists(Path.Combine(TheStation.SoftwareApp, "a.txt")))
        ' Log reads at once without waiting, so an empty log here shows AlreTixXp was not started
        ' by the time the run returned.
        Assert.Equal("", TheStation.Log("AlreTixXp.log"))
    End Sub

    <Fact>
    Public Sub TheTerminalServerUpdatePcAsksToCloseProgramsAndCancelEnds()
        Dim TheStation As New Workstation()
        TheStation.WriteServer()
        SaveSetting("JUMASXP", "PfadDefinition", "IsTerminalServerConnected", "J")
        SaveSetting("JUMASXP", "PfadDefinition", "IsTerminalServerUpdatePC", "J")
        ' Copies of /bin/sleep named WINWORD and JuMaSXP show up as running processes under those
        ' names for 60 seconds.
        Dim TheWord = Path.Combine(TheStation.Root, "WINWORD"), TheApp = Path.Combine(TheStation.Root, "JuMaSXP")
        File.Copy("/bin/sleep", TheWord)
        File.Copy("/bin/sleep", TheApp)
        Process.Start("chmod", "+x """ & TheWord & """ """ & TheApp & """").WaitForExit()
        Using TheWordProcess = Process.Start(TheWord, "60"), TheAppProcess = Process.Start(TheApp, "60")
            Try
                ' Every message box is answered "Cancel", which must end the start before any file
                ' is copied.
                Dim TheRun As New MainFormRun With {.Answer = Function(m) "Cancel"}
                TheRun.Run()
                ' Exactly one message mentions WINWORD, and that same message must list both
                ' running programs.
                Dim TheMessage = Assert.Single(TheRun.Messages, Function(m) m.Contains("WINWORD"))
                Assert.Contains("noch das Programm WINWORD", TheMessage)
                Assert.Contains("noch das Programm JuMaSXP", TheMessage)
                Assert.False(File.Exists(Path.Combine(TheStation.SoftwareApp, "a.txt")))
            Finally
                TheWordProcess.Kill()
                TheAppProcess.Kill()
            End Try
        End Using
        ' With both programs gone, the same settings now run through without a message, copy a.txt
        ' and start AlreTixXp.
        Dim TheSecondRun As New MainFormRun
        TheSecondRun.Run()
        Assert.Empty(TheSecondRun.Messages)
        Assert.True(File.Exists(Path.Combine(TheStation.SoftwareApp, "a.txt")))
        Assert.Contains("started", TheStation.WaitForLog("AlreTixXp.log"))
    End Sub

    <Fact>
    Public Sub NurUpdateDoesNotStartAlreTixXp()
        Dim TheStation As New Workstation()
        TheStation.WriteServer()
        ' With NurUpdate the update still copies a.txt, but AlreTixXp.log must stay empty.
        SaveSetting("JUMASXP", "PfadDefinition", "UpdateActions", "NurUpdate")
        Dim TheRun As New MainFormRun
        TheRun.Run()
        Assert.True(File.Exists(Path.Combine(TheStation.SoftwareApp, "a.txt")))
        Assert.Equal("", TheStation.Log("AlreTixXp.log"))
    End Sub

    <Fact>
    Public Sub KeyOneShowsTheSetupButtonsAndKeyThreeTheTestMessages()
        Dim TheStation As New Workstation()
        TheStation.WriteServer()
        Dim TheButtons As New List(Of Boolean)
        ' Only the "TerminalServer?" prompt is answered "Yes"; every other message box gets "OK".
        Dim TheRun As New MainFormRun With {.Answer = Function(m) If(m = "TerminalServer?", "Yes", "OK")}
        TheRun.OnTick = Sub(f)
                            If TheButtons.Count = 0 Then
                                ' OnKeyPress is protected, so it is invoked through reflection
                                ' with the key "1" to show the setup buttons.
                                f.GetType.GetMethod("OnKeyPress", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(f, {New Windows.Forms.KeyPressEventArgs("1"c)})
                                Dim TheTerminalButton = CType(f.Controls("ButtonTerminalServer"), Windows.Forms.Button)
                                TheButtons.Add(TheTerminalButton.Visible)
                                ' BeginInvoke queues the click, so it runs on the form's thread
                                ' after this tick handler returns rather than inside it.
                                f.BeginInvoke(New Windows.Forms.MethodInvoker(AddressOf TheTerminalButton.PerformClick))
                            ElseIf TheButtons.Count = 1 Then
                                ' The second tick only records that the form came back after the
                                ' click; the form is then closed before any update.
                                TheButtons.Add(True)
                                f.Close()
                            End If
                        End Sub
        TheRun.Run()
        ' The first value is the terminal server button's visibility after key 1; the second shows
        ' the second tick came.
        Assert.Equal({True, True}, TheButtons)
        Assert.Equal({"TerminalServer?"}, TheRun.Messages)
        Assert.Equal("J", GetSetting("JUMASXP", "PfadDefinition", "IsTerminalServerConnected"))
        Assert.False(Directory.Exists(TheStation.SoftwareApp))

        ' A new Workstation clears the "J" saved by the first run.
        TheStation = New Workstation()
        TheStation.WriteServer()
        Dim TheTestRun As New MainFormRun
        TheTestRun.OnTick = Sub(f)
                                ' Key 3 is sent on every tick until the first message appears.
                                If TheTestRun.Messages.Count = 0 Then f.GetType.GetMethod("OnKeyUp", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(f, {New Windows.Forms.KeyEventArgs(Windows.Forms.Keys.D3)})
                            End Sub
        TheTestRun.Run()
        ' The first seven messages must be these test messages in this order, with Test105 three
        ' times.
        Assert.Equal({"Test8", "Test101", "Test104", "Test105", "Test105", "Test105", "Test106"}, TheTestRun.Messages.Take(7))
    End Sub

    <Fact>
    Public Sub RegisterfileCallsRegsvr32()
        Dim TheStation As New Workstation()
        ' The form is built directly, so Registerfile and UnRegisterfile run without the start
        ' flow.
        Using TheForm As New StartAlreTixNetExt.frm_Main(AppDomain.CurrentDomain.BaseDirectory)
            TheForm.Registerfile(Path.Combine(TheStation.Root, "x y.ocx"))
            TheForm.UnRegisterfile(Path.Combine(TheStation.Root, "x y.ocx"))
        End Using
        ' The path with a space must appear unbroken after the switches in the regsvr32 log, with
        ' one line per call and /u only on the unregister call.
        Assert.Equal("/s " & Path.Combine(TheStation.Root, "x y.ocx") & vbLf & "/s /u " & Path.Combine(TheStation.Root, "x y.ocx") & vbLf, TheStation.Log("regsvr32.log"))
    End Sub
End Class
