Imports System.Text
Imports IxteVex

''' <summary>
''' IxteVex's reporting, transfer, log, install, mail and shortcut jobs against the server
''' stand-ins. KundeNummer has no database here: its retry notices are closed at once, and it
''' gives 999999.
''' </summary>
Public Class IxteVexTests
    Implements IClassFixture(Of StandInServers)

    ''' <summary>
    ''' The class fixture shares the server and mail folders among all tests of this class.
    ''' </summary>
    Private ReadOnly m_Servers As StandInServers
    ''' <summary>
    ''' Field initializers run for each test instance, so every test gets a fresh base folder; m_Ini
    ''' depends on m_Base, which is declared and set first.
    ''' </summary>
    Private ReadOnly m_Base As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "alretix-kunde-" & Guid.NewGuid.ToString("N"))).FullName
    Private ReadOnly m_Ini As String = Path.Combine(m_Base, "Berichte", "AlreTixKundenUpdateAll.ini")
    Private ReadOnly m_System As New cls_EMU_System

    Public Sub New(ByVal TheServers As StandInServers)
        m_Servers = TheServers
        ' Settings are cleared before SpecialUpdateSicherungPfad is pointed at this test's folder,
        ' so no setting from an earlier test carries over.
        Workstation.ClearSettings()
        SaveSetting("JUMASXP", "AlreTixUpdate", "SpecialUpdateSicherungPfad", m_Base)
        Directory.CreateDirectory(Path.Combine(m_Base, "Berichte"))
        ' These are the upload targets the tests rely on: the customer folder 999999 and the
        ' helper program's folder.
        For Each TheFolder In {"RelatingClients/999999", "RelatingProgs/StandardTextPrepare"}
            Directory.CreateDirectory(Path.Combine(m_Servers.Server, TheFolder))
        Next
    End Sub

    ''' <summary>Runs TheJob as the programs do, on a window thread, closing the retry notices.</summary>
    Private Shared Sub Run(ByVal TheJob As Action)
        Dim TheRun As New MainFormRun
        ' A fresh MainFormRun per call, so no recorded messages carry over from one job to the
        ' next.
        TheRun.Run(TheJob, 120)
    End Sub

    Private Function ReadBack(ByVal TheServerName As String) As Byte()
        ' Each read-back goes to its own new file under m_Base, so repeated reads never meet an
        ' old copy.
        Dim TheCopy = Path.Combine(m_Base, "zurueck", Guid.NewGuid.ToString("N"))
        ' Reading through the client call decodes the stored file, so comparisons check the round
        ' trip of save and read rather than the server's bytes.
        Call New cls_EMU_WebConnection(False).Read_ClientFile_Compcrypt_FromWeb("ftp://www.vendor.example/" & TheServerName, TheCopy)
        Return File.ReadAllBytes(TheCopy)
    End Function

    <Fact>
    Public Sub TheReportIniIsWrittenFromTheTemplateAndUploadedUnderTheCustomerNumber()
        Run(Sub()
                ' The global write fills the report INI from the template, and the try write then
                ' records system 1's attempt.
                m_System.WriteAllGlobalSystemInfos()
                m_System.WriteAllSystemInfosTry(1, "15.12.2026 10:00:00", Nothing, Nothing)
            End Sub)
        Assert.Equal("999999", m_System.ReadPrivateProfileString("Global", "Hauptkundennummer", m_Ini))
        ' SaveForEmail is expected at 3, and LastPositivUpdate keeps its initial value because
        ' only a try was written.
        Assert.Equal("3", m_System.ReadPrivateProfileString("Global", "SaveForEmail", m_Ini))
        Assert.Equal("15.12.2026 10:00:00", m_System.ReadPrivateProfileString("System1", "LastTryUpdate", m_Ini))
        Assert.Equal("1.1.2000", m_System.ReadPrivateProfileString("System1", "LastPositivUpdate", m_Ini))
        ' The uploaded copy must equal the local INI byte for byte.
        Assert.Equal(File.ReadAllBytes(m_Ini), ReadBack("RelatingClients/999999/Info.compcrypt"))
    End Sub

    <Fact>
    Public Sub AnExistingReportIniKeepsItsWorkstationSections()
        ' A report INI with one workstation section already exists.
        File.WriteAllText(m_Ini, "[Arbeitsplatz001122334455]" & vbCrLf & "USER=anna" & vbCrLf)
        Run(Sub() m_System.WriteAllGlobalSystemInfos())
        ' The global write adds the Global section without losing the existing one.
        Assert.Equal("anna", m_System.ReadPrivateProfileString("Arbeitsplatz001122334455", "USER", m_Ini))
        Assert.Equal("999999", m_System.ReadPrivateProfileString("Global", "Hauptkundennummer", m_Ini))
    End Sub

    <Fact>
    Public Sub TheSftpServerIsTrustedOnlyWithTheHostKeyOfTheFirstConnection()
        ' Dropping the shared client makes the first save open a new connection and record the
        ' host key.
        cls_EMU_WebConnection.KillSftpClient()
        Dim TheFile = Path.Combine(m_Base, "a.txt")
        File.WriteAllText(TheFile, "a")
        Dim TheWeb As New cls_EMU_WebConnection(False)
        TheWeb.Save_ClientFile_CompCrypt_ToWeb(TheFile, "ftp://www.vendor.example/RelatingClients/999999/a.compcrypt")
        Assert.True(cls_SFTPShared.SFTP_Client.IsConnected)
        ' The key of the first connection is stored in the settings.
        Assert.NotEqual("", GetSetting("JUMASXP", "AlreTixUpdate", "SftpHostKey"))

        cls_EMU_WebConnection.KillSftpClient()
        ' A stored key that cannot match the server's makes the next connection fail.
        SaveSetting("JUMASXP", "AlreTixUpdate", "SftpHostKey", Convert.ToBase64String({1, 2, 3}))
        ' The save throws and the client stays disconnected; the final kill leaves no client
        ' behind for the next test.
        Assert.ThrowsAny(Of Exception)(Sub() TheWeb.Save_ClientFile_CompCrypt_ToWeb(TheFile, "ftp://www.vendor.example/RelatingClients/fehlt/a.compcrypt"))
        Assert.False(cls_SFTPShared.SFTP_Client.IsConnected)
        cls_EMU_WebConnection.KillSftpClient()
    End Sub

    <Fact>
    Public Sub ASavedFileIsReadBackByteForByte()
        Dim TheOriginal = Path.Combine(m_Base, "daten.bin")
        ' An upper bound of 70000 gives 70001 bytes, and seed 7 makes them the same on every run.
        Dim TheBytes(70000) As Byte
        Call New Random(7).NextBytes(TheBytes)
        File.WriteAllBytes(TheOriginal, TheBytes)
        Call New cls_EMU_WebConnection(False).Save_ClientFile_CompCrypt_ToWeb(TheOriginal, "ftp://www.vendor.example/RelatingClients/999999/daten.bin.compcrypt")
        ' The server holds transformed bytes, not the original ones.
        Assert.NotEqual(TheBytes, File.ReadAllBytes(Path.Combine(m_Servers.Server, "RelatingClients", "999999", "daten.bin.compcrypt")))
        ' Dropping the client makes the read-back use a new connection.
        cls_EMU_WebConnection.KillSftpClient()
        Assert.Equal(TheBytes, ReadBack("RelatingClients/999999/daten.bin.compcrypt"))
    End Sub

    <Fact>
    Public Sub TheLogsPutTheServersOldTextFirstAndAreUploaded()
        Dim TheNet As New cls_EMU_NetConnection
        Dim TheWeb As New cls_EMU_WebConnection(True)
        Run(Sub()
                ' Writes the old texts locally and uploads them.
                TheNet.SaveActionAndErrorToCurrent(New StringBuilder("alt A"), New StringBuilder("alt F"))
                TheWeb.SaveActionAndErrorToWeb()
                ' The local action log is overwritten here; the result below shows that the
                ' server's text is taken instead of this local content.
                File.WriteAllText(TheNet.P_VCOF_Net_Update_LastAction_FPN, "lokal")
                TheNet.SaveActionAndErrorToCurrentAndWeb(New StringBuilder("neu A"), New StringBuilder("neu F"))
            End Sub)
        ' The server's text comes first, then the new entry, each ending with a newline.
        Assert.Equal("alt A" & Environment.NewLine & "neu A" & Environment.NewLine, File.ReadAllText(TheNet.P_VCOF_Net_Update_LastAction_FPN))
        Assert.Equal("alt F" & Environment.NewLine & "neu F" & Environment.NewLine, File.ReadAllText(TheNet.P_VCOF_Net_Update_LastError_FPN))
        Assert.Equal(File.ReadAllBytes(TheNet.P_VCOF_Net_Update_LastAction_FPN), ReadBack("RelatingClients/999999/LastActionUpdate.compcrypt"))
    End Sub

    <Fact>
    Public Sub TheEmailTransferSendsTheThreeReportsOncePerDayFromSixteenOn()
        Dim TheNet As New cls_EMU_NetConnection
        TheNet.SaveActionAndErrorToCurrent(New StringBuilder("Aktion"), New StringBuilder("Fehler"))
        ' Without port and SSL keys: SMTP's own port 25, no SSL.
        File.WriteAllText(m_Ini, "[Global]" & vbCrLf & "Hauptkundennummer=4711" & vbCrLf & "TransferPerEmail=J" & vbCrLf & "SaveForEmail=7" & vbCrLf)
        ' The mail folder is shared by the class, so counts are taken relative to this figure.
        Dim TheMailsBefore = Directory.GetFiles(m_Servers.Mails).Length
        ' The web write sends no mail even though TransferPerEmail=J and SaveForEmail is set.
        Run(Sub() m_System.WriteAllGlobalSystemInfos_WriteToWeb())
        Assert.Equal(TheMailsBefore, Directory.GetFiles(m_Servers.Mails).Length)

        Run(Sub() m_System.WriteGlobalSystemInfos16())
        ' The newest file by write time is this test's mail.
        Dim TheMail = File.ReadAllText(Directory.GetFiles(m_Servers.Mails).OrderBy(Function(f) File.GetLastWriteTime(f)).Last)
        Assert.Contains("From: u4711@vendor.example", TheMail)
        Assert.Contains("To: updatereports@vendor.example", TheMail)
        ' The three reports are attached with .txt appended to their names.
        For Each TheName In {"AlreTixKundenUpdateAll.ini.txt", "LastActionUpdate.txt.txt", "LastErrorUpdate.txt.txt"}
            Assert.Contains("name=" & TheName, TheMail)
        Next
        ' After sending, SaveForEmail is reset to 0 and the action log is cleared to a dot and a
        ' space.
        Assert.Equal("0", m_System.ReadPrivateProfileString("Global", "SaveForEmail", m_Ini))
        Assert.Equal(". ", File.ReadAllText(TheNet.P_VCOF_Net_Update_LastAction_FPN))

        ' Within a day of the last mail nothing is sent, whatever SaveForEmail says.
        Run(Sub() m_System.WriteGlobalSystemInfos16())
        Run(Sub() m_System.WriteGlobalSystemInfos16())
        ' Only the first of the three calls added a mail.
        Assert.Equal(TheMailsBefore + 1, Directory.GetFiles(m_Servers.Mails).Length)
    End Sub

    <Fact>
    Public Sub AHelperProgramIsInstalledFromTheServersListWithBackupAndSettings()
        Dim TheNet As New cls_EMU_NetConnection
        ' Staging folder for the helper program's files before they are uploaded.
        Dim TheStage = Directory.CreateDirectory(Path.Combine(m_Base, "Provider")).FullName
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "StartAlretixUpdater.exe"), Path.Combine(TheStage, "StandardTextPrepare.exe"))
        File.WriteAllText(Path.Combine(TheStage, "Liesmich.txt"), "neu")
        ' The list names the program, a readme and an entry that climbs out with two dots.
        File.WriteAllText(Path.Combine(TheStage, "FileListe.txt"), "StandardTextPrepare.exe" & vbCrLf & "Liesmich.txt" & vbCrLf & "..\ausserhalb.txt" & vbCrLf)
        File.WriteAllText(Path.Combine(TheStage, "ausserhalb.txt"), "nicht holen")
        Dim TheWeb As New cls_EMU_WebConnection(True)
        For Each TheName In {"FileListe.txt", "StandardTextPrepare.exe", "Liesmich.txt", "ausserhalb.txt"}
            TheWeb.Save_ProviderFile_CompCrypt_ToWeb(Path.Combine(TheStage, TheName), "ftp://www.vendor.example/RelatingProgs/StandardTextPrepare/" & TheName & ".compcrypt")
        Next
        ' A file also sits where the two-dot entry points on the server, yet the install must
        ' still not fetch it.
        File.Copy(Path.Combine(TheStage, "ausserhalb.txt"), Path.Combine(m_Servers.Server, "RelatingProgs", "ausserhalb.txt.compcrypt"))
        Dim TheApp = Directory.CreateDirectory(TheNet.P_VCOF_NET_AppDirStandardTextPrepare).FullName
        ' An older readme is already installed, so the backup can be checked.
        File.WriteAllText(Path.Combine(TheApp, "Liesmich.txt"), "alt")

        Assert.Equal(0, New cls_EMU_Install().Decide_Instal_StandardTextPrepare())

        Assert.Equal("neu", File.ReadAllText(Path.Combine(TheApp, "Liesmich.txt")))
        ' The replaced file's previous content is kept in a folder named like the app folder with
        ' temp appended.
        Assert.Equal("alt", File.ReadAllText(Path.Combine(TheApp & "temp", "Liesmich.txt")))
        Assert.False(File.Exists(Path.Combine(m_Base, "NetProgramme", "ausserhalb.txt")))
        ' The path and version of the installed program are saved in the settings.
        Assert.Equal(TheNet.P_VCOF_NET_AppExeStandardTextPrepareExe, GetSetting("JUMASXP", "AlreTixUpdate", "StandardTextPreparePathName"))
        Assert.Equal("1.0.0.0", GetSetting("JUMASXP", "AlreTixUpdate", "StandardTextPrepareVersion"))
        ' Installed and current: the next decision installs nothing.
        File.WriteAllText(Path.Combine(TheApp, "Liesmich.txt"), "lokal")
        Assert.Equal(0, New cls_EMU_Install().Decide_Instal_StandardTextPrepare())
        Assert.Equal("lokal", File.ReadAllText(Path.Combine(TheApp, "Liesmich.txt")))
    End Sub

    <Fact>
    Public Sub KundenDatenFillsEachSystemFromItsIniAndFileDsn()
        ' Two systems, each with a registry entry pointing at an INI whose FileDSN names a DSN
        ' file.
        For i = 1 To 2
            Dim TheFolder = Directory.CreateDirectory(Path.Combine(m_Base, "System" & i)).FullName
            File.WriteAllText(Path.Combine(TheFolder, "k.dsn"), "[ODBC]" & vbCrLf & "SERVER=Server" & i & vbCrLf & "database=Kanzlei" & i & vbCrLf)
            ' Datenbanken points below the system folder.
            File.WriteAllText(Path.Combine(TheFolder, "j.ini"), "[paths]" & vbCrLf & "FileDSN=" & Path.Combine(TheFolder, "k.dsn") & vbCrLf & "Datenbanken=" & TheFolder & "\DB" & vbCrLf)
            SaveSetting("JUMASXP", "AlreTixUpdate", "System0" & i & "jxp", Path.Combine(TheFolder, "j.ini"))
        Next
        ' KundenDaten reads each system's INI and DSN and keeps the server and catalog of each
        ' system.
        Call New cls_EMU_NetConnection().KundenDaten()
        Dim TheDB As New cls_EMU_SystemDB
        ' The catalog comes from the lower-case database key and the server from SERVER, for each
        ' system in turn.
        Assert.Equal({"Kanzlei1", "Server1", "Kanzlei2", "Server2"}, {TheDB.CatalogName(1), TheDB.ServerName(1), TheDB.CatalogName(2), TheDB.ServerName(2)})
        ' The number of systems found, as text.
        Assert.Equal("2", New cls_EMU_NetConnection().P_VCOF_NET_SteuerungenMax)
    End Sub

    <Fact>
    Public Sub SollUpdateErfolgenComparesTheLastPositiveUpdateWithTheServicesDate()
        ' System 2 records nie, which is not a date.
        File.WriteAllText(m_Ini, "[System1]" & vbCrLf & "LastPositivUpdate=01.06.2024 10:00:00" & vbCrLf & "[System2]" & vbCrLf & "LastPositivUpdate=nie" & vbCrLf)
        ' Only a later services date triggers an update: one second later gives true, while the
        ' same moment or an earlier date gives false.
        Assert.True(m_System.SollUpdateErfolgen("01.06.2024 10:00:01", 1))
        Assert.False(m_System.SollUpdateErfolgen("01.06.2024 10:00:00", 1))
        Assert.False(m_System.SollUpdateErfolgen("01.01.2024", 1))
        ' A recorded value that is not a date counts as due.
        Assert.True(m_System.SollUpdateErfolgen("01.01.2024", 2))
        ' A services date that cannot be read as a date throws.
        Assert.ThrowsAny(Of Exception)(Function() m_System.SollUpdateErfolgen("kein Datum", 1))
    End Sub

    <Fact>
    Public Sub ADesktopShortcutIsWrittenWithTargetAndDescription()
        ' The desktop folder may not exist on this machine; CreateDirectory returns it either way.
        Dim TheDesktop = Directory.CreateDirectory(Environment.GetFolderPath(Environment.SpecialFolder.Desktop)).FullName
        Assert.True(m_System.CreateDesktopShortcut("AlreTix Test", "/opt/ziel.exe", "Beschreibung", "/opt/ziel.ico"))
        ' The shortcut is written as plain text lines, with icon index 0 appended to the icon
        ' path.
        Assert.Equal({"[Shortcut]", "TargetPath=/opt/ziel.exe", "Description=Beschreibung", "IconLocation=/opt/ziel.ico,0"}, File.ReadAllLines(Path.Combine(TheDesktop, "AlreTix Test.lnk")))
    End Sub
End Class
