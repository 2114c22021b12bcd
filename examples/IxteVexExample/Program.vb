''' <summary>
''' IxteVex's jobs one after the other, on settings, folders and a database made here, against the
''' SFTP, FTP, web, mail and SQL Server stand-ins (started by .ci/example-ixtevex.sh):
''' IxteVexExample BASEFOLDER SERVERFOLDER
''' BASEFOLDER holds the customer's side (settings' paths, reports, installed programs);
''' SERVERFOLDER is the folder that the SFTP and web stand-ins serve.
''' </summary>
Module Program

    ''' <summary>The e-mail transfer's settings are keys of the report INI that the provider sets.</summary>
    Private Declare Function WritePrivateProfileString Lib "kernel32" Alias "WritePrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpString As String, ByVal lpFileName As String) As Long

    ''' <summary>
    ''' Absolute path of the customer's side (first argument), set once in Main and used by every
    ''' helper below.
    ''' </summary>
    Private m_Base As String
    ''' <summary>
    ''' Absolute path of the folder the server side serves (second argument). ShowServerFile and
    ''' UploadCustomer build their paths from it.
    ''' </summary>
    Private m_Server As String
    ''' <summary>The customer number that the customer's database Kanzlei1 holds.</summary>
    Private Const c_Kunde As String = "4711"

    ''' <summary>
    ''' Main must run in a single-threaded apartment for the form and shortcut work done by the
    ''' library calls.
    ''' </summary>
    <STAThread>
    Sub Main(ByVal TheArgs() As String)
        ' CreateDirectory also succeeds for an existing folder and returns its DirectoryInfo, so
        ' FullName turns a relative argument into an absolute path. With no arguments, TheArgs(0)
        ' throws.
        m_Base = Directory.CreateDirectory(TheArgs(0)).FullName
        m_Server = Directory.CreateDirectory(TheArgs(1)).FullName
        ' The settings, ini files and server folders must exist before the IxteVex objects below
        ' are created and read them.
        PrepareCustomer()
        PrepareDatabase()

        Dim TheSystem As New IxteVex.cls_EMU_System
        Dim TheNet As New IxteVex.cls_EMU_NetConnection
        Dim TheWeb As New IxteVex.cls_EMU_WebConnection(False)
        ' The report INI whose keys are printed after the later steps and written directly before
        ' the e-mail step.
        Dim TheIni = TheNet.P_VCOF_Net_Update_IniFile_FPN

        ShowStep("KundenDaten (System01jxp, System02jxp)")
        ' Reads the two systems registered by PrepareCustomer under System01jxp and System02jxp.
        TheNet.KundenDaten()
        Dim TheDB As New IxteVex.cls_EMU_SystemDB
        ' Only two systems were prepared, so the loop stops at 2.
        For i = 1 To 2
            Console.WriteLine("  System{0}: Datenbank {1} auf Server {2}", i, TheDB.CatalogName(i), TheDB.ServerName(i))
        Next

        ShowStep("CreateConnectionClient (System1) und KundeNummer aus SP_KA11_P1_Kanzlei_LD")
        ' Opens the connection for system 1, whose DSN names the database Kanzlei1 built in
        ' PrepareDatabase.
        TheDB.CreateConnectionClient(TheDB.ServerName(1), TheDB.CatalogName(1), 1)
        ' Printed before any change, so it shows the customer number inserted by PrepareDatabase.
        Console.WriteLine("  KundeNummer(1) = {0}", TheSystem.KundeNummer(1))

        ShowStep("CreateClientDBValues, SaveDatabaseForUpdate, eine Änderung, RestoreDatabase")
        Dim TheDBAction As New StringBuilder, TheDBError As New StringBuilder
        TheDB.CreateClientDBValues(TheDBAction, TheDBError)
        For i = 1 To 2
            Console.WriteLine("  System{0}: Server-Version {1}", i, TheDB.Version(i))
        Next
        TheDB.SaveDatabaseForUpdate(TheDBAction, TheDBError, 1)
        ' The backup is expected in the DB folder that PrepareCustomer wrote as Datenbanken into
        ' System1's ini. FileInfo.Length throws FileNotFoundException if the file is missing.
        Dim TheBackup = Path.Combine(m_Base, "System1", "DB", "TempBackUpDB1.BAK")
        Console.WriteLine("  Sicherung {0}: {1} Bytes", TheBackup, New FileInfo(TheBackup).Length)
        ' Changes the stored number away from c_Kunde so the two following lines show the effect
        ' of the change and then of RestoreDatabase.
        Call New JalreLix.cls_DbGetByStoredProc().InsertUpdateText("update Kanzlei set Kundennummer = '4799'", 1)
        Console.WriteLine("  nach der Änderung: KundeNummer(1) = {0}", TheSystem.KundeNummer(1))
        TheDB.RestoreDatabase(TheDBAction, TheDBError, 1)
        Console.WriteLine("  nach RestoreDatabase: KundeNummer(1) = {0}", TheSystem.KundeNummer(1))
        ' An empty error builder is printed as "keine". Otherwise the collected errors are
        ' printed.
        Console.WriteLine("  Fehler: {0}", If(TheDBError.Length = 0, "keine", TheDBError.ToString))

        ShowStep("WriteAllGlobalSystemInfos (Kundennummer aus der Datenbank, sonst 999999)")
        TheSystem.WriteAllGlobalSystemInfos()
        ' Both values are read back from the report INI to show what WriteAllGlobalSystemInfos
        ' wrote.
        Console.WriteLine("  Hauptkundennummer={0}, SaveForEmail={1}", TheSystem.ReadPrivateProfileString("Global", "Hauptkundennummer", TheIni), TheSystem.ReadPrivateProfileString("Global", "SaveForEmail", TheIni))
        ' The customer's folder under RelatingClients was created in PrepareCustomer, so a missing
        ' file prints "fehlt" rather than failing.
        ShowServerFile("RelatingClients/" & c_Kunde & "/Info.compcrypt")

        ShowStep("WriteAllSystemInfosTry")
        ' The current time is passed as the attempt's timestamp. The two Nothing arguments leave
        ' the optional inputs unset.
        TheSystem.WriteAllSystemInfosTry(1, Now.ToString, Nothing, Nothing)
        Console.WriteLine("  [System1] LastTryUpdate={0}, Database={1}, FileDSN={2}", TheSystem.ReadPrivateProfileString("System1", "LastTryUpdate", TheIni), TheSystem.ReadPrivateProfileString("System1", "Database", TheIni), TheSystem.ReadPrivateProfileString("System1", "FileDSN", TheIni))

        ShowStep("Save/Read .compcrypt")
        Dim TheOriginal = Path.Combine(m_Base, "Beispiel.txt")
        ' Umlauts and the current time make the content differ on each run and test a non-ASCII
        ' round trip.
        File.WriteAllText(TheOriginal, "Ein Text mit Umlauten: äöü ß " & Now.ToString)
        TheWeb.Save_ClientFile_CompCrypt_ToWeb(TheOriginal, "ftp://www.vendor.example/RelatingClients/" & c_Kunde & "/Beispiel.txt.compcrypt")
        ShowServerFile("RelatingClients/" & c_Kunde & "/Beispiel.txt.compcrypt")
        ' The copy goes into a separate folder so the comparison below reads two different files.
        Dim TheCopy = Path.Combine(m_Base, "Zurueck", "Beispiel.txt")
        TheWeb.Read_ClientFile_Compcrypt_FromWeb("ftp://www.vendor.example/RelatingClients/" & c_Kunde & "/Beispiel.txt.compcrypt", TheCopy)
        ' SequenceEqual compares the files byte by byte, so a different encoding or a truncated
        ' file prints False.
        Console.WriteLine("  zurückgelesen, gleich dem Original: {0}", File.ReadAllBytes(TheCopy).SequenceEqual(File.ReadAllBytes(TheOriginal)))

        ShowStep("SaveActionAndErrorToCurrentAndWeb")
        ' The first run writes only to the local files. SaveActionAndErrorToWeb then uploads them
        ' on its own.
        TheNet.SaveActionAndErrorToCurrent(New StringBuilder("Aktion vom ersten Lauf"), New StringBuilder("Fehler vom ersten Lauf"))
        TheWeb.SaveActionAndErrorToWeb()
        ' The second run does both in one call, so the local file and the server copy reflect both
        ' runs.
        TheNet.SaveActionAndErrorToCurrentAndWeb(New StringBuilder("Aktion vom zweiten Lauf"), New StringBuilder("Fehler vom zweiten Lauf"))
        ' Newlines become " | " so the whole local file fits on one console line.
        Console.WriteLine("  LastActionUpdate.txt: {0}", File.ReadAllText(TheNet.P_VCOF_Net_Update_LastAction_FPN).Replace(Environment.NewLine, " | ").Trim)
        ShowServerFile("RelatingClients/" & c_Kunde & "/LastActionUpdate.compcrypt")

        ShowStep("Decide_Instal_StandardTextPrepare / Decide_Instal_AlreTixKundenUpdateAll / TestIfInstallStartAlreTixUpdateAll")
        ' Each Publish writes a program into one of the RelatingProgs folders created in
        ' PrepareCustomer, before the install decisions below look at the server.
        Publish("StandardTextPrepare", "StandardTextPrepare.exe")
        Publish("GlobalUpdate", "AlreTixKundenUpdateAll.exe")
        Publish("StartGlobalUpdate", "StartAlreTixKundenUpdateAll.exe")
        Dim TheInstall As New IxteVex.cls_EMU_Install
        Console.WriteLine("  Decide_Instal_StandardTextPrepare = {0}", TheInstall.Decide_Instal_StandardTextPrepare())
        Console.WriteLine("  Decide_Instal_AlreTixKundenUpdateAll = {0}", TheInstall.Decide_Instal_AlreTixKundenUpdateAll())
        Dim TheAction As New StringBuilder, TheError As New StringBuilder
        TheInstall.TestIfInstallStartAlreTixUpdateAll(TheAction, TheError)
        Console.WriteLine("  TestIfInstallStartAlreTixUpdateAll: Fehler: {0}", If(TheError.Length = 0, "keine", TheError.ToString))
        ' GetSetting without a default returns an empty string for a setting that was never
        ' written.
        For Each TheName In {"StandardTextPreparePathName", "GlobalUpdatePathName", "StartGlobalUpdatePathName", "StartGlobalUpdateVersion"}
            Console.WriteLine("  Einstellung {0} = {1}", TheName, GetSetting("JUMASXP", "AlreTixUpdate", TheName))
        Next

        ShowStep("WriteAllSystemInfos (letztes Update 01.06.2024) und SollUpdateErfolgen")
        ' A fixed last-update time, so the two following checks have a known reference point.
        TheSystem.WriteAllSystemInfos(1, "01.06.2024 10:00:00", Nothing, Nothing)
        ' The first service date lies after the recorded update and the second lies before it, so
        ' the two lines show both outcomes of SollUpdateErfolgen.
        Console.WriteLine("  Update vom Dienst am 01.01.2025 fällig: {0}", TheSystem.SollUpdateErfolgen("01.01.2025", 1))
        Console.WriteLine("  Update vom Dienst am 01.01.2024 fällig: {0}", TheSystem.SollUpdateErfolgen("01.01.2024", 1))

        ShowStep("CreateDesktopShortcut")
        ' The desktop folder is created first because the shortcut is written into it.
        Directory.CreateDirectory(Environment.GetFolderPath(Environment.SpecialFolder.Desktop))
        Console.WriteLine("  angelegt: {0}", TheSystem.CreateDesktopShortcut("AlreTix Beispiel", TheNet.P_VCOF_NET_AppExeStandardTextPrepareExe, "Startet StandardTextPrepare"))
        ' The shortcut file is read as text and printed on one line.
        Console.WriteLine("  " & File.ReadAllText(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Desktop), "AlreTix Beispiel.lnk")).Replace(Environment.NewLine, " | "))

        ShowStep("ProviderCopyDataFromWeb und AllKundenIds (Freigabe \\192.168.1.10\develop als Ordner /192.168.1.10/develop)")
        ' Builds the provider's side and two customers' reports, runs the provider's collection,
        ' and returns the newest workbook.
        Dim TheWorkbook = ProviderReport()
        Console.WriteLine("  Arbeitsmappe: {0}", TheWorkbook)
        ' Matching on LocalName finds the Row elements whatever XML namespace the workbook uses.
        For Each TheRow In XDocument.Load(TheWorkbook).Descendants().Where(Function(e) e.Name.LocalName = "Row")
            ' The first attribute of a row labels it. A cell with more than one attribute also
            ' shows its last attribute, translated by Colour.
            Console.WriteLine("  Zeile {0}: {1}", TheRow.Attributes().First().Value, String.Join(" | ", TheRow.Elements().Select(Function(c) c.Value & If(c.Attributes().Count > 1, " [" & Colour(c.Attributes().Last().Value) & "]", ""))))
        Next
        ' Split always returns at least one element, so index 0 exists even when the setting is
        ' empty. Only the first line of the error text is printed.
        Console.WriteLine("  Dienst1 B2_Error2: {0}", GetSetting("Jumasxp", "Dienst1", "B2_Error2").Split(ControlChars.Lf)(0))

        ShowStep("Übertragung per E-Mail (TransferPerEmail=J)")
        ' The Windows API writes the keys straight into the report INI. Port 587 and UseSSL 0 are
        ' the values WriteGlobalSystemInfos16 then finds.
        WritePrivateProfileString("Global", "TransferPerEmail", "J", TheIni)
        WritePrivateProfileString("Global", "TransferPerEmail_ThisPortNumber", "587", TheIni)
        WritePrivateProfileString("Global", "TransferPerEmail_UseSSL", "0", TheIni)
        TheSystem.WriteGlobalSystemInfos16()
        Console.WriteLine("  SaveForEmail danach={0}, DateForEmail={1}", TheSystem.ReadPrivateProfileString("Global", "SaveForEmail", TheIni), TheSystem.ReadPrivateProfileString("Global", "DateForEmail", TheIni))

        ' Closes the SFTP connection shared by all the transfers above.
        IxteVex.cls_EMU_WebConnection.KillSftpClient()
        ShowStep("Fertig")
    End Sub

    ''' <summary>
    ''' Prints a step heading so each step's output can be found in the log.
    ''' </summary>
    Private Sub ShowStep(ByVal TheText As String)
        Console.WriteLine("== " & TheText)
    End Sub

    ''' <summary>
    ''' TheName uses forward slashes and is combined with m_Server, matching the server paths used
    ''' in the upload calls.
    ''' </summary>
    Private Sub ShowServerFile(ByVal TheName As String)
        Dim TheFile = Path.Combine(m_Server, TheName)
        Console.WriteLine("  Server: {0} {1}", TheName, If(File.Exists(TheFile), New FileInfo(TheFile).Length & " Bytes", "fehlt"))
    End Sub

    ''' <summary>
    ''' The customer's settings and folders: the reports path and two systems, each with its ini
    ''' and the FileDSN it names; the customer's folder on the server.
    ''' </summary>
    Private Sub PrepareCustomer()
        ' Backup path setting pointed at the base folder, so anything written there stays inside
        ' the example's folder.
        SaveSetting("JUMASXP", "AlreTixUpdate", "SpecialUpdateSicherungPfad", m_Base)
        Directory.CreateDirectory(Path.Combine(m_Base, "Berichte"))
        For i = 1 To 2
            Dim TheSystemFolder = Directory.CreateDirectory(Path.Combine(m_Base, "System" & i)).FullName
            Dim TheDsn = Path.Combine(TheSystemFolder, "Kanzlei.dsn")
            ' System i's DSN names the database Kanzlei1 or Kanzlei2. Only Kanzlei1 is created by
            ' PrepareDatabase.
            File.WriteAllText(TheDsn, "[ODBC]" & vbCrLf & "DRIVER=SQL Server" & vbCrLf & "SERVER=ServerHost01" & vbCrLf & "Database=Kanzlei" & i & vbCrLf)
            Dim TheIni = Path.Combine(TheSystemFolder, "JuMaSXP.ini")
            ' Each ini's Paths section points FileDSN, Vorlagen, Datenbanken and Standardtexte at
            ' folders under that system's folder.
            File.WriteAllText(TheIni, "[Paths]" & vbCrLf & "FileDSN=" & TheDsn & vbCrLf & "Vorlagen=" & Path.Combine(TheSystemFolder, "Vorlagen") & vbCrLf &
                              "Datenbanken=" & Path.Combine(TheSystemFolder, "DB") & vbCrLf & "Standardtexte=" & Path.Combine(TheSystemFolder, "Texte") & vbCrLf)
            ' Registers the ini under System01jxp or System02jxp, the keys that KundenDaten reads.
            SaveSetting("JUMASXP", "AlreTixUpdate", "System0" & i & "jxp", TheIni)
        Next
        ' 999997 and the three RelatingProgs folders must exist before the uploads and Publish
        ' write into them.
        For Each TheFolder In {"RelatingClients/" & c_Kunde, "RelatingClients/999997", "RelatingProgs/StandardTextPrepare", "RelatingProgs/GlobalUpdate", "RelatingProgs/StartGlobalUpdate"}
            Directory.CreateDirectory(Path.Combine(m_Server, TheFolder))
        Next
    End Sub

    ''' <summary>
    ''' The customer's database Kanzlei1 on the SQL Server stand-in: the table Kanzlei with the
    ''' customer number and the procedure SP_KA11_P1_Kanzlei_LD (a PostgreSQL function) that reads it.
    ''' </summary>
    Private Sub PrepareDatabase()
        ' The first connection goes to master because the database it drops and recreates cannot
        ' be the one it is connected to.
        Using TheConnection As New Data.SqlClient.SqlConnection("Data Source=ServerHost01;Initial Catalog=master;User ID=sa;Password=Beispiel")
            TheConnection.Open()
            ' Dropping the database first makes each run start with exactly one Kanzlei row.
            Call New Data.SqlClient.SqlCommand("drop database if exists Kanzlei1", TheConnection).ExecuteNonQuery()
            Call New Data.SqlClient.SqlCommand("create database Kanzlei1", TheConnection).ExecuteNonQuery()
        End Using
        Using TheConnection As New Data.SqlClient.SqlConnection("Data Source=ServerHost01;Initial Catalog=Kanzlei1;User ID=sa;Password=Beispiel")
            TheConnection.Open()
            ' The function ignores its ID argument and returns every Kanzlei row ordered by ID, so
            ' with the single inserted row it yields c_Kunde.
            Call New Data.SqlClient.SqlCommand("create table Kanzlei (ID serial primary key, Kundennummer varchar(20));" &
                "create function SP_KA11_P1_Kanzlei_LD(ID int) returns table (""ID"" int, ""Kundennummer"" varchar) language sql as " &
                "$$ select k.ID, k.Kundennummer from Kanzlei k order by k.ID $$", TheConnection).ExecuteNonQuery()
            ' The number goes in as a parameter rather than as text inside the SQL string.
            Dim TheCommand As New Data.SqlClient.SqlCommand("insert into Kanzlei (Kundennummer) values (@Kunde)", TheConnection)
            TheCommand.Parameters.AddWithValue("@Kunde", c_Kunde)
            TheCommand.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' The provider's report: the share's Service folder with Service.ini, the template workbook
    ''' and a folder per customer, and each customer's reports on the server, uploaded here as the
    ''' customer would: 777777 up to date; 888888 with a workstation whose update failed (system 1)
    ''' and a late update and night backup (system 2). Returns the saved workbook.
    ''' </summary>
    Private Function ProviderReport() As String
        ' The provider's Service folder on the share, reached here as a local path.
        Dim TheService = "/192.168.1.10/develop/Develop_AlreTix/Update/Current/Service"
        ' Only this example's customers: each customer folder on the share has its folder on the server.
        If Directory.Exists(TheService) Then Directory.Delete(TheService, True)
        ' Creating the deepest folder also creates Service and ServiceBacks.
        Directory.CreateDirectory(Path.Combine(TheService, "ServiceBacks", "Service_bearbeitet"))
        ' Creates a link so the share path spelled with a capital D reaches the same folder on a
        ' case-sensitive file system. WaitForExit makes sure the link exists before files are
        ' written.
        If Not Directory.Exists("/192.168.1.10/Develop") Then Process.Start("ln", "-s develop /192.168.1.10/Develop").WaitForExit()
        ' A placeholder workbook template, which must exist under this name in ServiceBacks.
        File.WriteAllText(Path.Combine(TheService, "ServiceBacks", "Muster_ServiceBackLast.xlsx"), "Vorlage")
        ' LastUpdate and LastUpdateAp are set 48 hours back, for example two days before the run.
        File.WriteAllText(Path.Combine(TheService, "Service.ini"), "[Service]" & vbCrLf & "LastUpdate=" & Hours(-48) & vbCrLf & "LastUpdateAp=" & Hours(-48) & vbCrLf)
        Dim TheGlobal = "[Global]" & vbCrLf & "UpdateTyp=0" & vbCrLf & "SaveTyp=0" & vbCrLf
        ' 777777: system 1 updated an hour ago, with its night backup now, and one workstation
        ' updated half an hour ago.
        UploadCustomer("777777", TheGlobal & ReportSystem(1, -1, 0) & ReportWorkstation("001122334455", -0.5))
        ' 888888: system 2's last positive update and night backup are 72 hours old, and the
        ' workstation's last positive update is 120 hours old although its last try was half an
        ' hour ago.
        UploadCustomer("888888", TheGlobal & ReportSystem(1, -1, 0) & ReportSystem(2, -72, -72) & ReportWorkstation("66778899AABB", -120))

        ' True creates the provider's connection, unlike the customers' connections created with
        ' False.
        Dim TheProvider As New IxteVex.cls_EMU_WebConnection(True)
        TheProvider.ProviderCopyDataFromWeb(Nothing)
        TheProvider.AllKundenIds()
        ' The newest file by write time is the workbook just saved. Last throws if the folder is
        ' empty.
        Return Directory.GetFiles(Path.Combine(TheService, "ServiceBacks", "Service_bearbeitet")).OrderBy(Function(f) File.GetLastWriteTime(f)).Last
    End Function

    ''' <summary>
    ''' Maps the three style values used in the workbook to colour words. Any other style is
    ''' returned as it is.
    ''' </summary>
    Private Function Colour(ByVal TheStyle As String) As String
        Select Case TheStyle
            Case "c255" : Return "rot"
            Case "c65535" : Return "gelb"
            Case "c5287936" : Return "grün"
        End Select
        Return TheStyle
    End Function

    Private Function Hours(ByVal TheHours As Double) As String
        ' Formats Now plus the offset in the day-first form used in the report INIs. For example,
        ' Hours(-0.5) is thirty minutes ago and Hours(-72) is three days ago.
        Return Now.AddHours(TheHours).ToString("dd.MM.yyyy HH:mm:ss")
    End Function

    ''' <summary>
    ''' One INI section per system: the last try and the midday backup are always an hour back,
    ''' while TheLastPositiv and TheNacht set the update and night backup ages in hours.
    ''' </summary>
    Private Function ReportSystem(ByVal TheNo As Integer, ByVal TheLastPositiv As Double, ByVal TheNacht As Double) As String
        Return "[System" & TheNo & "]" & vbCrLf & "Kundennummer=K" & TheNo & vbCrLf & "PfadDefinition=x" & vbCrLf & "LastTryUpdate=" & Hours(-1) & vbCrLf &
               "LastPositivUpdate=" & Hours(TheLastPositiv) & vbCrLf & "LastPositivSicherungNacht=" & Hours(TheNacht) & vbCrLf & "LastPositivSicherungMittag=" & Hours(-1) & vbCrLf
    End Function

    ''' <summary>
    ''' One workstation section named by its MAC, with the last try half an hour back and the last
    ''' positive update TheLastPositiv hours back.
    ''' </summary>
    Private Function ReportWorkstation(ByVal TheMac As String, ByVal TheLastPositiv As Double) As String
        Return "[Arbeitsplatz" & TheMac & "]" & vbCrLf & "USER=anna" & vbCrLf & "PC=PC-" & TheMac & vbCrLf & "LastTryUpdate=" & Hours(-0.5) & vbCrLf & "LastPositivUpdate=" & Hours(TheLastPositiv) & vbCrLf
    End Function

    Private Sub UploadCustomer(ByVal TheNumber As String, ByVal TheInfo As String)
        ' The share needs a folder named by number plus "_Kanzlei" for each customer the provider
        ' report covers.
        Directory.CreateDirectory(Path.Combine("/192.168.1.10/develop/Develop_AlreTix/Update/Current/Service", TheNumber & "_Kanzlei"))
        Directory.CreateDirectory(Path.Combine(m_Server, "RelatingClients", TheNumber))
        Dim TheClient As New IxteVex.cls_EMU_WebConnection(False)
        ' Three reports per customer: Info gets TheInfo, LastActionUpdate a success text, and
        ' LastErrorUpdate an empty file.
        For Each TheReport In {"Info", "LastActionUpdate", "LastErrorUpdate"}
            ' The number prefix keeps the two customers' local files apart in the same base
            ' folder.
            Dim TheFile = Path.Combine(m_Base, TheNumber & TheReport & ".txt")
            File.WriteAllText(TheFile, If(TheReport = "Info", TheInfo, If(TheReport = "LastActionUpdate", "Update und Sicherung ohne Auffälligkeiten durchgeführt", "")))
            ' Each report is uploaded the same way a customer uploads, into the server folder
            ' created above.
            TheClient.Save_ClientFile_CompCrypt_ToWeb(TheFile, "ftp://www.vendor.example/RelatingClients/" & TheNumber & "/" & TheReport & ".compcrypt")
        Next
    End Sub

    ''' <summary>
    ''' Puts a helper program onto the server as the provider does: its file list and each file,
    ''' compressed and encrypted. The program is a copy of this example (it has a file version).
    ''' </summary>
    Private Sub Publish(ByVal TheServerFolder As String, ByVal TheExeName As String)
        ' True creates the provider's connection, which Save_ProviderFile_CompCrypt_ToWeb uses.
        Dim TheWeb As New IxteVex.cls_EMU_WebConnection(True)
        Dim TheStage = Directory.CreateDirectory(Path.Combine(m_Base, "Provider", TheServerFolder)).FullName
        ' The running example is copied under the program's name, so the uploaded exe has a real
        ' file version to compare.
        File.Copy(Reflection.Assembly.GetExecutingAssembly().Location, Path.Combine(TheStage, TheExeName), True)
        File.WriteAllText(Path.Combine(TheStage, "Liesmich.txt"), TheExeName & " installiert vom Server")
        ' The list names the exe, the readme, and a file one folder up that is not staged or
        ' uploaded.
        File.WriteAllText(Path.Combine(TheStage, "FileListe.txt"), TheExeName & vbCrLf & "Liesmich.txt" & vbCrLf & "..\ausserhalb.txt" & vbCrLf)
        ' The file list is uploaded first, then the files it names that exist in the stage folder.
        For Each TheName In {"FileListe.txt", TheExeName, "Liesmich.txt"}
            TheWeb.Save_ProviderFile_CompCrypt_ToWeb(Path.Combine(TheStage, TheName), "ftp://www.vendor.example/RelatingProgs/" & TheServerFolder & "/" & TheName & ".compcrypt")
        Next
    End Sub
End Module
