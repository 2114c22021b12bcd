Option Compare Text
Imports System.Diagnostics
Imports System.Environment
Imports System.Management
Imports System.Windows.Forms
''' <summary>
''' Splash-style form. Shortly after it appears, it checks the workstation configuration in the
''' per-user VB settings store and compares the server file lists with their local copies. It then
''' copies changed files, queues their registration and finally launches the main executable. Values
''' read here are kept in shared GV_ globals, so Do_Install_Update must load them before
''' BasicInstallation and UpdateInstallation read them. Because of Option Compare Text, the "J"/"N"
''' flag tests and the Select Case on file names ignore case.
''' </summary>
Public Class frm_Main
    ''' <summary>
    ''' Set by either constructor; the parameterless one takes the folder the running application
    ''' lives in.
    ''' </summary>
    Private m_ApplicationPath As String
    Public Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        Me.InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.

        m_ApplicationPath = My.Application.Info.DirectoryPath
        ' Layout is suspended and the form made fully transparent so nothing is drawn before
        ' frm_Main_Load sets the final look; the ResumeLayout call there ends the suspension.
        SuspendLayout()
        Opacity = 0
        '*************************************************************
        'Now Continue with your own functionality
        '*************************************************************
        Main()
    End Sub
    ''' <summary>
    ''' Same setup as the parameterless constructor, except the caller supplies the folder instead
    ''' of it being read from application info.
    ''' </summary>
    Public Sub New(ApplicationPath As String)

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.

        Me.m_ApplicationPath = ApplicationPath
        SuspendLayout()
        Opacity = 0
        '*************************************************************
        'Now Continue with your own functionality
        '*************************************************************
        Main()
    End Sub
    ''' <summary>
    ''' Helper from the IxteVex library, used here to split list text and to write PC information
    ''' into the report ini file at GV_IniDatei_FPN.
    ''' </summary>
    Private m_EMU_System As New IxteVex.cls_EMU_System
    ''' <summary>
    ''' Becomes True when the user presses 1 during the start delay; Timer1_Tick then skips the
    ''' automatic run and the form stays open with the configuration buttons.
    ''' </summary>
    Private m_DoNotRunAutomatic As Boolean = False
    ''' <summary>
    ''' Receives a timestamp before and after the border and transparency changes in frm_Main_Load.
    ''' </summary>
    Private m_StringBuilder As New System.Text.StringBuilder()
    ''' <summary>
    ''' Text placed on LabelUpdatesRunning just before each file is copied, in both installation
    ''' steps.
    ''' </summary>
    Private Const c_Neue_Updates_werden_installiert As String = "Neue Updates werden installiert"
    ''' <summary>
    ''' With no border and TransparencyKey equal to BackColor, every background pixel is
    ''' see-through, so only the labels and buttons appear on screen.
    ''' </summary>
    Private Sub frm_Main_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        m_StringBuilder.AppendLine(Now.ToString())
        FormBorderStyle = FormBorderStyle.None
        TransparencyKey = BackColor
        m_StringBuilder.AppendLine(Now.ToString())
        LabelVersion.Text = "Version " & Reflection.Assembly.GetExecutingAssembly().GetName().Version.ToString()

        ' DoEvents pumps the message queue so the version label is painted before the form is made
        ' visible and again before the timer starts.
        Application.DoEvents()
        Application.DoEvents()
        Application.DoEvents()
        Application.DoEvents()
        Opacity = 100.0
        ' KeyPreview routes key events to the form handlers even when a child control has focus,
        ' which is what lets the 1 and 3 keys work.
        KeyPreview = True
        ResumeLayout(False)
        Application.DoEvents()
        Application.DoEvents()
        Application.DoEvents()
        Application.DoEvents()
        ' The 1.5 second delay is the only window in which pressing 1 (manual mode) or 3 (test
        ' messages) can take effect, because once the timer fires Do_Install_Update runs to its
        ' end on the UI thread.
        Timer1.Interval = 1500
        Timer1.Start()
    End Sub
    ''' <summary>
    ''' The timer is meant to fire once: it is stopped and disposed first, so no second tick can
    ''' start another run while dialogs in Do_Install_Update pump messages.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles Timer1.Tick
        Timer1.Stop()
        Timer1.Dispose()
        Application.DoEvents()
        Application.DoEvents()
        Application.DoEvents()
        Application.DoEvents()
        ' The empty Then branch leaves the form open for manual configuration when 1 was pressed
        ' in time.
        If m_DoNotRunAutomatic Then
        Else
            Do_Install_Update()
        End If

    End Sub
    ''' <summary>
    ''' Main sequence. Any step that returns non-zero, or any Cancel, ends with Dispose(True),
    ''' closing the form without launching. The order matters: trace flags first, since every
    ''' checkpoint reads them; configuration check before any path is read; server list check before
    ''' timestamps are compared; settings loaded before the installation steps use the GV_ globals.
    ''' </summary>
    Public Sub Do_Install_Update()
        ' Receives the owner names of running launcher instances; FindProcessesUserListe fills it
        ' from index 0 and leaves TheIndex as the count.
        Dim TheUserListe(0 To 50) As String
        Dim TheIndex As Integer = 0
        ' "J" in ShowTrace shows a message box at each numbered checkpoint and "J" in ShowTraceP
        ' writes a trace file there; both default to empty, which means off.
        GV_ShowTrace = GetSetting("JUMASXP", "PfadDefinition", "ShowTrace", String.Empty)
        GV_ShowTraceP = GetSetting("JUMASXP", "PfadDefinition", "ShowTraceP", String.Empty)
        FindProcessesUserListe(TheUserListe, TheIndex)
        ' Each owner is compared with the first one. Example: owners userA, userA, userB give
        ' TheIndex 3; i=1 matches, i=2 differs, so the form closes and nothing is updated while
        ' another user's instance runs. With zero or one instance the check is skipped.
        If TheIndex > 1 Then
            For i = 1 To TheIndex - 1
                If TheUserListe(i) = TheUserListe(0) Then
                Else
                    Dispose(True)
                    Return
                End If
            Next
        End If
        If GV_ShowTrace = "J" Then
            MsgBox("Position 001")
        End If
        If GV_ShowTraceP = "J" Then
            TraceToFile("Position 001 " & Now.ToString)
        End If
        GV_SoftwareApp_FP = GetSetting("JUMASXP", "PfadDefinition", "SoftwareApp", String.Empty) 'Das ist der Pfad auf dem TerminalSserver  der AppUpdatePath == Heißt AP_UPDATE
        ' Records this launcher's version and path before any later check can end the run.
        SetAppNameAndVersionToReg()
        If GV_ShowTrace = "J" Then
            MsgBox("Position 002")
        End If
        If GV_ShowTraceP = "J" Then
            TraceToFile("Position 002 " & Now.ToString)
        End If
        LabelVersion.Text = "Version " & Reflection.Assembly.GetExecutingAssembly().GetName().Version.ToString()
        Application.DoEvents()
        Application.DoEvents()
        Application.DoEvents()
        Application.DoEvents()
        ' Prompts for every missing setting; a cancelled dialog or an error yields non-zero and
        ' ends the run.
        If ExistsEinrichtungArbeitsplatz() = 0 Then
        Else
            Dispose(True)
            Return
        End If
        If GV_ShowTrace = "J" Then
            MsgBox("Position 003")
        End If
        If GV_ShowTraceP = "J" Then
            TraceToFile("Position 003 " & Now.ToString)
        End If
        ' Both server list files must exist; if either is missing, the server is treated as
        ' unreachable and the run ends after a message.
        If GetFileListenAusServerUpdate() = 0 Then
        Else
            Dispose(True)
            Return
        End If
        If GV_ShowTrace = "J" Then
            MsgBox("Position 004")
        End If
        If GV_ShowTraceP = "J" Then
            TraceToFile("Position 004 " & Now.ToString)
        End If
        ' These settings are read only after the configuration check, so values entered in its
        ' dialogs are already used; the flags default to "N", so an unset flag counts as no.
        GV_IsTerminalServerConnected = GetSetting("JUMASXP", "PfadDefinition", "IsTerminalServerConnected", "N")
        GV_IsTerminalServerUpdatePC = GetSetting("JUMASXP", "PfadDefinition", "IsTerminalServerUpdatePC", "N")
        GV_UpdateActions = GetSetting("JUMASXP", "PfadDefinition", "UpdateActions", String.Empty)
        GV_NameHauptarbeitsplatz = GetSetting("JUMASXP", "PfadDefinition", "NameHauptarbeitsplatz", String.Empty)
        GV_NoInstalationAtUpdate = GetSetting("JUMASXP", "PfadDefinition", "NoInstalationAtUpdate", "N")
        ' Report ini path is the reports folder plus GC_IniDatei_FN; every m_EMU_System writer
        ' below and in the installation steps uses it.
        GV_IniDatei_FPN = GetSetting("JUMASXP", "PfadDefinition", "APUpdateBerichteServerPath", String.Empty) & "\" & GC_IniDatei_FN
        ' Read again because ExistsEinrichtungArbeitsplatz may have just stored a new software
        ' path through its folder dialog.
        GV_SoftwareApp_FP = GetSetting("JUMASXP", "PfadDefinition", "SoftwareApp", String.Empty) 'Das ist der Pfad auf dem TerminalSserver  der AppUpdatePath == Heißt AP_UPDATE
        ' The local copies of both lists live in the software folder; their last-write times are
        ' what IstUpdateNotwendig, BasicInstallation and UpdateInstallation compare with the
        ' server copies.
        GV_FileListeInstall_FPN = GV_SoftwareApp_FP & "\" & GC_FileListeInstall_FN
        GV_FileListeUpdate_FPN = GV_SoftwareApp_FP & "\" & GC_FileListeUpdate_FN
        ' Computed once here; it selects between the install branches and the direct launch.
        GV_IstUpdateNotwendig = IstUpdateNotwendig()
        If GV_ShowTrace = "J" Then
            MsgBox("Position 005")
        End If
        If GV_ShowTraceP = "J" Then
            TraceToFile("Position 005 " & Now.ToString)
        End If
        ' PC information and the time of this attempt are written on every run that gets this far,
        ' whether or not an update follows.
        m_EMU_System.WritePCInfos(GV_IniDatei_FPN)
        m_EMU_System.WritePCInfos_LastTryUpdate(GV_IniDatei_FPN)
        If GV_ShowTrace = "J" Then
            MsgBox("Position 006")
        End If
        If GV_ShowTraceP = "J" Then
            TraceToFile("Position 006 " & Now.ToString)
        End If
        ' Makes sure the target folder exists before any file or list is copied into it.
        IO.Directory.CreateDirectory(GV_SoftwareApp_FP)

        If GV_IstUpdateNotwendig Then
            If GV_ShowTrace = "J" Then
                MsgBox("Position 007")
            End If
            If GV_ShowTraceP = "J" Then
                TraceToFile("Position 007 " & Now.ToString)
            End If
            ' Three cases follow: a terminal-connected update PC installs; a terminal-connected
            ' ordinary workstation only gets a message; a standalone workstation installs the same
            ' way as the update PC.
            If GV_IsTerminalServerConnected = "J" Then 'Wenn die Anwendung auf einem Terminalserver installiert ist
                If GV_ShowTrace = "J" Then
                    MsgBox("Position 008")
                End If
                If GV_ShowTraceP = "J" Then
                    TraceToFile("Position 008 " & Now.ToString)
                End If
                ' Only the designated update PC installs. Other terminal-connected workstations
                ' are told which main workstation has to apply the update, and the application is
                ' not started.
                If GV_IsTerminalServerUpdatePC = "J" Then
                    If GV_ShowTrace = "J" Then
                        MsgBox("Position 009")
                    End If
                    If GV_ShowTraceP = "J" Then
                        TraceToFile("Position 009 " & Now.ToString)
                    End If

                    ' A non-empty result means at least one of the watched programs is still
                    ' running.
                    GV_ProcessesToCloseMessage = FindProcessesToClose()
                    If GV_ShowTrace = "J" Then
                        MsgBox("Position 010")
                    End If
                    If GV_ShowTraceP = "J" Then
                        TraceToFile("Position 010 " & Now.ToString)
                    End If
                    ' Every line of process text is longer than 5 characters, so the loop repeats
                    ' until FindProcessesToClose finds nothing or the user presses Cancel, which
                    ' closes the form without updating. Pressing OK while programs are still open
                    ' just shows the message again.
                    While GV_ProcessesToCloseMessage.Length > 5
                        If MsgBox(TerminalUpdatePCMessage(GV_ProcessesToCloseMessage), MsgBoxStyle.OkCancel) = MsgBoxResult.Cancel Then
                            If GV_ShowTrace = "J" Then
                                MsgBox("Position 011")
                            End If
                            If GV_ShowTraceP = "J" Then
                                TraceToFile("Position 011 " & Now.ToString)
                            End If
                            Dispose(True)
                            Return
                        End If
                        If GV_ShowTrace = "J" Then
                            MsgBox("Position 012")
                        End If
                        If GV_ShowTraceP = "J" Then
                            TraceToFile("Position 012 " & Now.ToString)
                        End If
                        GV_ProcessesToCloseMessage = FindProcessesToClose()
                    End While
                    If GV_ShowTrace = "J" Then
                        MsgBox("Position 013")
                    End If
                    If GV_ShowTraceP = "J" Then
                        TraceToFile("Position 013 " & Now.ToString)
                    End If
                    ' The application is launched only when both installation steps return 0; a
                    ' failed step falls through to the final Dispose without starting anything.
                    If AllUpdates() = 0 Then
                        If GV_ShowTrace = "J" Then
                            MsgBox("Position 014")
                        End If
                        If GV_ShowTraceP = "J" Then
                            TraceToFile("Position 014 " & Now.ToString)
                        End If
                        ' UpdateActions containing "NurUpdate" (a case-sensitive String.Contains)
                        ' means update only, with no launch afterwards.
                        If GV_UpdateActions.Contains("NurUpdate") Then
                        Else
                            If GV_ShowTrace = "J" Then
                                MsgBox("Position 015")
                            End If
                            If GV_ShowTraceP = "J" Then
                                TraceToFile("Position 015 " & Now.ToString)
                            End If
                            StartAlreTix()
                        End If
                    End If
                Else
                    If GV_ShowTrace = "J" Then
                        MsgBox("Position 016")
                    End If
                    If GV_ShowTraceP = "J" Then
                        TraceToFile("Position 016 " & Now.ToString)
                    End If
                    ' Only a message is shown on this branch; no files are copied or registered.
                    MsgBox(TerminalArbeitsplatzMessage(GV_NameHauptarbeitsplatz))
                End If
            Else
                If GV_ShowTrace = "J" Then
                    MsgBox("Position 017")
                End If
                If GV_ShowTraceP = "J" Then
                    TraceToFile("Position 017 " & Now.ToString)
                End If

                ' Standalone workstation: the same close-programs loop and installation steps as
                ' on the terminal update PC.
                GV_ProcessesToCloseMessage = FindProcessesToClose()
                If GV_ShowTrace = "J" Then
                    MsgBox("Position 018")
                End If
                If GV_ShowTraceP = "J" Then
                    TraceToFile("Position 018 " & Now.ToString)
                End If
                While GV_ProcessesToCloseMessage.Length > 5
                    If MsgBox(TerminalUpdatePCMessage(GV_ProcessesToCloseMessage), MsgBoxStyle.OkCancel) = MsgBoxResult.Cancel Then
                        If GV_ShowTrace = "J" Then
                            MsgBox("Position 019")
                        End If
                        If GV_ShowTraceP = "J" Then
                            TraceToFile("Position 019 " & Now.ToString)
                        End If
                        Dispose(True)
                        Return
                    End If
                    If GV_ShowTrace = "J" Then
                        MsgBox("Position 020")
                    End If
                    If GV_ShowTraceP = "J" Then
                        TraceToFile("Position 020 " & Now.ToString)
                    End If
                    GV_ProcessesToCloseMessage = FindProcessesToClose()
                End While
                If GV_ShowTrace = "J" Then
                    MsgBox("Position 021")
                End If
                If GV_ShowTraceP = "J" Then
                    TraceToFile("Position 021 " & Now.ToString)
                End If
                If AllUpdates() = 0 Then
                    If GV_ShowTrace = "J" Then
                        MsgBox("Position 022")
                    End If
                    If GV_ShowTraceP = "J" Then
                        TraceToFile("Position 022 " & Now.ToString)
                    End If
                    If GV_UpdateActions.Contains("NurUpdate") Then
                    Else
                        If GV_ShowTrace = "J" Then
                            MsgBox("Position 023")
                        End If
                        If GV_ShowTraceP = "J" Then
                            TraceToFile("Position 023 " & Now.ToString)
                        End If
                        StartAlreTix()
                    End If
                End If
            End If
        Else
            If GV_ShowTrace = "J" Then
                MsgBox("Position 024")
            End If
            If GV_ShowTraceP = "J" Then
                TraceToFile("Position 024 " & Now.ToString)
            End If
            ' No update is needed, so the application is launched directly unless update-only mode
            ' is set.
            If GV_UpdateActions.Contains("NurUpdate") Then
            Else
                If GV_ShowTrace = "J" Then
                    MsgBox("Position 025")
                End If
                If GV_ShowTraceP = "J" Then
                    TraceToFile("Position 025 " & Now.ToString)
                End If
                StartAlreTix()
            End If
        End If
        If GV_ShowTrace = "J" Then
            MsgBox("Position 026")
        End If
        If GV_ShowTraceP = "J" Then
            TraceToFile("Position 026 " & Now.ToString)
        End If
        ' Closes the form on every path that reaches the end, whether or not the application was
        ' started.
        Dispose(True)
    End Sub
    ''' <summary>
    ''' This button and the three below become visible only in manual mode after pressing 1; each
    ''' stores one setting through its dialog and ignores the return code.
    ''' </summary>
    Private Sub ButtonAlreTixPfad_Click(sender As Object, e As EventArgs) Handles ButtonAlreTixPfad.Click
        AskAPSoftwarePath()
    End Sub
    Private Sub ButtonTerminalServer_Click(sender As Object, e As EventArgs) Handles ButtonTerminalServer.Click
        AskTerminalServerConnection("TerminalServer?")
    End Sub

    Private Sub ButtonApServerInstallPfad_Click(sender As Object, e As EventArgs) Handles ButtonApServerInstallPfad.Click
        AskInstallPath()
    End Sub

    Private Sub ButtonApServerUpdatePfad_Click(sender As Object, e As EventArgs) Handles ButtonApServerUpdatePfad.Click
        AskUpdatePath()
    End Sub
    ''' <summary>
    ''' Set by pressing 3; turns on the numbered test message boxes in AllUpdates, BasicInstallation
    ''' and UpdateInstallation.
    ''' </summary>
    Private m_ShowTestMessages As Boolean = False
    ''' <summary>
    ''' KeyUp and KeyPress react to the same keys, so the same switch can run twice per press; the
    ''' assignments give the same result either way. Pressing 1 gives the window a border, hides
    ''' only AliceBlue pixels instead of the background, stops the timer and shows the configuration
    ''' buttons.
    ''' </summary>
    Private Sub frm_Main_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp
        ' KeyData equals Keys.D1 only for the top-row digit without modifiers; the KeyPress
        ' handler below catches the character '1' from other keys as well, such as the keypad.
        If e.KeyData = Keys.D1 Then
            FormBorderStyle = FormBorderStyle.Fixed3D
            TransparencyKey = System.Drawing.Color.AliceBlue
            Timer1.Stop()
            Timer1.Dispose()
            ButtonAlreTixPfad.Visible = True
            ButtonTerminalServer.Visible = True
            ButtonApServerInstallPfad.Visible = True
            ButtonApServerUpdatePfad.Visible = True
            m_DoNotRunAutomatic = True
        ElseIf e.KeyData = Keys.D3 Then
            m_ShowTestMessages = True
        End If

    End Sub
    ''' <summary>
    ''' Character-based counterpart of frm_Main_KeyUp, with the same effects for '1' and '3'.
    ''' </summary>
    Public Sub frm_Main_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        If e.KeyChar = "1"c Then
            FormBorderStyle = FormBorderStyle.Fixed3D
            TransparencyKey = System.Drawing.Color.AliceBlue
            Timer1.Stop()
            Timer1.Dispose()
            ButtonAlreTixPfad.Visible = True
            ButtonTerminalServer.Visible = True
            ButtonApServerInstallPfad.Visible = True
            ButtonApServerUpdatePfad.Visible = True
            m_DoNotRunAutomatic = True
        ElseIf e.KeyChar = "3"c Then
            m_ShowTestMessages = True
        End If

    End Sub

    ''' <summary>
    ''' Only hides its own button; no other state changes.
    ''' </summary>
    Private Sub ButtonWordGeschlossen_Click(sender As Object, e As EventArgs) Handles ButtonWordGeschlossen.Click
        ButtonWordGeschlossen.Visible = False
    End Sub
    ''' <summary>
    ''' Runs BasicInstallation and then UpdateInstallation; the second step is skipped when the
    ''' first fails, and any failure is reduced to -1.
    ''' </summary>
    Private Function AllUpdates() As Integer
        If m_ShowTestMessages Then
            MsgBox("Test8")
        End If
        If BasicInstallation() <> 0 Then
            Return -1
        End If
        If m_ShowTestMessages Then
            MsgBox("Test6")
        End If
        If UpdateInstallation() <> 0 Then
            Return -1
        End If
        Return 0
    End Function
    ''' <summary>
    ''' Returns True unless both server lists have the same last-write time as their local copies,
    ''' compared as formatted strings. The paths come straight from settings, not from the GV_
    ''' globals. A missing file reports .NET's fixed default time, so a missing local copy next to
    ''' an existing server file counts as a difference.
    ''' </summary>
    Private Function IstUpdateNotwendig() As Boolean
        Dim TheFileName As String = GetSetting("JUMASXP", "PfadDefinition", "APUpdateInstallServerPath", String.Empty) & "\" & GC_FileListeInstall_FN
        Dim TheFileName2 As String = GetSetting("JUMASXP", "PfadDefinition", "APUpdateUpdateServerPath", String.Empty) & "\" & GC_FileListeUpdate_FN
        Dim TheFileName3 As String = GetSetting("JUMASXP", "PfadDefinition", "SoftwareApp", String.Empty) & "\" & GC_FileListeInstall_FN
        Dim TheFileName4 As String = GetSetting("JUMASXP", "PfadDefinition", "SoftwareApp", String.Empty) & "\" & GC_FileListeUpdate_FN
        Dim Info_First As New System.IO.FileInfo(TheFileName)
        Dim Info_Second As New System.IO.FileInfo(TheFileName2)
        Dim Info_Third As New System.IO.FileInfo(TheFileName3)
        Dim Info_Fourth As New System.IO.FileInfo(TheFileName4)
        If Info_First.LastWriteTime.ToString = Info_Third.LastWriteTime.ToString And Info_Second.LastWriteTime.ToString = Info_Fourth.LastWriteTime.ToString Then
            Return False
        Else
            Return True
        End If
    End Function
    ''' <summary>
    ''' Wraps the list of still-open programs in the prompt that Do_Install_Update shows with OK and
    ''' Cancel.
    ''' </summary>
    Private Function TerminalUpdatePCMessage(TheMessage As String) As String
        Return "Es gibt noch laufende Programme, die vor einem Update geschlossen werden müssen." & vbNewLine & vbNewLine & TheMessage & vbNewLine & vbNewLine & "Bitte sorgen Sie dafür, dass alle Programme geschlossen werden." & vbNewLine & "Dann drücken Sie bitte OK oder brechen den Start ab." & vbNewLine & vbNewLine & "Vielen Dank für Ihr Verständnis"
    End Function
    ''' <summary>
    ''' Message for terminal-connected workstations that are not the update PC; it names the main
    ''' workstation taken from settings.
    ''' </summary>
    Private Function TerminalArbeitsplatzMessage(TheNameHauptarbeitsplatz As String) As String
        Return "Sie sind mit Ihrem Arbeitsplatz an einen Terminalserver angeschlossen." & vbNewLine &
                                "Es gibt ein neues Update für Arbeitsplätze." & vbNewLine &
                                "Dieses muß auf dem Arbeitsplatz " & vbNewLine & vbNewLine &
                               TheNameHauptarbeitsplatz & vbNewLine & vbNewLine &
                                           "eingefügt werden, bevor Sie auf Ihrem Arbeitsplatz weiterarbeiten können." & vbNewLine & vbNewLine &
                                            " Vielen Dank für Ihr Verständnis"
    End Function

    ''' <summary>
    ''' Scans all processes for names containing any of four fixed substrings (ordinal,
    ''' case-sensitive Contains) and returns one line per match, with the owner from
    ''' GetLocalProcessOwner. Returns an empty string when nothing matches, which is what ends the
    ''' waiting loops in Do_Install_Update.
    ''' </summary>
    Private Function FindProcessesToClose() As String
        Dim TheMessage As New System.Text.StringBuilder("")
        Dim proceslist() As Process
        proceslist = Process.GetProcesses()
        For Each Proces As Process In proceslist
            If Proces.ProcessName.Contains("OUTLOOK") _
                Or Proces.ProcessName.Contains("WINWORD") _
                Or Proces.ProcessName.Contains("JuMaSXP") _
                Or Proces.ProcessName.Contains("Management Software für Anwälte und Notare") Then
                TheMessage.AppendLine("Bei dem Benutzer " & GetLocalProcessOwner(Proces.Id) & " ist noch das Programm " & Proces.ProcessName & " geöffnet!")
            End If
        Next

        Return TheMessage.ToString
    End Function
    ''' <summary>
    ''' Collects the owner of every process whose name contains "StartAlreTixNet", including the
    ''' current one. TheIndex is incremented per match, so the caller receives the count, and the
    ''' caller's array must be large enough for every match.
    ''' </summary>
    Private Sub FindProcessesUserListe(ByRef TheUserListe As String(), ByRef TheIndex As Integer)
        Dim proceslist() As Process
        proceslist = Process.GetProcesses()
        For Each Proces As Process In proceslist
            If Proces.ProcessName.Contains("StartAlreTixNet") Then
                TheUserListe(TheIndex) = GetLocalProcessOwner(Proces.Id)
                TheIndex += 1
            End If
        Next
    End Sub
    ''' <summary>
    ''' WMI lookup: the Win32_Process row whose Handle equals the pid. GetOwner fills its
    ''' out-parameter array with the user name at index 0 and the domain at index 1, and only the
    ''' user name is returned. Returns an empty string when no row is found or on any exception, for
    ''' example when the process has already exited.
    ''' </summary>
    Private Function GetLocalProcessOwner(ByVal pid As Integer) As String
        Try
            Dim pOwner As String = ""
            Dim query1 As ObjectQuery = New ObjectQuery("Select * From Win32_Process where Handle='" & pid & "'")
            Dim searcher1 As ManagementObjectSearcher = New ManagementObjectSearcher(query1)
            For Each TheWin32Process As ManagementObject In searcher1.Get
                ' Two elements, matching the two out parameters of GetOwner.
                Dim OwnerInfo(1) As String

                TheWin32Process.InvokeMethod("GetOwner", OwnerInfo)
                pOwner = OwnerInfo(0).ToString

                Exit For
            Next
            Return pOwner
        Catch ex As Exception

            Return ""
        End Try
    End Function
    ''' <summary>
    ''' Checks five settings in a fixed order (software path, terminal flag, install path, update
    ''' path, reports path) and asks for each empty one. The first cancelled dialog returns that
    ''' dialog's code (-1 to -5), an exception returns -10, and 0 means every setting is present.
    ''' The install path is asked before the update and reports paths because those dialogs derive
    ''' their preselected folders from it.
    ''' </summary>
    Function ExistsEinrichtungArbeitsplatz() As Short
        Try
            If GetSetting("JUMASXP", "PfadDefinition", "SoftwareApp", String.Empty) = String.Empty Then
                MsgBox("Der Pfad für die Arbeitsplatz-Software muss festgelegt werden." & vbNewLine &
                     "Bitte geben Sie den Pfad ein." & vbNewLine &
                      "Falls Sie Unterstützung brauchen helfen wir Ihnen gern." & vbNewLine &
                      "Sie erreiche uns unter  01234 56 78 900" & vbNewLine & vbNewLine &
                       "Vielen Dank für Ihr Verständnis")
                Dim TheRC As Integer = Me.AskAPSoftwarePath()
                If TheRC <> 0 Then
                    Return TheRC
                End If
            End If
            ' An empty default is used here, not "N", so that a question never answered is
            ' detected; Do_Install_Update later reads the same setting with "N" as default.
            If GetSetting("JUMASXP", "PfadDefinition", "IsTerminalServerConnected", String.Empty) = String.Empty Then
                Dim TheMessage As String = "Es muss festgelegt werden, ob dieser Arbeitsplatz " & vbNewLine
                TheMessage += "an einen Terminalserver gebunden ist." & vbNewLine
                TheMessage += "Wählen Sie bitte Ja oder Nein." & vbNewLine
                TheMessage += "Falls Sie Unterstützung brauchen helfen wir Ihnen gern." & vbNewLine
                TheMessage += "Sie erreiche uns unter  01234 56 78 900" & vbNewLine & vbNewLine
                TheMessage += "Vielen Dank für Ihr Verständnis"
                Dim TheRC As Integer = Me.AskTerminalServerConnection(TheMessage)
                If TheRC <> 0 Then
                    Return TheRC
                End If
            End If
            If GetSetting("JUMASXP", "PfadDefinition", "APUpdateInstallServerPath", String.Empty) = String.Empty Then
                MsgBox("Der Installations-Pfad  auf dem Server für Arbeitsplatz-Installationen muss festgelegt werden." & vbNewLine &
                       "Bitte geben Sie den Pfad ein." & vbNewLine &
                        "Falls Sie Unterstützung brauchen helfen wir Ihnen gern." & vbNewLine &
                        "Sie erreiche uns unter  01234 56 78 900" & vbNewLine & vbNewLine &
                         "Vielen Dank für Ihr Verständnis")
                Dim TheRC As Integer = Me.AskInstallPath()
                If TheRC <> 0 Then
                    Return TheRC
                End If
            End If
            If GetSetting("JUMASXP", "PfadDefinition", "APUpdateUpdateServerPath", String.Empty) = String.Empty Then
                MsgBox("Der Update-Pfad  auf dem Server für Arbeitsplatz-Updates muss festgelegt werden." & vbNewLine &
                       "Bitte geben Sie den Pfad ein." & vbNewLine &
                        "Falls Sie Unterstützung brauchen helfen wir Ihnen gern." & vbNewLine &
                        "Sie erreiche uns unter  01234 56 78 900" & vbNewLine & vbNewLine &
                         "Vielen Dank für Ihr Verständnis")
                Dim TheRC As Integer = Me.AskUpdatePath()
                If TheRC <> 0 Then
                    Return TheRC
                End If
            End If
            If GetSetting("JUMASXP", "PfadDefinition", "APUpdateBerichteServerPath", String.Empty) = String.Empty Then
                MsgBox("Der Berichte-Pfad  auf dem Server für Arbeitsplatz-Updates muss festgelegt werden." & vbNewLine &
                       "Bitte geben Sie den Pfad ein." & vbNewLine &
                        "Falls Sie Unterstützung brauchen helfen wir Ihnen gern." & vbNewLine &
                        "Sie erreiche uns unter  01234 56 78 900" & vbNewLine & vbNewLine &
                         "Vielen Dank für Ihr Verständnis")
                Dim TheRC As Integer = Me.AskBerichtePath()
                If TheRC <> 0 Then
                    Return TheRC
                End If
            End If
            Return 0
        Catch ex As Exception
            MsgBox("Bei der Funktion ExitsFileListenAusServerUpdate ist ein Fehler aufgetreten." & vbNewLine &
                              "Der Start wird abgebrochen." & vbNewLine &
                              "Bitte rufen Sie uns an." & vbNewLine &
                              "Sie erreiche uns unter  01234 56 78 900" & vbNewLine & vbNewLine &
                               "Vielen Dank für Ihr Verständnis")
            ' -10 is the shared error code that Do_Install_Update, like any other non-zero value,
            ' treats as a reason to close without launching.
            Return -10
        End Try
    End Function
    ''' <summary>
    ''' Folder dialog rooted at the user's roaming application-data folder. OK stores the selection
    ''' as SoftwareApp; any other result returns -1 and leaves the setting unchanged.
    ''' </summary>
    Private Function AskAPSoftwarePath() As Short
        Dim FileDialog As New System.Windows.Forms.FolderBrowserDialog
        With FileDialog
            .ShowNewFolderButton = True
            .Description = "Pfad für die Arbeitsplatz-Software"
            .RootFolder = Environment.SpecialFolder.ApplicationData
            If .ShowDialog <> System.Windows.Forms.DialogResult.OK Then
                Return -1
            Else
                SaveSetting("JUMASXP", "PfadDefinition", "SoftwareApp", .SelectedPath)
            End If
        End With
        Return 0
    End Function
    ''' <summary>
    ''' Yes stores "J" and No stores "N". Cancel or closing the box returns -2 and leaves the
    ''' setting empty, so ExistsEinrichtungArbeitsplatz asks again on the next run.
    ''' </summary>
    Private Function AskTerminalServerConnection(TheMessage As String) As Short
        Select Case MsgBox(TheMessage, MsgBoxStyle.YesNoCancel)
            Case MsgBoxResult.Yes
                SaveSetting("JUMASXP", "PfadDefinition", "IsTerminalServerConnected", "J")
                Return 0
            Case MsgBoxResult.No
                SaveSetting("JUMASXP", "PfadDefinition", "IsTerminalServerConnected", "N")
                Return 0
            Case Else
                Return -2
        End Select
    End Function
    ''' <summary>
    ''' No root folder is set, so the whole folder tree is offered. OK stores the install server
    ''' path; anything else returns -3.
    ''' </summary>
    Private Function AskInstallPath() As Short
        Dim FileDialog As New System.Windows.Forms.FolderBrowserDialog
        With FileDialog
            .ShowNewFolderButton = True
            .Description = "Server-Pfad für die ArbeitsplatzInstallation"
            If .ShowDialog <> System.Windows.Forms.DialogResult.OK Then
                Return -3
            Else
                SaveSetting("JUMASXP", "PfadDefinition", "APUpdateInstallServerPath", .SelectedPath)
            End If
        End With
        Return 0
    End Function
    ''' <summary>
    ''' Preselects a folder derived from the install path, for example "X:\App\Install" becomes
    ''' "X:\App\Update". Setting SelectedPath sits in its own Try, so a failure only shows a note
    ''' and the dialog still opens. Cancel returns -4.
    ''' </summary>
    Private Function AskUpdatePath() As Short
        Dim TheAlternativeInstall As String
        TheAlternativeInstall = GetSetting("JUMASXP", "PfadDefinition", "APUpdateInstallServerPath", "").ToString.Replace("\Install", "\Update")
        Dim FileDialog As New System.Windows.Forms.FolderBrowserDialog
        With FileDialog
            .ShowNewFolderButton = True
            .Description = "Server-Pfad für das Arbeitsplatz-Update"
            Try
                .SelectedPath = TheAlternativeInstall
            Catch ex As Exception
                MsgBox("Update Ordner existiert nicht!")
            End Try
            If .ShowDialog <> System.Windows.Forms.DialogResult.OK Then
                Return -4
            Else
                SaveSetting("JUMASXP", "PfadDefinition", "APUpdateUpdateServerPath", .SelectedPath)
            End If
        End With
        Return 0
    End Function
    ''' <summary>
    ''' Preselects a folder derived from the install path, for example
    ''' "X:\Data\Installation\ApUpdateInstall\Install" becomes "X:\Data\Berichte". Cancel returns
    ''' -5, OK stores the reports path that the ini file path is built from.
    ''' </summary>
    Private Function AskBerichtePath() As Short
        Dim TheAlternativeInstall As String
        TheAlternativeInstall = GetSetting("JUMASXP", "PfadDefinition", "APUpdateInstallServerPath", "").ToString.Replace("\Installation\ApUpdateInstall\Install", "\Berichte")
        Dim FileDialog As New System.Windows.Forms.FolderBrowserDialog
        With FileDialog
            .ShowNewFolderButton = True
            .Description = "Server-Pfad für die Arbeitsplatz-Berichte"
            Try
                .SelectedPath = TheAlternativeInstall
            Catch ex As Exception
                MsgBox("Berichte Ordner existiert nicht!")
            End Try
            If .ShowDialog <> System.Windows.Forms.DialogResult.OK Then
                Return -5
            Else
                SaveSetting("JUMASXP", "PfadDefinition", "APUpdateBerichteServerPath", .SelectedPath)
            End If
        End With
        Return 0
    End Function
    ''' <summary>
    ''' The second process scan runs only when the first name was not found.
    ''' </summary>
    Private Function IsWordOrOutlookRunning() As Boolean
        If IsProcessRunning("Winword") = True Then
            Return True
        Else
            Return IsProcessRunning("Outlook")
        End If
    End Function
    ''' <summary>
    ''' Case-insensitive substring match, done by lowercasing both sides, so "Winword" matches a
    ''' process named "WINWORD". Returns at the first hit.
    ''' </summary>
    Private Function IsProcessRunning(ByVal TheName As String) As Boolean
        For Each clsProcess As Process In Process.GetProcesses()
            If clsProcess.ProcessName.ToLower.Contains(TheName.ToLower) Then
                Return True
            End If
        Next
        Return False
    End Function
    ''' <summary>
    ''' Only checks that both server list files exist: a missing install list gives -1, a missing
    ''' update list gives -2, an exception gives -10. Nothing is read here.
    ''' </summary>
    Function GetFileListenAusServerUpdate() As Short
        Try
            Dim TheFileName As String
            TheFileName = GetSetting("JUMASXP", "PfadDefinition", "APUpdateInstallServerPath", String.Empty) & "\" & GC_FileListeInstall_FN
            If System.IO.File.Exists(TheFileName) = False Then
                MsgBox("Ihr Arbeitsplatz kann keine Verbindung zum Server herstellen." & vbNewLine &
                       "Der Programmstart muss abgebrochen werden." & vbNewLine &
                       "Falls Sie Unterstützung brauchen helfen wir Ihnen gern." & vbNewLine &
                       "Sie erreiche uns unter  01234 56 78 900" & vbNewLine & vbNewLine &
                       "Vielen Dank für Ihr Verständnis")
                Return -1

            End If
            TheFileName = GetSetting("JUMASXP", "PfadDefinition", "APUpdateUpdateServerPath", String.Empty) & "\" & GC_FileListeUpdate_FN
            If System.IO.File.Exists(TheFileName) = False Then
                MsgBox("Ihr Arbeitsplatz kann keine Verbindung zum Server herstellen." & vbNewLine &
                       "Der Programmstart muss abgebrochen werden." & vbNewLine &
                       "Falls Sie Unterstützung brauchen helfen wir Ihnen gern." & vbNewLine &
                       "Sie erreiche uns unter  01234 56 78 900" & vbNewLine & vbNewLine &
                       "Vielen Dank für Ihr Verständnis")
                Return -2

            End If
            Return 0
        Catch ex As Exception
            MsgBox("Bei der Funktion GetFileListenAusServerUpdate ist ein Fehler aufgetreten." & vbNewLine &
                   "Der Start wird abgebrochen." & vbNewLine &
                   "Bitte rufen Sie uns an." & vbNewLine &
                   "Sie erreiche uns unter  01234 56 78 900" & vbNewLine & vbNewLine &
                   "Vielen Dank für Ihr Verständnis")
            Return -10
        End Try
    End Function
    ''' <summary>
    ''' Base installation driven by the install server list. Terminal-connected workstations that
    ''' are not the update PC only record that fact and return 0. Otherwise an installation is
    ''' needed when the local list is missing or its last-write time differs from the server copy.
    ''' Changed files are copied and their timestamps set to the listed dates. Selected files are
    ''' queued for registration in an elevated batch, and the local list is replaced last, so a
    ''' failure before that point repeats the whole check on the next run. Returns 0 or -10.
    ''' </summary>
    Function BasicInstallation() As Short
        Dim IsInstallationNecessary As Boolean = False
        ' Paths of the files copied in this run, in copy order; there is room for 1001 entries.
        Dim TheFiles(0 To 1000) As String
        Dim TheFilesIndex As Integer = 0
        Dim RegisterListe As New System.Text.StringBuilder()
        Try
            If GV_IsTerminalServerConnected = "J" Then 'Wenn die Anwendung auf einem Terminalserver installiert ist
                If GV_IsTerminalServerUpdatePC <> "J" Then
                    m_EMU_System.WritePCInfosIsTerminalServer(GV_IniDatei_FPN)
                    Return 0
                End If
            End If
            If System.IO.File.Exists(GV_FileListeInstall_FPN) = False Then
                IsInstallationNecessary = True
                If m_ShowTestMessages Then
                    MsgBox("Test101")
                End If
            Else
                Dim Info_First As New System.IO.FileInfo(GV_FileListeInstall_FPN)
                Dim Info_Second As New System.IO.FileInfo(GetSetting("JUMASXP", "PfadDefinition", "APUpdateInstallServerPath", String.Empty) & "\" & GC_FileListeInstall_FN)
                If m_ShowTestMessages Then
                    MsgBox("Test102")
                End If
                ' Exact DateTime comparison, unlike the formatted-string comparison in
                ' IstUpdateNotwendig.
                If Info_First.LastWriteTime <> Info_Second.LastWriteTime Then
                    IsInstallationNecessary = True
                End If

            End If
            If IsInstallationNecessary = False Then
                If m_ShowTestMessages Then
                    MsgBox("Test103")
                End If
                Return 0
            End If
            Dim TheListe() As String = Nothing
            If m_ShowTestMessages Then
                MsgBox("Test104")
            End If
            Dim TheResult As String = My.Computer.FileSystem.ReadAllText(GetSetting("JUMASXP", "PfadDefinition", "APUpdateInstallServerPath", String.Empty) & "\" & GC_FileListeInstall_FN, System.Text.Encoding.Default)
            ' The list is split at line breaks. The loop below skips index 0 and the last element;
            ' with 5 elements (0 to 4) it handles indices 1 to 3.
            m_EMU_System.EMSplit(TheResult, TheListe, vbNewLine)
            For i = 1 To TheListe.GetUpperBound(0) - 1
                Dim TheFileInformation() As String = Nothing
                ' Entries of 3 characters or fewer, such as blank lines, are ignored.
                If TheListe(i).Length > 3 Then
                    If m_ShowTestMessages Then
                        MsgBox("Test105")
                    End If
                    ' Each entry is split at P_CAOF_Break into the file name at index 0 and its
                    ' last-write date at index 1. The date text is converted to Date implicitly
                    ' using the current culture, so an unparsable date throws and ends in the
                    ' Catch with -10.
                    m_EMU_System.EMSplit(TheListe(i), TheFileInformation, m_EMU_System.P_CAOF_Break)
                    Dim OriginalFileName As String = TheFileInformation(0).Trim
                    Dim TheOriginalFileDate As Date = TheFileInformation(1).Trim
                    ' The server file keeps the BACKSLASH token in its name while the target gets
                    ' real separators: "binBACKSLASHa.dll" is copied from "<install
                    ' path>\binBACKSLASHa.dll" to "<SoftwareApp>\bin\a.dll".
                    Dim TheFileName As String = OriginalFileName.Replace("BACKSLASH", "\")
                    Dim TheSourceFile As String = GetSetting("JUMASXP", "PfadDefinition", "APUpdateInstallServerPath", String.Empty) & "\" & OriginalFileName
                    Dim TheTargetFile As String = GV_SoftwareApp_FP & "\" & TheFileName
                    ' Entries whose resolved target lies outside the software folder, such as
                    ' "..BACKSLASHx.dll", are skipped; for every other entry the target's
                    ' subfolders are created next, so the copy has somewhere to go.
                    If IsPathInsideFolder(GV_SoftwareApp_FP, TheTargetFile) = False Then
                        Continue For
                    End If
                    '*******************
                    System.IO.Directory.CreateDirectory(System.IO.Path.GetDirectoryName(TheTargetFile))
                    '*******************
                    If System.IO.File.Exists(TheTargetFile) = False Then
                    ElseIf New System.IO.FileInfo(TheTargetFile).LastWriteTime <> TheOriginalFileDate Then
                    Else
                        ' Reached only when the target exists and already carries the listed date;
                        ' a missing file or a different date falls through to the copy.
                        Continue For
                    End If
                    ' The label is shown and repainted before the first copy, which may take a
                    ' while over the network.
                    If LabelUpdatesRunning.Visible = False Then
                        LabelUpdatesRunning.Visible = True
                        Application.DoEvents()
                    End If
                    LabelUpdatesRunning.Text = c_Neue_Updates_werden_installiert
                    LabelUpdatesRunning.Visible = True
                    Application.DoEvents()
                    ' The copy overwrites the target. Setting the listed date afterwards makes the
                    ' date check above match on the next run, so the same file is not copied
                    ' again.
                    System.IO.File.Copy(TheSourceFile, TheTargetFile, True)
                    TheFiles(TheFilesIndex) = TheTargetFile
                    Dim TheTargetFileInfo = New System.IO.FileInfo(TheTargetFile)
                    TheTargetFileInfo.LastWriteTime = TheOriginalFileDate
                    TheFilesIndex += 1
                End If

            Next
            ' Registration commands are built in a second pass, after all copies, so every file is
            ' in place before any registration runs.
            For i = 0 To TheFilesIndex - 1
                Dim FileToUpdate = New System.IO.FileInfo(TheFiles(i))
                If m_ShowTestMessages Then
                    MsgBox("Test106")
                End If


                ' Under Option Compare Text the name comparison ignores case; the first matching
                ' Case wins.
                Select Case FileToUpdate.Name
                    ' The 32-bit package is queued only on a 32-bit OS and the x64 package only on
                    ' a 64-bit OS, each as a quoted path followed by /quiet.
                    Case "sqlncli.msi"
                        If System.Environment.Is64BitOperatingSystem = False Then
                            RegisterListe.AppendLine("""" & FileToUpdate.FullName & """ /quiet")
                        End If
                    Case "sqlncli_x64.msi"
                        If System.Environment.Is64BitOperatingSystem Then
                            RegisterListe.AppendLine("""" & FileToUpdate.FullName & """ /quiet")
                        End If
                    ' Empty branches: files with these names are copied but get no command.
                    Case "AnyDesk.exe"
                    ' These components are queued as silent regsvr32 lines.
                    Case "MSWINSCK.OCX", "COMCAT.DLL", "COMDLG32.OCX", "MSCOMCT2.OCX", "MSCOMCTL.OCX", "MSDATGRD.OCX", "MSMAPI32.OCX"
                        PrepareRegisterfile(TheFiles(i), RegisterListe)
                    Case "msvcr71.dll", "AUTPRX32.DLL", "MSSTDFMT.DLL", "msvbvm60.dll", "OLEAUT32.DLL", "OLEPRO32.DLL", "RACREG32.DLL", "scrrun.dll"
                        PrepareRegisterfile(TheFiles(i), RegisterListe)
                    Case "JuMaSXPMakro.exe", "Juwel_VPN.exe"
                    Case "DWRCS32.msi", "DWRCSVista32.msi", "msodbcsql.msi", "sqlncli.msi", "msodbcsql.msi64", "sqlncli_x64.msi"
                    Case Else
                End Select
            Next
            ' The local install list is replaced only after every copy has succeeded.
            System.IO.File.Copy(GetSetting("JUMASXP", "PfadDefinition", "APUpdateInstallServerPath", String.Empty) & "\" & GC_FileListeInstall_FN, GV_FileListeInstall_FPN, True)
            ' The batch lives in a folder under roaming application data; it is deleted and
            ' rewritten on each run, so no commands are left over from an earlier run.
            Dim TheTempPath As String = System.Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\" & "AlreTixTemp"
            If System.IO.File.Exists(TheTempPath & "\" & "RegisterListeBasic.bat") Then
                System.IO.File.Delete(TheTempPath & "\" & "RegisterListeBasic.bat")
            End If
            IO.Directory.CreateDirectory(TheTempPath)
            ' Written in code page 437, an OEM code page, instead of the default encoding.
            Dim myRegisterListeWriter As New IO.StreamWriter(TheTempPath & "\" & "RegisterListeBasic.bat", False, System.Text.Encoding.GetEncoding(437))
            myRegisterListeWriter.Write(RegisterListe.ToString)
            myRegisterListeWriter.Close()
            ' cmd /c runs the batch and exits. UseShellExecute with Verb "runas" requests
            ' elevation, and WaitForExit blocks until the batch has finished. This runs even when
            ' no command was queued. Declining elevation makes Start throw, which ends in the
            ' Catch with -10.
            Dim proc As New Process()
            Dim FileName As String
            FileName = TheTempPath & "\" & "RegisterListeBasic.bat"
            proc.StartInfo.FileName = "cmd.exe"
            proc.StartInfo.Arguments = "/c """ & FileName & """"
            proc.StartInfo.UseShellExecute = True
            proc.StartInfo.Verb = "runas"
            proc.Start()
            proc.WaitForExit()
            Return 0
        Catch ex As Exception
            MsgBox("Bei der Funktion BasicInstallation ist ein Fehler aufgetreten." & vbNewLine &
            "Der Start wird abgebrochen." & vbNewLine &
            "Bitte rufen Sie uns an." & vbNewLine &
            "Sie erreiche uns unter  01234 56 78 900" & vbNewLine & vbNewLine &
            "Vielen Dank für Ihr Verständnis" & vbNewLine &
            ex.ToString &
            ex.ToString)
            Return -10
        End Try
    End Function
    ''' <summary>
    ''' Same pattern as BasicInstallation, applied to the update server list. In addition, it asks
    ''' the user to close programs before each copy and records a successful update in the ini file.
    ''' Registration runs only when commands were queued, through RegisterUpdate.exe, and the number
    ''' of copied files is stored. Returns 0 or -10.
    ''' </summary>
    Function UpdateInstallation() As Short
        ' Empty means no prompt is currently open; the waiting loop below relies on this.
        Dim TheMessageLabel As String = String.Empty
        Dim IsUpdateNecessary As Boolean = False
        Dim TheFiles(0 To 1000) As String
        Dim TheFilesIndex As Integer = 0
        Dim RegisterListe As New System.Text.StringBuilder()
        Try
            If GV_IsTerminalServerConnected = "J" Then 'Wenn die Anwendung auf einem Terminalserver installiert ist
                If GV_IsTerminalServerUpdatePC <> "J" Then
                    m_EMU_System.WritePCInfosIsTerminalServer(GV_IniDatei_FPN)
                    Return 0
                End If
            End If
            If m_ShowTestMessages Then
                MsgBox("Test202")
            End If
            If System.IO.File.Exists(GV_FileListeUpdate_FPN) = False Then
                IsUpdateNecessary = True
                If m_ShowTestMessages Then
                    MsgBox("Test203")
                End If
            Else
                Dim Info_First As New System.IO.FileInfo(GV_FileListeUpdate_FPN)
                Dim Info_Second As New System.IO.FileInfo(GetSetting("JUMASXP", "PfadDefinition", "APUpdateUpdateServerPath", String.Empty) & "\" & GC_FileListeUpdate_FN)
                If m_ShowTestMessages Then
                    MsgBox("Test204")
                End If
                ' Any difference in last-write time, in either direction, triggers the update.
                If Info_First.LastWriteTime <> Info_Second.LastWriteTime Then
                    IsUpdateNecessary = True
                    If m_ShowTestMessages Then
                        MsgBox("Test205")
                    End If
                End If

            End If
            If IsUpdateNecessary = False Then
                If m_ShowTestMessages Then
                    MsgBox("Test206")
                End If
                Return 0
            End If
            Dim TheListe() As String = Nothing
            Dim TheResult As String = My.Computer.FileSystem.ReadAllText(GetSetting("JUMASXP", "PfadDefinition", "APUpdateUpdateServerPath", String.Empty) & "\" & GC_FileListeUpdate_FN, System.Text.Encoding.Default)


            m_EMU_System.EMSplit(TheResult, TheListe, vbNewLine)
            ' Same skipping as in BasicInstallation: the first and last elements of the split list
            ' are not handled.
            For i = 1 To TheListe.GetUpperBound(0) - 1
                If m_ShowTestMessages Then
                    MsgBox("Test207")
                End If
                Dim TheFileInformation() As String = Nothing
                If TheListe(i).Length > 3 Then
                    m_EMU_System.EMSplit(TheListe(i), TheFileInformation, m_EMU_System.P_CAOF_Break)
                    Dim OriginalFileName As String = TheFileInformation(0).Trim
                    Dim TheOriginalFileDate As Date = TheFileInformation(1).Trim
                    Dim TheFileName As String = OriginalFileName.Replace("BACKSLASH", "\")
                    Dim TheSourceFile As String = GetSetting("JUMASXP", "PfadDefinition", "APUpdateUpdateServerPath", String.Empty) & "\" & OriginalFileName
                    Dim TheTargetFile As String = GV_SoftwareApp_FP & "\" & TheFileName
                    ' Targets resolving outside the software folder are skipped; for other
                    ' entries, subfolders are created before the copy.
                    If IsPathInsideFolder(GV_SoftwareApp_FP, TheTargetFile) = False Then
                        Continue For
                    End If
                    '*******************
                    System.IO.Directory.CreateDirectory(System.IO.Path.GetDirectoryName(TheTargetFile))
                    '*******************
                    If System.IO.File.Exists(TheTargetFile) = False Then
                    ElseIf New System.IO.FileInfo(TheTargetFile).LastWriteTime <> TheOriginalFileDate Then
                    Else
                        ' Reached only when the target exists with the listed date, so unchanged
                        ' files are neither copied nor registered.
                        Continue For
                    End If
                    ' Asks as long as the programs are running. Yes resets the label text so the
                    ' loop checks again; No or Cancel shows a message, closes the form and returns
                    ' -10. The check runs before each file that is copied; files already copied
                    ' stay in place and the local list is not replaced, so the next run compares
                    ' again.
                    While IsWordOrOutlookRunning() = True AndAlso TheMessageLabel = String.Empty

                        TheMessageLabel = "Bitte schliessen Sie Word und Outlook" & vbNewLine &
                                        "Drücken Sie bitte auf Ja, wenn Sie Word geschlossen haben" & vbNewLine &
                                        "Vielen Dank für Ihr Verständnis" & vbNewLine
                        If MsgBox(TheMessageLabel, MsgBoxStyle.YesNoCancel) <> MsgBoxResult.Yes Then
                            MsgBox("Das Starten von AlreTix Net wird abgebrochen")
                            Dispose(True)
                            Return -10
                        End If
                        TheMessageLabel = String.Empty
                    End While
                    LabelUpdatesRunning.Text = c_Neue_Updates_werden_installiert
                    LabelUpdatesRunning.Visible = True
                    Application.DoEvents()
                    ' After the copy, the target gets the listed date so the next run sees no
                    ' difference.
                    System.IO.File.Copy(TheSourceFile, TheTargetFile, True)
                    TheFiles(TheFilesIndex) = TheTargetFile
                    Dim TheTargetFileInfo = New System.IO.FileInfo(TheTargetFile)
                    TheTargetFileInfo.LastWriteTime = TheOriginalFileDate
                    TheFilesIndex += 1
                End If
            Next
            ' Registration commands are built only after all copies have finished.
            For i = 0 To TheFilesIndex - 1
                Dim FileToUpdate = New System.IO.FileInfo(TheFiles(i))
                If m_ShowTestMessages Then
                    MsgBox("Test208")
                End If
                Select Case FileToUpdate.Name
                    Case "JuMaSEC.ocx", "sevDataGrid2.ocx" 'Diese Datei kann nicht registriert werden, wenn sie in einem Tempory Ordner steht
                        PrepareRegisterfile(TheFiles(i), RegisterListe)
                    ' These libraries are queued for silent regsvr32 registration like the
                    ' components above.
                    Case "SQLDMO.dll", "AlreTixBaseTools.dll"
                        PrepareRegisterfile(TheFiles(i), RegisterListe)
                    ' Registered for COM with the .NET Framework v4 regasm from the Windows
                    ' folder; /codebase records the file's own path.
                    Case "AlretixNetLib.dll"
                        Dim TheRegAsm = """" & System.Environment.GetFolderPath(System.Environment.SpecialFolder.Windows) & "\Microsoft.NET\Framework\v4.0.30319\regasm.exe" & """"
                        RegisterListe.AppendLine(TheRegAsm & " " & """" & TheFiles(i) & """" & " /codebase")
                    Case Else
                End Select
            Next
            ' The local update list is replaced and a successful update recorded only after all
            ' copies succeeded, and before registration runs.
            System.IO.File.Copy(GetSetting("JUMASXP", "PfadDefinition", "APUpdateUpdateServerPath", String.Empty) & "\" & GC_FileListeUpdate_FN, GV_FileListeUpdate_FPN, True)
            m_EMU_System.WritePCInfos_PositvUpdate(GV_IniDatei_FPN)
            ' A single queued command is far longer than 10 characters, so any registration at all
            ' leads to the Else branch.
            If RegisterListe.ToString.Length <= 10 Then
            Else
                Dim TheTempPath As String = System.Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\" & "AlreTixTemp"
                If System.IO.File.Exists(TheTempPath & "\" & "RegisterListeUpdate.bat") Then
                    System.IO.File.Delete(TheTempPath & "\" & "RegisterListeUpdate.bat")
                End If
                IO.Directory.CreateDirectory(TheTempPath)
                Dim myRegisterListeWriter As New IO.StreamWriter(TheTempPath & "\" & "RegisterListeUpdate.bat", False, System.Text.Encoding.GetEncoding(437))
                myRegisterListeWriter.Write(RegisterListe.ToString)
                myRegisterListeWriter.Close()
                Dim proc As New Process
                Dim RegisterUpdateExe As String

                ' RegisterUpdate.exe from the software folder receives two quoted arguments: the
                ' path of JuMaSXP.exe in that folder and the path of the batch file.
                RegisterUpdateExe = System.IO.Path.Combine(GV_SoftwareApp_FP, "RegisterUpdate.exe")
                proc.StartInfo.FileName = RegisterUpdateExe
                proc.StartInfo.Arguments = """" & System.IO.Path.Combine(GV_SoftwareApp_FP, "JuMaSXP.exe") & """ " & """" & System.IO.Path.Combine(TheTempPath, "RegisterListeUpdate.bat") & """"
                proc.StartInfo.UseShellExecute = True
                ' Elevation is requested only when the OS version string compares at least "6";
                ' this is a string comparison under Option Compare Text.
                If My.Computer.Info.OSVersion >= "6" Then
                    proc.StartInfo.Verb = "runas"
                End If
                proc.Start()
                proc.WaitForExit()
            End If
            ' Stores how many files were copied in this run. Registry key names are
            ' case-insensitive, so this casing reaches the same settings section as the other
            ' calls.
            SaveSetting("JuMaSXP", "PfadDefinition", "UpdateInformationToPresent", TheFilesIndex.ToString)
            Return 0
        Catch ex As Exception
            MsgBox("Bei der Funktion UpdateInstallation ist ein Fehler aufgetreten." & vbNewLine &
                        "Der Start wird abgebrochen." & vbNewLine &
                        "Bitte rufen Sie uns an." & vbNewLine &
                        "Sie erreiche uns unter  01234 56 78 900" & vbNewLine & vbNewLine &
                        "Vielen Dank für Ihr Verständnis" & vbNewLine &
                        ex.ToString)
            Return -10
        End Try
    End Function
    ''' <summary>
    ''' Runs regsvr32 silently and elevated for one file and waits for it to finish; any error is
    ''' passed on to the caller.
    ''' </summary>
    Sub Registerfile(ByVal TheFile_FPN As String)
        Try
            Dim proc As New Process()
            proc.StartInfo.FileName = "regsvr32.exe"
            proc.StartInfo.Arguments = " /s " & """" & TheFile_FPN & """"
            proc.StartInfo.UseShellExecute = True
            proc.StartInfo.Verb = "runas"
            proc.Start()
            proc.WaitForExit()

        Catch ex As Exception
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Appends one silent regsvr32 command with the quoted path; both installation steps use it to
    ''' build their batch text.
    ''' </summary>
    Sub PrepareRegisterfile(ByVal TheFile_FPN As String, ByRef TheStringBuilder As System.Text.StringBuilder)
        Try

            TheStringBuilder.AppendLine("regsvr32.exe" & " /s " & """" & TheFile_FPN & """")
        Catch ex As Exception
            Throw

        End Try
    End Sub
    ''' <summary>
    ''' Silent, elevated unregistration of one file; errors are ignored. The parameter has no type
    ''' and is therefore Object.
    ''' </summary>
    Sub UnRegisterfile(TheFile_FPN)
        Try
            Dim proc As New Process()
            proc.StartInfo.FileName = "regsvr32.exe"
            proc.StartInfo.Arguments = " /s /u " + """" + TheFile_FPN + ControlChars.Quote
            proc.StartInfo.UseShellExecute = True
            proc.StartInfo.Verb = "runas"
            proc.Start()
            proc.WaitForExit()

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Starts AlreTixXp.exe from the software folder without the shell and waits up to 20000 ms for
    ''' it to become idle. If its main window title contains "Fehler" in any case, it is killed and
    ''' started once elevated; that instance is waited on and killed as well. The Proc object is
    ''' then started again normally, and this last start is not waited on. Any exception, including
    ''' a target without a window, shows a support message.
    ''' </summary>
    Sub StartAlreTix()
        Try
            Dim Proc As New Process()
            Dim Prog = GV_SoftwareApp_FP & "\AlreTixXp.exe"
            Proc.StartInfo.FileName = Prog
            Proc.StartInfo.UseShellExecute = False
            Proc.Start()
            Proc.WaitForInputIdle(20000)
            If InStr(Proc.MainWindowTitle, "Fehler", CompareMethod.Text) > 0 Then
                Proc.Kill()
                Dim Proc2 As New Process
                With Proc2
                    .StartInfo.FileName = Prog
                    .StartInfo.UseShellExecute = True
                    .StartInfo.Verb = "runas"
                    .Start()
                    .WaitForInputIdle(20000)
                    .Kill()
                End With
                With Proc
                    .StartInfo.FileName = Prog
                    .StartInfo.UseShellExecute = False
                    .Start()
                End With
            End If

        Catch ex As Exception
            MsgBox("Bitte wenden Sie sich an Ihr Betreuungsteam  01234 56 78 900")
        End Try
    End Sub
    ''' <summary>
    ''' Records the launcher's version and executable path in settings; exceptions are passed on to
    ''' Do_Install_Update.
    ''' </summary>
    Private Sub SetAppNameAndVersionToReg()
        Try
            SaveSetting("JUMASXP", "PfadDefinition", "StartAlreTixNetVersion", Reflection.Assembly.GetExecutingAssembly().GetName().Version.ToString)
            SaveSetting("JUMASXP", "PfadDefinition", "StartAlreTixNetPath", Application.ExecutablePath.ToString())
        Catch ex As Exception
            Throw
        End Try

    End Sub
    ''' <summary>
    ''' A lock file in the reports folder keeps other workstations from reinstalling at the same
    ''' time. It is created before the install and deleted on every path afterwards, including both
    ''' Catch blocks. The version guards compare strings, not numbers, under Option Compare Text.
    ''' </summary>
    Sub UpdateStartAlreTixKundenUpdateAll()
        Dim TheSperrFile As String = Nothing
        Try
            Dim TheCurrentVersion As String
            TheCurrentVersion = "1.1.2.22" 'Diese Version wird geändert, wenn StartAlreTixKundenUpdateAll geändert wird
            If TheCurrentVersion < "1.1.2.02" Then
                TheSperrFile = GetSetting("JUMASXP", "PfadDefinition", "APUpdateBerichteServerPath", String.Empty) & "\" & "Sperr" & ".txt"
                If System.IO.File.Exists(TheSperrFile) = False Then
                    IO.File.WriteAllText(TheSperrFile, "Die Datei sperrt die Erzeugung von StartAlreTixKundenAll")

                    ' The program folder is derived from the reports path: "X:\Data\Berichte"
                    ' becomes "X:\Data\NetProgramme\StartAlreTixKundenUpdateAll".
                    Dim TheNetProgramm As String = GetSetting("JUMASXP", "PfadDefinition", "APUpdateBerichteServerPath", String.Empty).Replace("Berichte", "NetProgramme\StartAlreTixKundenUpdateAll")
                    Dim TheStartUpdatePath = TheNetProgramm & "\StartAlreTixKundenUpdateAll.exe"
                    Dim TheVersionStartJuma As String
                    If System.IO.File.Exists(TheStartUpdatePath) Then
                        TheVersionStartJuma = FileVersionInfo.GetVersionInfo(TheStartUpdatePath).FileVersion.ToString
                    Else
                        TheVersionStartJuma = "1.0.0.1"
                    End If
                    If TheCurrentVersion > TheVersionStartJuma Then
                        ' Any old Listetemp.txt in the software folder is deleted so the installer
                        ' starts from an empty list.
                        Dim ThePath = GetSetting("JUMASXP", "PfadDefinition", "SoftwareApp", "") & "\" & "Listetemp.txt"
                        System.IO.Directory.CreateDirectory(System.IO.Path.GetDirectoryName(ThePath))
                        If System.IO.File.Exists(ThePath) Then 'Prüfen ob eine solche Datei existiert
                            System.IO.File.Delete(ThePath)
                        End If
                        Dim myInstaller As New IxteVex.cls_EMU_Install
                        Try
                            myInstaller.InstallFromWorkstation_StartAlreTixKundenUpdateAll(TheNetProgramm, ThePath)

                        Catch ex As Exception
                            ' An installer failure removes the lock and shows the exception text;
                            ' the outer block then deletes the lock again only if it still exists.
                            If System.IO.File.Exists(TheSperrFile) = True Then
                                System.IO.File.Delete(TheSperrFile)
                            End If
                            MessageBox.Show("StartUpdate nicht neu installiert kein Zugriff" & vbNewLine &
                                    "Bitte den Service anrufen" & vbNewLine & vbNewLine & vbNewLine &
                            ex.ToString)
                        End Try
                    End If
                    If System.IO.File.Exists(TheSperrFile) = True Then
                        System.IO.File.Delete(TheSperrFile)
                    End If
                End If
            End If
        Catch ex As Exception
            ' Outer failure path: the lock is removed here as well, so the next attempt is not
            ' blocked.
            If System.IO.File.Exists(TheSperrFile) = True Then
                System.IO.File.Delete(TheSperrFile)
            End If
            MessageBox.Show("StartUpdate nicht neu installiert" & vbNewLine &
                                    "Bitte den Service anrufen" & vbNewLine & vbNewLine & vbNewLine &
                             ex.ToString)
        End Try

    End Sub
    ''' <summary>
    ''' Both paths are resolved to absolute form, and the function returns True only when the file
    ''' lies strictly below the base folder. The trailing separator stops sibling folders from
    ''' matching: for base "C:\App", the file "C:\AppX\a.dll" does not start with "C:\App\". The
    ''' length check rejects the base folder itself, and an invalid path returns False.
    ''' </summary>
    Private Function IsPathInsideFolder(ByVal TheBaseFolder As String, ByVal TheFile As String) As Boolean
        Try
            Dim TheBase As String = System.IO.Path.GetFullPath(TheBaseFolder & "\")
            If TheBase.EndsWith(System.IO.Path.DirectorySeparatorChar.ToString()) = False Then
                TheBase &= System.IO.Path.DirectorySeparatorChar
            End If
            Dim TheFull As String = System.IO.Path.GetFullPath(TheFile)
            Return TheFull.StartsWith(TheBase, StringComparison.OrdinalIgnoreCase) AndAlso TheFull.Length > TheBase.Length
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Each checkpoint writes its own file into a fixed folder. The file name is the text with
    ''' colons removed, since colons are not allowed in Windows file names, and identical text
    ''' overwrites the earlier file.
    ''' </summary>
    Sub TraceToFile(TheString As String)
        System.IO.Directory.CreateDirectory("C:\tmp")
        IO.File.WriteAllText("C:\tmp\" & TheString.Replace(":", "") & ".txt", TheString)
    End Sub

End Class
