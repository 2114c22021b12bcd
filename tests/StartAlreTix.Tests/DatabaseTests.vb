Imports JalreLix

''' <summary>
''' JalreLix's database classes, IxteVex's KundeNummer and its backup and restore against the SQL
''' Server stand-in, on connection reference 5 (KundeNummer: 1, emptied again afterwards; the
''' SMO connections: 3 and 4).
''' </summary>
Public Class DatabaseTests
    Implements IClassFixture(Of SqlServerStandIn)

    Private Const c_Ref As Integer = 5
    Private ReadOnly m_Sql As SqlServerStandIn
    ''' <summary>
    ''' xUnit builds a new instance for every test, so each test gets its own fresh folder under a
    ''' new GUID.
    ''' </summary>
    Private ReadOnly m_Folder As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "alretix-db-" & Guid.NewGuid.ToString("N"))).FullName

    Public Sub New(ByVal TheSql As SqlServerStandIn)
        m_Sql = TheSql
        ' Registers the fixture's connection string under reference 5, which the calls below pass
        ' as c_Ref.
        Call New cls_Connection().TakeConnectionString(TheSql.ConnectionString, c_Ref)
    End Sub

    ''' <summary>Puts TheContent into Dateien through FileToDataBase and gives the file its row.</summary>
    Private Function SaveFile(ByVal TheContent As Byte(), ByVal TheKunde As Integer, ByVal TheAuftrag As Integer, ByVal TheTyp As Integer, ByVal TheName As String) As Integer
        ' Every upload overwrites the same upload.bin, and FileToDataBase is handed the connection
        ' string directly rather than c_Ref.
        Dim TheFile = Path.Combine(m_Folder, "upload.bin")
        File.WriteAllBytes(TheFile, TheContent)
        Call New cls_FileFromToDataBase(TheFile, "dbo.Dateien", "TextDerDatei", m_Sql.ConnectionString).FileToDataBase()
        ' The update finds the new row by its still-empty NameDerDatei, so each upload must be
        ' named before the next one, or two rows would take the same values.
        Assert.NotNull(New cls_DbGetByStoredProc().InsertUpdateText("update [dbo].[Dateien] set KA50_P1_Kunden_FID = " & TheKunde & ", KA50_P1_Auftraege_FID = " & TheAuftrag &
                                                                   ", TypDerDatei = " & TheTyp & ", NameDerDatei = N'" & TheName & "' where NameDerDatei is null", c_Ref))
        ' Each test uses its own file name, so the lookup by name returns the ID of the row just
        ' written.
        Return CInt(New cls_DbGetTextSelect("select ID from Dateien where NameDerDatei = N'" & TheName & "'", c_Ref).TextSelectRead().Rows(0)("ID"))
    End Function

    <Fact>
    Public Sub StoredProcReadPassesTheDictionarysValuesByNameAndKeepsTheProceduresParameters()
        Dim TheId = SaveFile({1, 2, 3}, 12, 345, 2, "Suche.pdf")
        Dim TheDictionary As New cls_DBDictionary(3)
        TheDictionary.Add("DateiName", "Suche.pdf")
        TheDictionary.Add("IDKunde", 12)
        ' The procedure has no parameter for this entry, yet the read must still find the file.
        TheDictionary.Add("Unbekannt", 1)

        Dim TheTable = New cls_DbGetByStoredProc(TheDictionary, "SP_KA50_P1_Dateien_GET_IDByName14", c_Ref).StoredProcRead()

        Assert.Equal(TheId, CInt(TheTable.Rows.Cast(Of DataRow).Single()("ID")))
        ' Though looked up in lower case, the procedure is found; @idkunde comes before
        ' @dateiname, the reverse of the order the dictionary was filled in, so values must be
        ' matched by name, not by position.
        Dim TheParameters = modMain.GlobalGetParamNamesAndTypes("sp_ka50_p1_dateien_get_idbyname14")
        Assert.Equal({"@RETURN_VALUE", "@idkunde", "@dateiname"}, TheParameters.Cast(Of SqlClient.SqlParameter).Select(Function(p) p.ParameterName).ToArray)
        ' TheParameters(1) is @idkunde, the integer parameter.
        Assert.Equal(DbType.Int32, TheParameters(1).DbType)
        ' With customer 13 the same name finds nothing, which shows IDKunde really filters;
        ' StoredProcRead1 takes the reference inside an array.
        TheDictionary("IDKunde") = 13
        Assert.Empty(New cls_DbGetByStoredProc().StoredProcRead1(TheDictionary, "SP_KA50_P1_Dateien_GET_IDByName14", {c_Ref}).Rows)
    End Sub

    <Fact>
    Public Sub InsertUpdateTextChangesTheRowsThatTheTextSelectThenReads()
        Dim TheProc As New cls_DbGetByStoredProc
        TheProc.InsertUpdateText("insert into [Kanzlei] ([Kundennummer]) values (N'5000'), (N'5001')", c_Ref)
        ' The filter compares strings, which keeps out the existing '4711' row, and ordering by ID
        ' gives the two rows in the order they were inserted.
        Dim TheTable = New cls_DbGetTextSelect("select Kundennummer from Kanzlei where Kundennummer >= '5000' order by ID", c_Ref).TextSelectRead()
        Assert.Equal({"5000", "5001"}, TheTable.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("Kundennummer"))).ToArray)
    End Sub

    <Fact>
    Public Sub FilesComeBackByNameByCustomerOrderAndTypeAndByTextIdDecrypted()
        Dim TheText = Text.Encoding.UTF8.GetBytes("Vertrag für Kanzlei 12, Auftrag 345")
        Dim TheEncrypted As Byte() = Nothing
        ' Only Vertrag.pdf is stored encrypted; Info.pdf goes in as plain bytes, and every read
        ' below must give back the plain text.
        Call New cls_Crypt().Encode(TheText, TheEncrypted, "123452" & "<KEY_SUFFIX_PLACEHOLDER>", cls_Crypt.ALGO.RIJNDAEL, 4096)
        Dim TheId = SaveFile(TheEncrypted, 12, 345, 2, "Vertrag.pdf")
        Dim TheInfoId = SaveFile(TheText, 12, 0, 9, "Info.pdf")

        ' A full path still finds Vertrag.pdf, so only the name part is used for the lookup.
        Dim ByName = New cls_FilesFromDB(12, c_Ref, m_Folder).FileFromDBDateienByName("C:\Ablage\Vertrag.pdf")
        Assert.Equal(TheText, File.ReadAllBytes(ByName))
        File.Delete(ByName)
        ' Customer 12, order 345 and type 2 match only the Vertrag row, since Info was saved with
        ' order 0 and type 9.
        Assert.Equal(TheText, File.ReadAllBytes(New cls_FilesFromDB(12, c_Ref, m_Folder, 345, 2).FileFromDBDateienByKundenTypeIdAuftrag()))
        Assert.Equal(TheText, File.ReadAllBytes(New cls_FilesFromDB(12, c_Ref, m_Folder, TheId).FileFromDBDateienByIDText()))
        ' Info.pdf was stored unencrypted, and with True it comes back unchanged.
        Assert.Equal(TheText, File.ReadAllBytes(New cls_FilesFromDB(12, c_Ref, m_Folder).FileFromDBDateienByName("Info.pdf", True)))
        ' Customer 13 has no Vertrag.pdf, and the method then gives an empty string instead of a
        ' path.
        Assert.Equal("", New cls_FilesFromDB(13, c_Ref, m_Folder).FileFromDBDateienByName("Vertrag.pdf"))
        Assert.NotEqual(TheId, TheInfoId)
    End Sub

    <Fact>
    Public Sub ACompressedFileIsUnpacked()
        Dim TheOriginal = Path.Combine(m_Folder, "original.txt")
        ' Two hundred equal lines make content that compresses well.
        File.WriteAllText(TheOriginal, String.Concat(Enumerable.Repeat("Zeile für Zeile" & vbCrLf, 200)))
        Dim ThePacked As New MemoryStream
        Call New cls_Compress().Compress(TheOriginal, ThePacked)
        Dim TheId = SaveFile(ThePacked.ToArray, 12, 1, 3, "Gepackt.txt")

        ' The file is fetched through the download procedure by its ID; the comparison below shows
        ' that, with these last two arguments, it is unpacked.
        Dim TheResult = New cls_FilesFromDB(12, c_Ref, m_Folder).FileFromDataBase(TheId, "ID", "SP_KA50_P1_Dateien_LD_Down_1Datei14", m_Folder, False, True)

        Assert.Equal(File.ReadAllBytes(TheOriginal), File.ReadAllBytes(TheResult))
    End Sub

    <Fact>
    Public Sub KundeNummerIsTheFirstCustomerOfTheProcedureOverAnEncryptedConnection()
        Try
            ' Creating reference 1 fills g_ConnectionStrings(0), and that string must ask for
            ' encryption.
            Call New IxteVex.cls_EMU_SystemDB().CreateConnectionClient("ServerHost01", SqlServerStandIn.Database, 1)
            Assert.Contains("Encrypt=True", g_ConnectionStrings(0))
            Assert.Equal("4711", New IxteVex.cls_EMU_System().KundeNummer(1))
        Finally
            ' Cleared in Finally, so reference 1 holds no connection for the other tests, even
            ' when an assertion fails.
            g_ConnectionStrings(0) = Nothing
        End Try
    End Sub

    <Fact>
    Public Sub WithTheServerDownStoredProcReadShowsFiveNoticesAndTheFinalOneAndGivesNothing()
        ' Port 1 on the local host has no server, and the two-second connect timeout keeps each
        ' attempt short.
        Call New cls_Connection().TakeConnectionString("Data Source=127.0.0.1,1;Initial Catalog=" & SqlServerStandIn.Database & ";User ID=u;Password=p;Connect Timeout=2", 6)
        ' TheTable starts as a real table, so Assert.Null proves that the read itself gave
        ' Nothing.
        Dim TheTable As DataTable = New DataTable
        Dim TheRun As New MainFormRun
        TheRun.Run(Sub() TheTable = New cls_DbGetByStoredProc(New cls_DBDictionary("ID"), "SP_KA11_P1_Kanzlei_LD", 6).StoredProcRead(), 180)
        Assert.Null(TheTable)
        ' Five numbered attempts, then the fifth notice once more as the final one, six messages
        ' in all.
        Assert.Equal({"Versuch 1", "Versuch 2", "Versuch 3", "Versuch 4", "Versuch 5", "Versuch 5"}, TheRun.Messages.ToArray)
        ' The text select tries as often.
        TheTable = New DataTable
        Dim TheTextRun As New MainFormRun
        TheTextRun.Run(Sub() TheTable = New cls_DbGetTextSelect("select 1", 6).TextSelectRead(), 180)
        Assert.Null(TheTable)
        Assert.Equal({"Versuch 1", "Versuch 2", "Versuch 3", "Versuch 4", "Versuch 5", "Versuch 5"}, TheTextRun.Messages.ToArray)
    End Sub
    <Fact>
    Public Sub TheBackupsLieWhereTheSettingsSayAndRestoreBringsBackTheRowsOfTheUpdateBackup()
        ' Cleared first, so only the settings saved below are seen.
        Workstation.ClearSettings()
        Dim TheDsn = Path.Combine(m_Folder, "Kanzlei.dsn"), TheIni = Path.Combine(m_Folder, "JuMaSXP.ini")
        File.WriteAllText(TheDsn, "[ODBC]" & vbCrLf & "SERVER=ServerHost01" & vbCrLf & "Database=" & SqlServerStandIn.Database & vbCrLf)
        File.WriteAllText(TheIni, "[Paths]" & vbCrLf & "FileDSN=" & TheDsn & vbCrLf & "Datenbanken=" & m_Folder & vbCrLf)
        SaveSetting("JUMASXP", "AlreTixUpdate", "System03jxp", TheIni)
        ' System 2's server can't be reached: system 3 is still connected.
        File.WriteAllText(TheDsn & "2", "[ODBC]" & vbCrLf & "SERVER=127.0.0.1,1" & vbCrLf & "Database=Fehlt" & vbCrLf)
        File.WriteAllText(TheIni & "2", "[Paths]" & vbCrLf & "FileDSN=" & TheDsn & "2" & vbCrLf & "Datenbanken=" & m_Folder & vbCrLf)
        SaveSetting("JUMASXP", "AlreTixUpdate", "System02jxp", TheIni & "2")
        ' The night backup goes to the test folder under the name Nacht, which the check below
        ' expects as Nacht.BAK.
        SaveSetting("JUMASXP", "AlreTixUpdate", "SicherungNacht03", m_Folder)
        SaveSetting("JUMASXP", "AlreTixUpdate", "SicherungNachtDatei03", "Nacht")
        Call New IxteVex.cls_EMU_NetConnection().KundenDaten()
        Dim TheDB As New IxteVex.cls_EMU_SystemDB
        Dim TheAction As New Text.StringBuilder, TheError As New Text.StringBuilder

        Dim TheConnectErrors As New Text.StringBuilder
        ' System 2 fails to connect and its end line lands in TheConnectErrors, while system 3
        ' must still get the connection that the backups below use.
        TheDB.CreateClientDBValues(TheAction, TheConnectErrors)
        Assert.Contains("End CreateClientDBValues System  2", TheConnectErrors.ToString)
        TheDB.SaveDatabaseNacht(TheAction, TheError, 3)
        TheDB.SaveDatabase(TheAction, TheError, 3, m_Folder & "\Voll.BAK", m_Folder & "\Log.BAK")
        TheDB.SaveDatabaseForUpdate(TheAction, TheError, 3)
        ' Changes the customer number after the update backup, so only a restore from that backup
        ' brings back '4711' for the last assertion.
        Call New cls_DbGetByStoredProc().InsertUpdateText("update Kanzlei set Kundennummer = '9999' where ID = 1", c_Ref)
        TheDB.RestoreDatabase(TheAction, TheError, 3)

        Assert.Equal("", TheError.ToString)
        Assert.Equal("13.0.4001", TheDB.Version(3))
        ' Each backup file, TempBackUpDB3.BAK included, must exist in the folder and be non-empty.
        Assert.All({"Nacht.BAK", "Voll.BAK", "Log.BAK", "TempBackUpDB3.BAK"}, Sub(f) Assert.True(New FileInfo(Path.Combine(m_Folder, f)).Length > 0, f))
        Assert.Equal("4711", CStr(New cls_DbGetTextSelect("select Kundennummer from Kanzlei where ID = 1", c_Ref).TextSelectRead().Rows(0)(0)))
    End Sub

    <Fact>
    Public Sub ABackupWithTheServerDownEndsInTheErrorText()
        Dim TheDB As New IxteVex.cls_EMU_SystemDB
        ' Connects while the server can still be reached, so the stub's Server constructor
        ' succeeds; moving the instance to port 1 afterwards makes only the backup fail.
        TheDB.CreateSMOConnectionClient("ServerHost01", "ServerHost01", SqlServerStandIn.Database, 4)
        TheDB.Server(4).ConnectionContext.ServerInstance = "127.0.0.1,1"
        Dim TheAction As New Text.StringBuilder, TheError As New Text.StringBuilder

        TheDB.SaveDatabase(TheAction, TheError, 4, m_Folder & "\Weg.BAK", "")

        Assert.Contains("Probleme  beim Sichern der Datenbank", TheError.ToString)
        ' A failed backup must leave no file behind.
        Assert.False(File.Exists(Path.Combine(m_Folder, "Weg.BAK")))
    End Sub
End Class
