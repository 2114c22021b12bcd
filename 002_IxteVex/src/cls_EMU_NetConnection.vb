' Collects per-installation paths and report-file locations for the update tooling, and merges
' update action and error logs. Most path properties re-read the SpecialUpdateSicherungPfad
' registry setting on every access and join it with a fixed relative path, so they follow registry
' changes without a new instance. KundenDaten must run before the slot-indexed properties return
' filled values: it scans ten registry entries for configuration files and fills module-level
' arrays indexed 1 to 10 from their INI sections. Option Compare Text makes every = , <> and >
' string comparison in this file case-insensitive.
Option Compare Text
Imports System.IO
Imports System.Text
Public Class cls_EMU_NetConnection
    ''' <summary>
    ''' Starting value for the highest configured slot, so when no entry is found
    ''' P_VCOF_NET_SteuerungenMax reports "0".
    ''' </summary>
    Const ZumTesten As Integer = 0
    ''' <summary>
    ''' These two fields only cache the value last read; every getter below reloads it from the
    ''' registry before use.
    ''' </summary>
    Private m_UpdateNetProgramme_FP As String = String.Empty
    Private m_UpdateBerichtPath As String = String.Empty
    Private m_Emu_System As New cls_EMU_System

    Public Sub New()
        ' GetSetting reads the current user's Visual Basic program-settings area of the registry;
        ' an unset value gives the empty default.
        m_UpdateNetProgramme_FP = GetSetting("JUMASXP", "AlreTixUpdate", "SpecialUpdateSicherungPfad", "")
    End Sub

#Region "Property Standard-Anmeldung"

    Public ReadOnly Property P_CAOF_CurrentUserId1() As String
        Get
            Return "SuperVisorProvider"
        End Get
    End Property
    Public ReadOnly Property P_CAOF_CurrentUserPW1() As String
        Get
            Return "<PASSWORD>"
        End Get
    End Property
    ''' <summary>
    ''' The highest slot number found by KundenDaten, kept as a string rather than as a count: with
    ''' slots 1 and 4 configured it is "4".
    ''' </summary>
    Public ReadOnly Property P_VCOF_NET_SteuerungenMax() As String
        Get
            Return VCOF_NET_SteuerungenMax
        End Get
    End Property
    ''' <summary>
    ''' Default property, so an instance can be indexed directly, as conn(2).
    ''' </summary>
    Default Public ReadOnly Property P_VCOF_Net_Update_IniFile_PathName(ByVal TheSystemNo As Integer) As String
        Get
            Return VCOF_Net_Update_IniFile_PathName(TheSystemNo)
        End Get
    End Property
    Public ReadOnly Property P_VCOF_NET_Services_FPN() As String
        Get
            m_UpdateBerichtPath = GetSetting("JUMASXP", "AlreTixUpdate", "SpecialUpdateSicherungPfad", "")
            ' With the setting unset, Path.Combine("", "Berichte\Services.txt") returns a relative
            ' path that resolves against the current directory.
            Return Path.Combine(m_UpdateBerichtPath, "Berichte\Services.txt")
        End Get
    End Property

    Public ReadOnly Property P_VCOF_NET_InstallationenDirectories(ByVal TheConnectNo As Integer) As String
        Get
            Return VCOF_NET_InstallationenDirectories(TheConnectNo)
        End Get
    End Property

    Public ReadOnly Property P_VCOF_NET_NetProgrammeDirectories(ByVal TheConnectNo As Integer) As String
        Get
            Return VCOF_NET_NetProgrammeDirectories(TheConnectNo)
        End Get
    End Property
#End Region

#Region "Property StandardTextPrepareAll"
    Public ReadOnly Property P_VCOF_NET_StandardTextPrepareAllListe_FPN() As String
        Get
            m_UpdateNetProgramme_FP = GetSetting("JUMASXP", "AlreTixUpdate", "SpecialUpdateSicherungPfad", "")
            Return Path.Combine(m_UpdateNetProgramme_FP, "NetProgramme\StandardTextPrepareAll\FileListe.txt")
        End Get
    End Property
#End Region

#Region "Property AlreTixKundenUpdateAll"
    Public ReadOnly Property P_VCOF_NET_AlreTixKundenUpdateAllListe_FPN() As String
        Get
            m_UpdateNetProgramme_FP = GetSetting("JUMASXP", "AlreTixUpdate", "SpecialUpdateSicherungPfad", "")
            Return Path.Combine(m_UpdateNetProgramme_FP, "NetProgramme\AlreTixKundenUpdateAll\FileListe.txt")
        End Get
    End Property
#End Region

#Region "Property AppDirs and AppExes"
    Public ReadOnly Property P_VCOF_NET_AppDirStandardTextPrepare() As String
        Get
            m_UpdateNetProgramme_FP = GetSetting("JUMASXP", "AlreTixUpdate", "SpecialUpdateSicherungPfad", "")
            Return Path.Combine(m_UpdateNetProgramme_FP, "NetProgramme\StandardTextPrepareAll")
        End Get
    End Property
    Public ReadOnly Property P_VCOF_NET_AppDirAlreTixKundenUpdateAll() As String
        Get
            m_UpdateNetProgramme_FP = GetSetting("JUMASXP", "AlreTixUpdate", "SpecialUpdateSicherungPfad", "")
            Return Path.Combine(m_UpdateNetProgramme_FP, "NetProgramme\AlreTixKundenUpdateAll")
        End Get
    End Property
    Public ReadOnly Property P_VCOF_NET_AppExeStandardTextPrepareExe() As String
        Get
            m_UpdateNetProgramme_FP = GetSetting("JUMASXP", "AlreTixUpdate", "SpecialUpdateSicherungPfad", "")
            Return Path.Combine(m_UpdateNetProgramme_FP, "NetProgramme\StandardTextPrepareAll\StandardTextPrepare.exe")
        End Get
    End Property
    Public ReadOnly Property P_VCOF_NET_AppExeAlreTixKundenUpdateAllexe() As String
        Get
            m_UpdateNetProgramme_FP = GetSetting("JUMASXP", "AlreTixUpdate", "SpecialUpdateSicherungPfad", "")
            Return Path.Combine(m_UpdateNetProgramme_FP, "NetProgramme\AlreTixKundenUpdateAll\AlreTixKundenUpdateAll.exe")
        End Get
    End Property
#End Region

#Region "Property StartAlreTixKundenUpdateAll"
    Public ReadOnly Property P_VCOF_NET_StartAlreTixKundenUpdateAllListe_FPN() As String
        Get
            m_UpdateNetProgramme_FP = GetSetting("JUMASXP", "AlreTixUpdate", "SpecialUpdateSicherungPfad", "")
            Return Path.Combine(m_UpdateNetProgramme_FP, "NetProgramme\StartAlreTixKundenUpdateAll\FileListe.txt")
        End Get
    End Property
    Public ReadOnly Property P_VCOF_NET_AppDirStartAlreTixKundenUpdateAll() As String
        Get
            m_UpdateNetProgramme_FP = GetSetting("JUMASXP", "AlreTixUpdate", "SpecialUpdateSicherungPfad", "")
            Return Path.Combine(m_UpdateNetProgramme_FP, "NetProgramme\StartAlreTixKundenUpdateAll")
        End Get
    End Property
    Public ReadOnly Property P_VCOF_NET_AppExeStartAlreTixKundenUpdateAll() As String
        Get
            m_UpdateNetProgramme_FP = GetSetting("JUMASXP", "AlreTixUpdate", "SpecialUpdateSicherungPfad", "")
            Return Path.Combine(m_UpdateNetProgramme_FP, "NetProgramme\StartAlreTixKundenUpdateAll\StartAlreTixKundenUpdateAll.exe")
        End Get
    End Property
#End Region

#Region "SimpleFiles"
    ''' <summary>
    ''' The update ini sits in the same Berichte folder as the log files;
    ''' SaveActionAndErrorToCurrentAndWeb reads its TransferPerEmail switch.
    ''' </summary>
    Public ReadOnly Property P_VCOF_Net_Update_IniFile_FPN() As String
        Get
            m_UpdateBerichtPath = GetSetting("JUMASXP", "AlreTixUpdate", "SpecialUpdateSicherungPfad", "")
            Return Path.Combine(m_UpdateBerichtPath, "Berichte\AlreTixKundenUpdateAll.ini")
        End Get
    End Property
    Public ReadOnly Property P_VCOF_Net_Update_LastAction_FPN() As String
        Get
            m_UpdateBerichtPath = GetSetting("JUMASXP", "AlreTixUpdate", "SpecialUpdateSicherungPfad", "")
            Return Path.Combine(m_UpdateBerichtPath, "Berichte\LastActionUpdate.txt")
        End Get
    End Property
    Public ReadOnly Property P_VCOF_Net_Update_LastError_FPN() As String
        Get
            m_UpdateBerichtPath = GetSetting("JUMASXP", "AlreTixUpdate", "SpecialUpdateSicherungPfad", "")
            Return Path.Combine(m_UpdateBerichtPath, "Berichte\LastErrorUpdate.txt")
        End Get
    End Property

#End Region

    Public Function Get_NegativListe(ByVal TheNegativ_PathName As String) As String()
        Try
            Dim myNegatived As String
            If IO.File.Exists(TheNegativ_PathName) = True Then
                myNegatived = My.Computer.FileSystem.ReadAllText(TheNegativ_PathName, Encoding.Default)
            Else
                ' A missing file gives the single entry "NIX" and an empty file gives "Nix", so
                ' callers get one placeholder entry instead of an empty array.
                myNegatived = "NIX"
            End If
            If myNegatived = "" Then myNegatived = "Nix"
            ' Splits on CR and LF separately and drops empty pieces, so "a" CRLF "b" CRLF gives
            ' {"a","b"}; a file of only line breaks returns an empty array.
            Dim myLineTrenner() As Char = vbCrLf.ToArray
            Return myNegatived.Split(myLineTrenner, StringSplitOptions.RemoveEmptyEntries)
        Catch ex As Exception
            Throw
        End Try
    End Function

#Region "Lesen Kunden Daten"
    ''' <summary>
    ''' If an error builder is passed, a failure is logged into it and swallowed, and slots filled
    ''' before the failure keep their values; without one, the exception propagates.
    ''' </summary>
    Public Sub KundenDaten(Optional ByRef TheActionTextBuilder As StringBuilder = Nothing,
                           Optional ByRef TheErrorTextBuilder As StringBuilder = Nothing)
        If Not TheActionTextBuilder Is Nothing Then
            TheActionTextBuilder.Append("Start Kundendaten: ")
            TheActionTextBuilder.AppendLine(Now().ToString)
        End If

        Try

            ' Reset before the scan, but the per-slot arrays are not cleared, so a slot with no
            ' entry keeps whatever an earlier call stored.
            VCOF_NET_SteuerungenMax = CStr(ZumTesten)

            For i As Integer = 1 To 10
                ' Builds the names System01jxp to System10jxp: i=3 gives "System03jxp", i=10 gives
                ' "System10jxp".
                VCOF_NET_SteuerungenPathNames(i) = GetSetting("JUMASXP", "AlreTixUpdate", "System" + IIf(i < 10, "0", "") + i.ToString() + "jxp", String.Empty)
                If VCOF_NET_SteuerungenPathNames(i) > String.Empty Then
                    ' Max follows the highest nonempty index, so gaps below it are possible.
                    VCOF_NET_SteuerungenMax = CStr(i)
                    VCOF_NET_SteuerungenDirectories(i) = Path.GetDirectoryName(VCOF_NET_SteuerungenPathNames(i))
                    ' Keys come from the [Paths] section of the slot's configuration file; the
                    ' FileDSN path read here is used again below for the ODBC values.
                    VCOF_NET_FileDSN_PathName(i) = m_Emu_System.ReadPrivateProfileString("Paths", "FileDSN", VCOF_NET_SteuerungenPathNames(i))
                    VCOF_NET_StadaTextsDirectories(i) = m_Emu_System.ReadPrivateProfileString("Paths", "Standardtexte", VCOF_NET_SteuerungenPathNames(i))
                    VCOF_NET_StadaTextsDirectoriesKanzleiBehandelt(i) = VCOF_NET_StadaTextsDirectories(i) & "\" & CCOF_NET_StadaTextsDirectoriesKanzleiBehandeltRel
                    VCOF_NET_DBDirectories(i) = m_Emu_System.ReadPrivateProfileString("Paths", "Datenbanken", VCOF_NET_SteuerungenPathNames(i))

                    VCOF_NET_DB_TempBackUp_Directories(i) = VCOF_NET_DBDirectories(i)
                    ' The leading backslash supplies the separator: slot 2 with database folder
                    ' D:\DB gives D:\DB\TempBackUpDB2.BAK, and the log gives
                    ' D:\DB\TempBackUpDBLog2.BAK.
                    VCOF_NET_DB_TempBackUp_RelName(i) = "\TempBackUpDB" & i.ToString & ".BAK"
                    VCOF_NET_DB_TempBackUp_PathNames(i) = VCOF_NET_DB_TempBackUp_Directories(i) & VCOF_NET_DB_TempBackUp_RelName(i)

                    VCOF_NET_DB_TempBackUp_LogRelName(i) = "\TempBackUpDBLog" & i.ToString & ".BAK"
                    VCOF_NET_DB_TempBackUp_LogPathNames(i) = VCOF_NET_DB_TempBackUp_Directories(i) & VCOF_NET_DB_TempBackUp_LogRelName(i)

                    VCOF_NET_BerichteDirectories(i) = m_Emu_System.ReadPrivateProfileString("Paths", "Berichte", VCOF_NET_SteuerungenPathNames(i))

                    VCOF_NET_InstallationenDirectories(i) = m_Emu_System.ReadPrivateProfileString("Paths", "Installation", VCOF_NET_SteuerungenPathNames(i))
                    VCOF_NET_NetProgrammeDirectories(i) = m_Emu_System.ReadPrivateProfileString("Paths", "NetProgramme", VCOF_NET_SteuerungenPathNames(i))
                    VCOF_NET_VorlagenDirectories(i) = m_Emu_System.ReadPrivateProfileString("Paths", "Vorlagen", VCOF_NET_SteuerungenPathNames(i))
                    VCOF_NET_UpdatesDirectories(i) = m_Emu_System.ReadPrivateProfileString("Paths", "Update", VCOF_NET_SteuerungenPathNames(i))

                    ' Read from the [ODBC] section of the file DSN rather than the configuration
                    ' file; GL_IP just copies the server name.
                    GL_CatalogName(i) = m_Emu_System.ReadPrivateProfileString("ODBC", "Database", VCOF_NET_FileDSN_PathName(i))
                    GL_ServerName(i) = m_Emu_System.ReadPrivateProfileString("ODBC", "SERVER", VCOF_NET_FileDSN_PathName(i))
                    GL_IP(i) = GL_ServerName(i)

                End If
            Next i

        Catch ex As Exception
            If Not TheErrorTextBuilder Is Nothing Then

                TheErrorTextBuilder.AppendLine(Now().ToString & " - Probleme bei Kundendaten : ")
                TheErrorTextBuilder.AppendLine(ex.ToString)
                TheErrorTextBuilder.AppendLine("End Kundendaten  ")
            Else
                Throw
            End If
        End Try
    End Sub

#End Region

    Public Sub SaveActionAndErrorToCurrentAndWeb(ByRef TheAction As StringBuilder, ByRef TheError As StringBuilder)
        Try
            Dim myEmu_WebConnection As New cls_EMU_WebConnection(True)
            Dim myActionBuilder As New StringBuilder(1000)
            Dim myErrorBuilder As New StringBuilder(1000)
            ' Used only to reach the ini path, which matches this instance's because both read the
            ' same registry setting.
            Dim myEmu_NetConnection As New cls_EMU_NetConnection
            Dim mySectionName As String = m_Emu_System.P_CAOF_LastInfoUpdate_Ini_SectionName_Global
            Dim mySection As String = m_Emu_System.ReadPrivateProfileString(mySectionName, "TransferPerEmail", myEmu_NetConnection.P_VCOF_Net_Update_IniFile_FPN)
            ' Unless TransferPerEmail is "J" (or "j", because of Option Compare Text), the remote
            ' action and error logs of customer number 1 are first downloaded over the local
            ' files, so the merge below builds on that history.
            If mySection <> "J" Then myEmu_WebConnection.Read_ClientFile_Compcrypt_FromWeb("http://update.example/RelatingClients/$KUNDE$/LastActionUpdate.compcrypt".Replace(CAOF_Kunde_Replace_Key, m_Emu_System.KundeNummer(1)), P_VCOF_Net_Update_LastAction_FPN)
            If mySection <> "J" Then myEmu_WebConnection.Read_ClientFile_Compcrypt_FromWeb("http://update.example/RelatingClients/$KUNDE$/LastErrorUpdate.compcrypt".Replace(CAOF_Kunde_Replace_Key, m_Emu_System.KundeNummer(1)), P_VCOF_Net_Update_LastError_FPN)

            ' Both local report files must exist at this point, or ReadAllText throws and nothing
            ' is saved; the new text is appended after the existing content.
            myActionBuilder.AppendLine(My.Computer.FileSystem.ReadAllText(P_VCOF_Net_Update_LastAction_FPN, System.Text.Encoding.Default))
            myActionBuilder.AppendLine(TheAction.ToString)

            myErrorBuilder.AppendLine(My.Computer.FileSystem.ReadAllText(P_VCOF_Net_Update_LastError_FPN, System.Text.Encoding.Default))
            myErrorBuilder.AppendLine(TheError.ToString)

            ' The local files are rewritten before the upload, so the web copy receives the merged
            ' logs.
            SaveActionAndErrorToCurrent(myActionBuilder, myErrorBuilder)
            If mySection <> "J" Then myEmu_WebConnection.SaveActionAndErrorToWeb()

        Catch ex As Exception

            Throw
        End Try

    End Sub

    Public Sub SaveActionAndErrorToCurrent(ByRef TheAction As StringBuilder, ByRef TheError As StringBuilder)
        Try
            ' Both files are overwritten, action first; if that write fails, the error log is not
            ' written.
            My.Computer.FileSystem.WriteAllText(P_VCOF_Net_Update_LastAction_FPN, TheAction.ToString, False, System.Text.Encoding.Default)
            My.Computer.FileSystem.WriteAllText(P_VCOF_Net_Update_LastError_FPN, TheError.ToString, False, System.Text.Encoding.Default)
        Catch ex As Exception
            Throw
        End Try
    End Sub
End Class
