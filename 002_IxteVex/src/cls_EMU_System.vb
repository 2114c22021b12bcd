' Builds up an INI file of machine, database, schedule and backup information and uploads it to a
' per-customer FTP folder. It also decides whether an update is due, splits strings and creates
' shell shortcuts. The shared state is the INI file at
' cls_EMU_NetConnection.P_VCOF_Net_Update_IniFile_FPN. Each method makes its own connection object
' to get that path. Data comes from per-user VB settings (GetSetting), Environment, DNS, network
' interfaces and the customer number from the database. It is written key by key with
' WritePrivateProfileString, and then WriteAllGlobalSystemInfos_WriteToWeb or
' WriteAllSystemInfos_WriteToWeb uploads the whole file. The "Global" writer creates the file from
' a template first if it is missing, so the writes and later reads have a known section layout.
Imports JalreLix
Imports System.Text
Imports System.Net
Imports System.Net.NetworkInformation
Public Class cls_EMU_System
    ''' <summary>
    ''' Separator between parts of a combined string; ReadPartsFromString splits on exactly this
    ''' four-character marker.
    ''' </summary>
    Public ReadOnly Property P_CAOF_Break As String
        Get
            Return "_$#_"
        End Get
    End Property

    Public ReadOnly Property P_CAOF_BinaryBreak As String
        Get
            Return "_$ThisIsABinaryBreak#_"
        End Get
    End Property

    Public ReadOnly Property P_CAOF_GroupBreak As String
        Get
            Return "_$GroupBreak#_"
        End Get
    End Property


    ''' <summary>
    ''' Placeholder tokens meant to be swapped for real values with String.Replace; $KUNDE$ is
    ''' replaced by the customer number when the upload target path is built.
    ''' </summary>
    Public ReadOnly Property P_CAOF_Kunde_Replace_Key As String
        Get
            Return "$KUNDE$"
        End Get
    End Property
    Public ReadOnly Property P_CAOF_Name_Replace_Key As String
        Get
            Return "$NAME$"
        End Get
    End Property
    Public ReadOnly Property P_CAOF_DATETIME_Replace_Key As String
        Get
            Return "$DATETIME$"
        End Get
    End Property
    Public ReadOnly Property P_CAOF_ID_Replace_Key As String
        Get
            Return "$IDKey$"
        End Get
    End Property

    Public ReadOnly Property P_CAOF_KundenDaten_Replace_Key As String
        Get
            Return "$KUNDENDATEN$"
        End Get
    End Property


    Public ReadOnly Property P_CAOF_UpdateDate_Replace_Key As String
        Get
            Return "$UPDATEDATE$"
        End Get
    End Property
    Public ReadOnly Property P_CAOF_TryDate_Replace_Key As String
        Get
            Return "$TRYDATE$"
        End Get
    End Property

    ''' <summary>
    ''' Application name passed as the first argument to every GetSetting call in this class, so all
    ''' settings read here live under this one program entry.
    ''' </summary>
    Public ReadOnly Property P_CCOF_JUMASXP As String
        Get
            Return "JUMASXP"
        End Get
    End Property
    ''' <summary>
    ''' Settings section holding the schedule hours, program names and versions that
    ''' WriteAllGlobalSystemInfos copies into the INI.
    ''' </summary>
    Public ReadOnly Property P_CCOF_AlreTixUpdate As String
        Get
            Return "AlreTixUpdate"
        End Get
    End Property

    ''' <summary>
    ''' This and the following properties are key names inside the P_CCOF_AlreTixUpdate settings
    ''' section, not the values themselves.
    ''' </summary>
    Public ReadOnly Property P_CCOF_StandardTextPreparePathName As String
        Get
            Return "StandardTextPreparePathName"
        End Get
    End Property
    Public ReadOnly Property P_CCOF_GlobalUpdatePathName As String
        Get
            Return "GlobalUpdatePathName"
        End Get
    End Property
    Public ReadOnly Property P_CCOF_StandardTextPrepareVersion As String
        Get
            Return "StandardTextPrepareVersion"
        End Get
    End Property
    Public ReadOnly Property P_CCOF_GlobalUpdateVersion As String
        Get
            Return "GlobalUpdateVersion"
        End Get
    End Property
    Public ReadOnly Property P_CCOF_StartGlobalUpdatePathName() As String
        Get
            Return "StartGlobalUpdatePathName"
        End Get
    End Property

    Public ReadOnly Property P_CCOF_StartGlobalUpdateVersion As String
        Get
            Return "StartGlobalUpdateVersion"
        End Get
    End Property


    ''' <summary>
    ''' Default indexed property: True means an update should run. It reads LastPositivUpdate from
    ''' the "System&lt;n&gt;" section and returns True when that value is not a date, for example
    ''' when it is missing and comes back as "". It also returns True when the stored date is
    ''' strictly earlier than TheLastUpdateInService, and False when it is equal or later. If
    ''' TheLastUpdateInService cannot be converted by CDate, the exception is rethrown to the
    ''' caller.
    ''' </summary>
    Default Public ReadOnly Property SollUpdateErfolgen(ByVal TheLastUpdateInService As String, ByVal TheLaufSystem As Integer) As Boolean
        Get
            Dim TheNetConnection As New cls_EMU_NetConnection
            Try
                ' Lauf number 1 gives section "System1", the section the template in
                ' CreateInfoIniDatei creates.
                Dim TheSection = P_CAOF_LastInfoUpdate_Ini_SectionName_System(TheLaufSystem)
                Dim TheLastPositivUpdate As String = ReadPrivateProfileString(TheSection, "LastPositivUpdate", TheNetConnection.P_VCOF_Net_Update_IniFile_FPN)
                If IsDate(TheLastPositivUpdate) Then
                    ' Both sides are parsed with CDate under the current culture, so the stored
                    ' text and the service value must use a format that culture accepts.
                    If CDate(TheLastPositivUpdate) < CDate(TheLastUpdateInService) Then
                        Return True
                    Else
                        Return False
                    End If
                Else
                    Return True
                End If
            Catch ex As Exception
                Throw
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Reads the customer number from the first row of the result of stored procedure
    ''' SP_KA11_P1_Kanzlei_LD on the given connection. Any failure, such as no rows, a missing
    ''' column or a database error, yields "999999" instead of an exception. Callers therefore
    ''' always get a string they can put into paths and INI values.
    ''' </summary>
    Public ReadOnly Property KundeNummer(ByVal TheConnectionNumber As Integer) As String
        Get
            Try
                Dim TheIDDictonary As New cls_DBDictionary("ID")
                Dim TheKanzleiStoredProc As New cls_DbGetByStoredProc(TheIDDictonary, "SP_KA11_P1_Kanzlei_LD", TheConnectionNumber)
                Dim TheKanzleiDataTable As DataTable = TheKanzleiStoredProc.StoredProcRead
                Return TheKanzleiDataTable.Rows(0).Item("Kundennummer").ToString
            Catch ex As Exception
                Return "999999"
            End Try

        End Get
    End Property


    ''' <summary>
    ''' Builds the per-system section name by appending the number, for example 2 gives "System2";
    ''' the template only creates System1, and other sections appear when first written.
    ''' </summary>
    Public ReadOnly Property P_CAOF_LastInfoUpdate_Ini_SectionName_System(ByVal Lauf As Integer) As String
        Get
            Return "System" & Lauf.ToString
        End Get
    End Property

    Public ReadOnly Property P_CAOF_LastInfoUpdate_Ini_SectionName_Global As String
        Get
            Return "Global"
        End Get
    End Property



    ''' <summary>
    ''' Stores the value at index TheArgNo of VCOF_Start_Args; the index must lie within that
    ''' array's bounds or the assignment throws.
    ''' </summary>
    Public WriteOnly Property P_VCOF_Start_Args(ByVal TheArgNo As Integer) As String
        Set(ByVal TheValue As String)
            VCOF_Start_Args(TheArgNo) = TheValue
        End Set
    End Property


    ''' <summary>
    ''' Write-only setters: these store paths and versions into VCOF_ variables that this class
    ''' never reads back.
    ''' </summary>
    Public WriteOnly Property PT_VCOF_CurrentUpdateAll_FPN() As String
        Set(ByVal value As String)
            VCOF_CurrentUpdateAll_FPN = value
        End Set
    End Property
    Public WriteOnly Property PT_VCOF_CurrentUpdateAll_AV() As String
        Set(ByVal value As String)
            VCOF_CurrentUpdateAll_AV = value
        End Set
    End Property
    ''' <summary>
    ''' Unlike its siblings this is a Sub, not a property, so callers invoke it with the value as an
    ''' argument rather than assigning to it.
    ''' </summary>
    Public Sub P_VCOF_CurrentStartJuMaSXP_FPN(ByVal TheValue As String)
        VCOF_CurrentStartJuMaSXP_FPN = TheValue
    End Sub
    Public WriteOnly Property P_VCOF_CurrentStartJuMaSXP_AV() As String
        Set(ByVal value As String)
            VCOF_CurrentStartJuMaSXP_AV = value
        End Set
    End Property

    ''' <summary>
    ''' Splits TheString on every occurrence of TheSeperator and replaces TheStringArray with the
    ''' pieces, keeping empty pieces. InStr is 1-based and Substring is 0-based, hence the "- 1"
    ''' offsets. Example: "a;;b" with ";" finds positions 2 and 3, giving "a", "" and "b". A
    ''' trailing separator adds a final "", and a string without the separator gives a one-element
    ''' array holding the whole string.
    ''' </summary>
    Public Sub EMSplit(ByRef TheString As String, ByRef TheStringArray() As String, ByVal TheSeperator As String)
        Dim TheStringList As New List(Of String)
        Dim StartPos As Integer = 0
        Try
            Dim FoundPos As Long
            StartPos = 1
            FoundPos = InStr(StartPos, TheString, TheSeperator)
            Do While FoundPos > 0
                TheStringList.Add(TheString.Substring(StartPos - 1, FoundPos - StartPos))
                ' Skips the full separator length so multi-character separators such as vbNewLine
                ' are removed whole.
                StartPos = FoundPos + TheSeperator.Length
                FoundPos = InStr(StartPos, TheString, TheSeperator)
            Loop
            ' The text after the last separator, possibly empty, is always added, so the result
            ' has one more element than there are separators.
            TheStringList.Add(TheString.Substring(StartPos - 1))
            ReDim TheStringArray(0 To TheStringList.Count - 1)
            For AnzCount = 0 To TheStringList.Count - 1
                TheStringArray(AnzCount) = TheStringList(AnzCount)
            Next

        Catch ex As Exception
            Throw
        End Try
    End Sub

    Public Sub ReadPartsFromString(ByVal TheSource As String, ByRef TheStringArray() As String)
        Try
            ' StringSplitOptions.None keeps empty parts, so "x_$#_" becomes two elements, "x" and
            ' "".
            TheStringArray = TheSource.Split(New String() {P_CAOF_Break}, StringSplitOptions.None)
        Catch ex As Exception
            Throw
        End Try
    End Sub
    Public Sub ReadFileLinesFromString(ByRef TheString As String, ByRef TheStringArray() As String)
        Try
            ' Splits only on the CR LF pair; a lone LF stays inside its line.
            EMSplit(TheString, TheStringArray, vbNewLine)
        Catch ex As Exception
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Reads one INI value into a 2000-character space-filled buffer. GetPrivateProfileString
    ''' returns how many characters it copied; when that count is above 0, the first that many
    ''' characters of the trimmed buffer are returned. Example: a value "ABC" gives a count of 3 and
    ''' returns "ABC". A missing key or an empty value gives 0 and the method returns "". Values
    ''' longer than the buffer come back cut short.
    ''' </summary>
    Public Function ReadPrivateProfileString(ByVal TheSection As String, ByVal TheKey As String, ByVal TheIniFile_FPN As String) As String
        Dim TheResultBuffer As String = New String(" "c, 2000)
        Dim TheResultValue As Integer
        Dim TheDefaultValue As String
        TheDefaultValue = String.Empty
        TheResultValue = GetPrivateProfileString(TheSection, TheKey, TheDefaultValue, TheResultBuffer, 2000, TheIniFile_FPN)
        If TheResultValue > 0 Then
            ' The StringBuilder overload (value, startIndex, length, capacity) is used only to cut
            ' out the first TheResultValue characters; the extra capacity of 100 has no effect on
            ' the result.
            Return (New System.Text.StringBuilder(TheResultBuffer.Trim(), 0, TheResultValue, TheResultValue + 100).ToString)
        Else
            Return ("")
        End If
    End Function

    ''' <summary>
    ''' Returns the physical address of the first interface in enumeration order that is not PPP,
    ''' loopback or tunnel and whose address string is neither empty nor the fixed value in the
    ''' comparison. It returns "" when no interface qualifies or when enumeration throws. The result
    ''' becomes part of the INI section names in the WritePCInfos methods, so an empty result makes
    ''' them all write to a section named just "Arbeitsplatz".
    ''' </summary>
    Public Function GetLocalMacAddress() As String
        Try
            Dim theInterface As NetworkInterface
            Dim networkInterfaces As NetworkInterface() = NetworkInterface.GetAllNetworkInterfaces()
            Dim strMacAddress As String = String.Empty
            For Each theInterface In networkInterfaces
                Select Case theInterface.NetworkInterfaceType
                    ' Empty case: these interface types are skipped and the loop moves on.
                    Case NetworkInterfaceType.Ppp, NetworkInterfaceType.Loopback, NetworkInterfaceType.Tunnel
                    Case Else
                        'read it
                        If theInterface.GetPhysicalAddress().ToString <> String.Empty And theInterface.GetPhysicalAddress().ToString <> "00000000000000E0" Then
                            Return theInterface.GetPhysicalAddress().ToString()
                        End If
                End Select
            Next
            Return ""
        Catch
            GetLocalMacAddress = String.Empty
        End Try
    End Function
    ''' <summary>
    ''' Reads the MAC value that WriteAllGlobalSystemInfos stored in the Global section, which lets
    ''' callers compare it with GetLocalMacAddress.
    ''' </summary>
    Public ReadOnly Property GetUpdateMacAdress As String
        Get
            Dim TheNetConnection As New cls_EMU_NetConnection
            Try
                Return ReadPrivateProfileString("Global", "MAC", TheNetConnection.P_VCOF_Net_Update_IniFile_FPN)
            Catch ex As Exception
                Throw
            End Try

        End Get
    End Property

    ''' <summary>
    ''' Refreshes the Global section, sets bit 1 of SaveForEmail and uploads the file. Schedule
    ''' hours, paths, program names and versions are copied from the per-user settings. SQL server
    ''' data comes from GL_ServerName(1), GL_IP(1) and GL_Version(1), and OS, PC and user data comes
    ''' from Environment. Settings that are absent are written as empty values.
    ''' </summary>
    Public Sub WriteAllGlobalSystemInfos()
        Dim TheNetConnection As New cls_EMU_NetConnection
        Dim TheSection = P_CAOF_LastInfoUpdate_Ini_SectionName_Global
        ' Only a new file gets the template first; an existing one keeps its sections and dates.
        If Not IO.File.Exists(TheNetConnection.P_VCOF_Net_Update_IniFile_FPN) Then
            CreateInfoIniDatei()
        End If
        Try
            ' GetSetting reads the per-user VB program settings under application P_CCOF_JUMASXP
            ' and section P_CCOF_AlreTixUpdate. A missing value gives "".
            Dim TheAlreTixUpdateProgrammName As String = GetSetting(P_CCOF_JUMASXP, P_CCOF_AlreTixUpdate, P_CCOF_GlobalUpdatePathName, "")
            Dim TheAlreTixUpdateAssemblyVersion As String = GetSetting(P_CCOF_JUMASXP, P_CCOF_AlreTixUpdate, P_CCOF_GlobalUpdateVersion, "")
            Dim TheAlreTixUpdateStartProgrammName As String = GetSetting(P_CCOF_JUMASXP, P_CCOF_AlreTixUpdate, P_CCOF_StartGlobalUpdatePathName, "")
            Dim TheAlreTixUpdateStartAssemblyVersion As String = GetSetting(P_CCOF_JUMASXP, P_CCOF_AlreTixUpdate, P_CCOF_StartGlobalUpdateVersion, "")

            ' "0" is written first and overwritten with "1" only when the configured hour is above
            ' 6. Example: an UpdateAll hour of "12" gives 1, while "2" or a missing setting
            ' (Val("") = 0) gives 0.
            WritePrivateProfileString(TheSection, "UpdateTyp", "0", TheNetConnection.P_VCOF_Net_Update_IniFile_FPN)
            If Val(GetSetting(P_CCOF_JUMASXP, P_CCOF_AlreTixUpdate, "Stunde_StartAlretixKunde_UpdateAll", "")) > 6 Then
                WritePrivateProfileString(TheSection, "UpdateTyp", "1", TheNetConnection.P_VCOF_Net_Update_IniFile_FPN)
            End If
            ' Same default-then-override rule as UpdateTyp, driven by the night-backup hour.
            WritePrivateProfileString(TheSection, "SaveTyp", "0", TheNetConnection.P_VCOF_Net_Update_IniFile_FPN)
            If Val(GetSetting(P_CCOF_JUMASXP, P_CCOF_AlreTixUpdate, "Stunde_StartAlretixKunde_SicherungNacht", "")) > 6 Then
                WritePrivateProfileString(TheSection, "SaveTyp", "1", TheNetConnection.P_VCOF_Net_Update_IniFile_FPN)
            End If
            WritePrivateProfileString(TheSection, "StundeStartAlretixKundeSicherungMittag", GetSetting(P_CCOF_JUMASXP, P_CCOF_AlreTixUpdate, "Stunde_StartAlretixKunde_SicherungMittag", ""), TheNetConnection.P_VCOF_Net_Update_IniFile_FPN)
            WritePrivateProfileString(TheSection, "StundeStartAlretixKundeSicherungNacht", GetSetting(P_CCOF_JUMASXP, P_CCOF_AlreTixUpdate, "Stunde_StartAlretixKunde_SicherungNacht", ""), TheNetConnection.P_VCOF_Net_Update_IniFile_FPN)
            WritePrivateProfileString(TheSection, "StundeStartAlretixKundeUpdateAll", GetSetting(P_CCOF_JUMASXP, P_CCOF_AlreTixUpdate, "Stunde_StartAlretixKunde_UpdateAll", ""), TheNetConnection.P_VCOF_Net_Update_IniFile_FPN)
            WritePrivateProfileString(TheSection, "SpecialUpdateSicherungPfad", GetSetting(P_CCOF_JUMASXP, P_CCOF_AlreTixUpdate, "SpecialUpdateSicherungPfad", ""), TheNetConnection.P_VCOF_Net_Update_IniFile_FPN)

            WritePrivateProfileString(TheSection, "DienstTimerInterval", GetSetting(P_CCOF_JUMASXP, P_CCOF_AlreTixUpdate, "DienstTimerInterval", ""), TheNetConnection.P_VCOF_Net_Update_IniFile_FPN)

            WritePrivateProfileString(TheSection, "ProgrammName", TheAlreTixUpdateProgrammName, TheNetConnection.P_VCOF_Net_Update_IniFile_FPN)
            WritePrivateProfileString(TheSection, "Assembly_Version", TheAlreTixUpdateAssemblyVersion, TheNetConnection.P_VCOF_Net_Update_IniFile_FPN)
            WritePrivateProfileString(TheSection, "StartProgrammName", TheAlreTixUpdateStartProgrammName, TheNetConnection.P_VCOF_Net_Update_IniFile_FPN)
            WritePrivateProfileString(TheSection, "StartAssembly_Version", TheAlreTixUpdateStartAssemblyVersion, TheNetConnection.P_VCOF_Net_Update_IniFile_FPN)
            WritePrivateProfileString(TheSection, "MAC", GetLocalMacAddress, TheNetConnection.P_VCOF_Net_Update_IniFile_FPN)
            WritePrivateProfileString(TheSection, "SQL-SERVER-Name", GL_ServerName(1), TheNetConnection.P_VCOF_Net_Update_IniFile_FPN)
            WritePrivateProfileString(TheSection, "SQL-SERVER-IP", GL_IP(1), TheNetConnection.P_VCOF_Net_Update_IniFile_FPN)
            WritePrivateProfileString(TheSection, "SQLVersion", GL_Version(1), TheNetConnection.P_VCOF_Net_Update_IniFile_FPN)
            WritePrivateProfileString(TheSection, "OS", Environment.OSVersion.ToString, TheNetConnection.P_VCOF_Net_Update_IniFile_FPN)
            WritePrivateProfileString(TheSection, "Is64Bit", Environment.Is64BitOperatingSystem.ToString, TheNetConnection.P_VCOF_Net_Update_IniFile_FPN)
            WritePrivateProfileString(TheSection, "PC", Environment.MachineName, TheNetConnection.P_VCOF_Net_Update_IniFile_FPN)
            WritePrivateProfileString(TheSection, "USER", Environment.UserName, TheNetConnection.P_VCOF_Net_Update_IniFile_FPN)
            ' KundeNummer(1) never throws, so a database failure writes "999999" here rather than
            ' stopping the refresh.
            WritePrivateProfileString(TheSection, "Hauptkundennummer", KundeNummer(1), TheNetConnection.P_VCOF_Net_Update_IniFile_FPN)
            Dim TheSaveForEmail As Integer
            ' SaveForEmail is a bit set that is read back, OR-ed and written again, so earlier
            ' flags survive. Here bit 1 is added; the other writers add 2, 4 and 16. Example: a
            ' stored 6 becomes 7, and a missing value becomes 1. Nothing in this class clears
            ' these bits.
            TheSaveForEmail = Val(ReadPrivateProfileString(TheSection, "SaveForEmail", TheNetConnection.P_VCOF_Net_Update_IniFile_FPN))
            TheSaveForEmail = TheSaveForEmail Or 1
            WritePrivateProfileString(TheSection, "SaveForEmail", TheSaveForEmail, TheNetConnection.P_VCOF_Net_Update_IniFile_FPN)

            ' The upload comes last so the file sent contains every value written above.
            WriteAllGlobalSystemInfos_WriteToWeb()
        Catch ex As Exception
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Adds bit 16 to SaveForEmail without touching any other value, then uploads the file. Unlike
    ''' WriteAllGlobalSystemInfos, it does not create the file when it is missing.
    ''' </summary>
    Public Sub WriteGlobalSystemInfos16()
        Dim TheNetConnection As New cls_EMU_NetConnection
        Dim TheSection = P_CAOF_LastInfoUpdate_Ini_SectionName_Global
        Try
            Dim TheSaveForEmail As Integer
            TheSaveForEmail = Val(ReadPrivateProfileString(TheSection, "SaveForEmail", TheNetConnection.P_VCOF_Net_Update_IniFile_FPN))
            TheSaveForEmail = TheSaveForEmail Or 16
            WritePrivateProfileString(TheSection, "SaveForEmail", TheSaveForEmail, TheNetConnection.P_VCOF_Net_Update_IniFile_FPN)
            WriteAllGlobalSystemInfos_WriteToWeb()
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Writes a fresh INI file from a fixed template with the sections Global, System1 and
    ''' ArbeitsplatzDummy, and mostly empty keys. It overwrites whatever is at the path and is
    ''' called only when no file exists yet. The System1 date keys are seeded with an early date, so
    ''' SollUpdateErfolgen finds a valid date that is older than a normal service date and reports
    ''' an update as due.
    ''' </summary>
    Public Sub CreateInfoIniDatei()
        Dim TheFileSystem As New cls_EMU_FileSystem
        Dim TheNetConnection As New cls_EMU_NetConnection
        Dim ThePrepareStringBuffer As New StringBuilder
        ThePrepareStringBuffer.AppendLine("[Global]")
        ThePrepareStringBuffer.AppendLine("Hauptkundennummer=")
        ThePrepareStringBuffer.AppendLine("ProgrammName=")
        ThePrepareStringBuffer.AppendLine("Assembly_Version=")
        ThePrepareStringBuffer.AppendLine("StartProgrammName=")
        ThePrepareStringBuffer.AppendLine("StartAssembly_Version=")
        ThePrepareStringBuffer.AppendLine("")
        ThePrepareStringBuffer.AppendLine("SpecialUpdateSicherungPfad=")
        ThePrepareStringBuffer.AppendLine("")
        ThePrepareStringBuffer.AppendLine("DienstTimerInterval=1800000")
        ThePrepareStringBuffer.AppendLine(False)
        ThePrepareStringBuffer.AppendLine(False)
        ThePrepareStringBuffer.AppendLine("Stunde_StartAlretixKunde_SicherungMittag= 12")
        ThePrepareStringBuffer.AppendLine("Stunde_StartAlretixKunde_SicherungNach = 1")
        ThePrepareStringBuffer.AppendLine("Stunde_StartAlretixKunde_UpdateAll= 2")
        ThePrepareStringBuffer.AppendLine("")
        ThePrepareStringBuffer.AppendLine("MAC=")
        ThePrepareStringBuffer.AppendLine("")
        ThePrepareStringBuffer.AppendLine("SQL-SERVER-Name=")
        ThePrepareStringBuffer.AppendLine("SQL-SERVER-IP=")
        ThePrepareStringBuffer.AppendLine("SQLVersion=")
        ThePrepareStringBuffer.AppendLine("")
        ThePrepareStringBuffer.AppendLine("OS=")
        ThePrepareStringBuffer.AppendLine("Is64Bit=")
        ThePrepareStringBuffer.AppendLine("PC=")
        ThePrepareStringBuffer.AppendLine("USER=")
        ThePrepareStringBuffer.AppendLine("")
        ThePrepareStringBuffer.AppendLine("")
        ThePrepareStringBuffer.AppendLine("[System1]")
        ThePrepareStringBuffer.AppendLine("Kundennummer=")
        ThePrepareStringBuffer.AppendLine("")
        ThePrepareStringBuffer.AppendLine("File-SERVER=")
        ThePrepareStringBuffer.AppendLine("Vorlagen=")
        ThePrepareStringBuffer.AppendLine("Datenbanken=")
        ThePrepareStringBuffer.AppendLine("Standardtexte=")
        ThePrepareStringBuffer.AppendLine("FileDSN=")
        ThePrepareStringBuffer.AppendLine("PfadDefinition=")
        ThePrepareStringBuffer.AppendLine("")
        ThePrepareStringBuffer.AppendLine("SystemJxp=")
        ThePrepareStringBuffer.AppendLine("SicherungMittagPfad=")
        ThePrepareStringBuffer.AppendLine("SicherungNachtPfad=")
        ThePrepareStringBuffer.AppendLine("")
        ThePrepareStringBuffer.AppendLine("LastTryUpdate=1.1.2000")
        ThePrepareStringBuffer.AppendLine("LastUpdateAnzahlFehler=0")

        ThePrepareStringBuffer.AppendLine("LastTrySicherungNacht=1.1.2000")
        ThePrepareStringBuffer.AppendLine("LastPositivSicherungNacht=1.1.2000")
        ThePrepareStringBuffer.AppendLine("LastPositivUpdate=1.1.2000")
        ThePrepareStringBuffer.AppendLine("LastPositivSicherungMittag=1.1.2000")
        ThePrepareStringBuffer.AppendLine("")
        ThePrepareStringBuffer.AppendLine("")
        ThePrepareStringBuffer.AppendLine("[ArbeitsplatzDummy]")
        ThePrepareStringBuffer.AppendLine("USER=")
        ThePrepareStringBuffer.AppendLine("LastTryUpdate=")
        ThePrepareStringBuffer.AppendLine("LastPositivUpdate=")
        ThePrepareStringBuffer.AppendLine("PC=")
        ThePrepareStringBuffer.AppendLine("IstTerminalServerGekoppelt=")
        ThePrepareStringBuffer.AppendLine("IPNummer=")
        ThePrepareStringBuffer.AppendLine("APUpdateBerichteServerPath=")
        ThePrepareStringBuffer.AppendLine("APUpdateInstallServerPath=")
        ThePrepareStringBuffer.AppendLine("APUpdateUpdateServerPath=")
        ThePrepareStringBuffer.AppendLine("SoftwareApp=")
        ThePrepareStringBuffer.AppendLine("DateiName=")
        ' The INI path comes from a new cls_EMU_NetConnection, the same path every other method
        ' here reads and writes.
        TheFileSystem.SaveToCurrent(ThePrepareStringBuffer.ToString, TheNetConnection.P_VCOF_Net_Update_IniFile_FPN)

    End Sub
    ''' <summary>
    ''' Uploads the INI file in compressed and encrypted form to a folder named after the customer
    ''' number from KundeNummer(1). KundeNummer handles its own errors, so the Catch runs when the
    ''' first upload throws; it then retries once into folder "999997". An exception from the retry
    ''' propagates to the caller.
    ''' </summary>
    Public Sub WriteAllGlobalSystemInfos_WriteToWeb()
        Dim TheWebConnection As New cls_EMU_WebConnection(True)
        Dim TheNetConnection As New cls_EMU_NetConnection
        Try
            TheWebConnection.Save_ClientFile_CompCrypt_ToWeb(TheNetConnection.P_VCOF_Net_Update_IniFile_FPN, "ftp://www.updates.example/RelatingClients/$KUNDE$/Info.compcrypt".Replace(P_CAOF_Kunde_Replace_Key, KundeNummer(1)))
        Catch ex As Exception
            TheWebConnection.Save_ClientFile_CompCrypt_ToWeb(TheNetConnection.P_VCOF_Net_Update_IniFile_FPN, "ftp://www.updates.example/RelatingClients/$KUNDE$/Info.compcrypt".Replace(P_CAOF_Kunde_Replace_Key, "999997"))
        End Try
    End Sub
    ''' <summary>
    ''' Records the results of successful runs for one system in its "System&lt;n&gt;" section, sets
    ''' bit 4 of SaveForEmail in Global, and uploads the file. Any date argument passed as Nothing
    ''' leaves its key unchanged, so callers can update one result at a time. The Kundennummer key
    ''' is always refreshed through KundeNummer(TheLaufSystem).
    ''' </summary>
    Public Sub WriteAllSystemInfos(ByVal TheLaufSystem As Integer, ByVal TheLastPositivUpdate As String, ByVal TheLastPositivSicherungNacht As String, ByVal TheLastPositivSicherungMittag As String, Optional ByVal TheLastUpdateFehler As String = "")
        Dim TheNetConnection As New cls_EMU_NetConnection
        Try

            Dim TheSection = P_CAOF_LastInfoUpdate_Ini_SectionName_System(TheLaufSystem)
            WritePrivateProfileString(TheSection, "Kundennummer", KundeNummer(TheLaufSystem), TheNetConnection.P_VCOF_Net_Update_IniFile_FPN)
            If Not TheLastPositivUpdate Is Nothing Then
                WritePrivateProfileString(TheSection, "LastPositivUpdate", TheLastPositivUpdate, TheNetConnection.P_VCOF_Net_Update_IniFile_FPN)
            End If
            If Not TheLastPositivSicherungNacht Is Nothing Then
                WritePrivateProfileString(TheSection, "LastPositivSicherungNacht", TheLastPositivSicherungNacht, TheNetConnection.P_VCOF_Net_Update_IniFile_FPN)
            End If
            If Not TheLastPositivSicherungMittag Is Nothing Then
                WritePrivateProfileString(TheSection, "LastPositivSicherungMittag", TheLastPositivSicherungMittag, TheNetConnection.P_VCOF_Net_Update_IniFile_FPN)
            End If
            ' The default for TheLastUpdateFehler is "" rather than Nothing, so leaving it out
            ' still writes an empty LastUpdateAnzahlFehler; only an explicit Nothing skips the
            ' key.
            If Not TheLastUpdateFehler Is Nothing Then
                WritePrivateProfileString(TheSection, "LastUpdateAnzahlFehler", TheLastUpdateFehler, TheNetConnection.P_VCOF_Net_Update_IniFile_FPN)
            End If
            Dim TheSectionGlobal = P_CAOF_LastInfoUpdate_Ini_SectionName_Global
            Dim TheSaveForEmail As Integer
            TheSaveForEmail = Val(ReadPrivateProfileString(TheSectionGlobal, "SaveForEmail", TheNetConnection.P_VCOF_Net_Update_IniFile_FPN))
            TheSaveForEmail = TheSaveForEmail Or 4
            WritePrivateProfileString(TheSectionGlobal, "SaveForEmail", TheSaveForEmail, TheNetConnection.P_VCOF_Net_Update_IniFile_FPN)
            WriteAllSystemInfos_WriteToWeb()
        Catch ex As Exception
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Records the attempt timestamps for one system, skipping any argument that is Nothing, and
    ''' refreshes its server, database and directory entries. It then sets bit 2 of SaveForEmail and
    ''' uploads the file. The directory values come from arrays indexed by TheLaufSystem, so the
    ''' number must be a valid index into each of them.
    ''' </summary>
    Public Sub WriteAllSystemInfosTry(ByVal TheLaufSystem As Integer, ByVal TheLastTryUpdate As String, ByVal TheLastTrySicherungNacht As String, ByVal TheLastTrySicherungMittag As String)
        Dim TheNetConnection As New cls_EMU_NetConnection
        Try

            Dim TheSection = P_CAOF_LastInfoUpdate_Ini_SectionName_System(TheLaufSystem)
            WritePrivateProfileString(TheSection, "Kundennummer", KundeNummer(TheLaufSystem), TheNetConnection.P_VCOF_Net_Update_IniFile_FPN)
            If Not TheLastTryUpdate Is Nothing Then
                WritePrivateProfileString(TheSection, "LastTryUpdate", TheLastTryUpdate, TheNetConnection.P_VCOF_Net_Update_IniFile_FPN)
            End If
            If Not TheLastTrySicherungNacht Is Nothing Then
                WritePrivateProfileString(TheSection, "LastTrySicherungNacht", TheLastTrySicherungNacht, TheNetConnection.P_VCOF_Net_Update_IniFile_FPN)
            End If
            If Not TheLastTrySicherungMittag Is Nothing Then
                WritePrivateProfileString(TheSection, "LastTrySicherungMittag", TheLastTrySicherungMittag, TheNetConnection.P_VCOF_Net_Update_IniFile_FPN)
            End If
            WritePrivateProfileString(TheSection, "File-SERVER", GL_ServerName(TheLaufSystem), TheNetConnection.P_VCOF_Net_Update_IniFile_FPN)
            ' The Database key is not in the template; the INI write adds it to the section the
            ' first time.
            WritePrivateProfileString(TheSection, "Database", GL_DatabaseName(TheLaufSystem), TheNetConnection.P_VCOF_Net_Update_IniFile_FPN)
            WritePrivateProfileString(TheSection, "Vorlagen", VCOF_NET_VorlagenDirectories(TheLaufSystem), TheNetConnection.P_VCOF_Net_Update_IniFile_FPN)
            WritePrivateProfileString(TheSection, "Datenbanken", VCOF_NET_DBDirectories(TheLaufSystem), TheNetConnection.P_VCOF_Net_Update_IniFile_FPN)
            WritePrivateProfileString(TheSection, "Standardtexte", VCOF_NET_StadaTextsDirectories(TheLaufSystem), TheNetConnection.P_VCOF_Net_Update_IniFile_FPN)
            WritePrivateProfileString(TheSection, "FileDSN", VCOF_NET_FileDSN_PathName(TheLaufSystem), TheNetConnection.P_VCOF_Net_Update_IniFile_FPN)
            ' The INI file's own path is stored as PfadDefinition, so the uploaded copy shows
            ' where it came from.
            WritePrivateProfileString(TheSection, "PfadDefinition", TheNetConnection.P_VCOF_Net_Update_IniFile_FPN, TheNetConnection.P_VCOF_Net_Update_IniFile_FPN)
            ' Setting names are built as "System0" plus the number plus "jxp": 1 gives
            ' "System01jxp", while 10 gives "System010jxp" because the "0" is always prefixed.
            WritePrivateProfileString(TheSection, "SystemJxp", GetSetting(P_CCOF_JUMASXP, P_CCOF_AlreTixUpdate, "System0" & TheLaufSystem.ToString & "jxp", ""), TheNetConnection.P_VCOF_Net_Update_IniFile_FPN)
            WritePrivateProfileString(TheSection, "SicherungMittagPfad", GetSetting(P_CCOF_JUMASXP, P_CCOF_AlreTixUpdate, "SicherungMittag0" & TheLaufSystem.ToString, ""), TheNetConnection.P_VCOF_Net_Update_IniFile_FPN)
            WritePrivateProfileString(TheSection, "SicherungNachtPfad", GetSetting(P_CCOF_JUMASXP, P_CCOF_AlreTixUpdate, "SicherungNacht0" & TheLaufSystem.ToString, ""), TheNetConnection.P_VCOF_Net_Update_IniFile_FPN)

            Dim TheSectionGlobal = P_CAOF_LastInfoUpdate_Ini_SectionName_Global
            Dim TheSaveForEmail As Integer
            TheSaveForEmail = Val(ReadPrivateProfileString(TheSectionGlobal, "SaveForEmail", TheNetConnection.P_VCOF_Net_Update_IniFile_FPN))
            TheSaveForEmail = TheSaveForEmail Or 2
            WritePrivateProfileString(TheSectionGlobal, "SaveForEmail", TheSaveForEmail, TheNetConnection.P_VCOF_Net_Update_IniFile_FPN)

            WriteAllSystemInfos_WriteToWeb()
        Catch ex As Exception
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Performs the same upload as WriteAllGlobalSystemInfos_WriteToWeb: a customer-number folder
    ''' first, then one retry into folder "999997" if that upload throws.
    ''' </summary>
    Public Sub WriteAllSystemInfos_WriteToWeb()
        Dim TheWebConnection As New cls_EMU_WebConnection(True)
        Dim TheNetConnection As New cls_EMU_NetConnection
        Try
            TheWebConnection.Save_ClientFile_CompCrypt_ToWeb(TheNetConnection.P_VCOF_Net_Update_IniFile_FPN, "ftp://www.updates.example/RelatingClients/$KUNDE$/Info.compcrypt".Replace(P_CAOF_Kunde_Replace_Key, KundeNummer(1)))
        Catch ex As Exception
            TheWebConnection.Save_ClientFile_CompCrypt_ToWeb(TheNetConnection.P_VCOF_Net_Update_IniFile_FPN, "ftp://www.updates.example/RelatingClients/$KUNDE$/Info.compcrypt".Replace(P_CAOF_Kunde_Replace_Key, "999997"))
        End Try
    End Sub

    ''' <summary>
    ''' WritePCInfos writes "N" for the terminal-server flag, so this call must come after it for
    ''' the "J" to win.
    ''' </summary>
    Public Sub WritePCInfosIsTerminalServer(ByVal TheIniFile_FPN As String)
        Try
            WritePCInfos(TheIniFile_FPN)
            WritePrivateProfileString("Arbeitsplatz" & GetLocalMacAddress, "IstTerminalServerGekoppelt", "J", TheIniFile_FPN)
        Catch ex As Exception
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Writes this workstation's user, PC name, IP and the path settings from the "PfadDefinition"
    ''' settings section into the file given by the caller. The section is "Arbeitsplatz" followed
    ''' by the MAC string, for example "ArbeitsplatzAABBCC". Each machine therefore gets its own
    ''' section, matching the shape of the ArbeitsplatzDummy template.
    ''' </summary>
    Public Sub WritePCInfos(ByVal TheIniFile_FPN As String)
        Try
            Dim TheSection As String = "Arbeitsplatz" & GetLocalMacAddress()
            WritePrivateProfileString(TheSection, "USER", Environment.UserName, TheIniFile_FPN)
            WritePrivateProfileString(TheSection, "PC", Environment.MachineName, TheIniFile_FPN)
            ' Resets the flag to "N" on every call; only WritePCInfosIsTerminalServer sets it to
            ' "J" afterwards.
            WritePrivateProfileString(TheSection, "IstTerminalServerGekoppelt", "N", TheIniFile_FPN)
            WritePrivateProfileString(TheSection, "IPNummer", GetLocalIPAsString, TheIniFile_FPN)

            WritePrivateProfileString(TheSection, "APUpdateBerichteServerPath", GetSetting(P_CCOF_JUMASXP, "PfadDefinition", "APUpdateBerichteServerPath", ""), TheIniFile_FPN)
            WritePrivateProfileString(TheSection, "APUpdateInstallServerPath", GetSetting(P_CCOF_JUMASXP, "PfadDefinition", "APUpdateInstallServerPath", ""), TheIniFile_FPN)
            WritePrivateProfileString(TheSection, "APUpdateUpdateServerPath", GetSetting(P_CCOF_JUMASXP, "PfadDefinition", "APUpdateUpdateServerPath", ""), TheIniFile_FPN)
            ' LastUser is not in the template section; the write adds it.
            WritePrivateProfileString(TheSection, "LastUser", GetSetting(P_CCOF_JUMASXP, "PfadDefinition", "LastUser", ""), TheIniFile_FPN)
            WritePrivateProfileString(TheSection, "SoftwareApp", GetSetting(P_CCOF_JUMASXP, "PfadDefinition", "SoftwareApp", ""), TheIniFile_FPN)
            WritePrivateProfileString(TheSection, "DateiName", GetSetting(P_CCOF_JUMASXP, "PfadDefinition", "DateiName", ""), TheIniFile_FPN)
        Catch ex As Exception
            Throw
        End Try
    End Sub
    Public Sub WritePCInfos_PositvUpdate(ByVal TheIniFile_FPN As String)
        Try
            ' Timestamps use the local time in the current culture's default format, which other
            ' culture-aware date parsing can read back on the same machine.
            WritePrivateProfileString("Arbeitsplatz" & GetLocalMacAddress, "LastPositivUpdate", Now.ToString, TheIniFile_FPN)

        Catch ex As Exception
            Throw
        End Try
    End Sub
    Public Sub WritePCInfos_LastTryUpdate(ByVal TheIniFile_FPN As String)
        Try
            WritePrivateProfileString("Arbeitsplatz" & GetLocalMacAddress, "LastTryUpdate", Now.ToString, TheIniFile_FPN)
        Catch ex As Exception
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Resolves the machine name and returns the address at index Count / 2. The division yields a
    ''' Double, and converting it to Integer uses banker's rounding: 1 address gives index 0, 2 give
    ''' 1, 3 give 2 (1.5 rounds up) and 5 give 2 (2.5 rounds down). An empty list or a DNS failure
    ''' throws inside the Try and returns "".
    ''' </summary>
    Public Function GetLocalIPAsString() As String
        Try
            Return Dns.GetHostEntry(Environment.MachineName).AddressList(Dns.GetHostEntry(Environment.MachineName).AddressList.Count / 2).ToString
        Catch ex As Exception
            Return ""
        End Try
    End Function
    ''' <summary>
    ''' Puts the shortcut directly in the all-users Start menu folder (CommonStartMenu), so writing
    ''' there needs permission on that shared folder.
    ''' </summary>
    Public Function CreateMenuShortcut(ByVal TheLinkFileName As String, ByVal TheTargetFilePathName As String, ByVal TheDescription As String, Optional ByVal TheIconLocation As String = "") As Boolean
        Return CreateShortcut(Environment.GetFolderPath(Environment.SpecialFolder.CommonStartMenu), TheLinkFileName, TheTargetFilePathName, TheDescription, TheIconLocation)
    End Function
    ''' <summary>
    ''' Uses the current user's Desktop folder.
    ''' </summary>
    Public Function CreateDesktopShortcut(ByVal TheLinkFileName As String, ByVal TheTargetFilePathName As String, ByVal TheDescription As String, Optional ByVal TheIconLocation As String = "") As Boolean
        Return CreateShortcut(Environment.GetFolderPath(Environment.SpecialFolder.Desktop), TheLinkFileName, TheTargetFilePathName, TheDescription, TheIconLocation)
    End Function
    ''' <summary>
    ''' Creates or replaces TheFolderPath\TheLinkFileName.lnk pointing at the target through the
    ''' Windows Script Host shell COM object. It returns True on success and False on any error,
    ''' never throwing. An existing link is deleted first, so after a failure neither the old nor a
    ''' partly written link remains.
    ''' </summary>
    Public Function CreateShortcut(ByVal TheFolderPath As String, ByVal TheLinkFileName As String, ByVal TheTargetFilePathName As String, ByVal TheDescription As String, Optional ByVal TheIconLocation As String = "") As Boolean
        Dim TheLinkFilePathName As String = System.IO.Path.Combine(TheFolderPath, TheLinkFileName & ".lnk")
        Try
            If System.IO.File.Exists(TheLinkFilePathName) Then
                System.IO.File.Delete(TheLinkFilePathName)
            End If
            'Erzeugung
            Dim objShell As New IWshRuntimeLibrary.WshShell
            Dim TheShortcut = CType(objShell.CreateShortcut(TheLinkFilePathName), IWshRuntimeLibrary.IWshShortcut)
            TheShortcut.Description = TheDescription
            TheShortcut.TargetPath = TheTargetFilePathName
            If TheIconLocation <> String.Empty Then
                ' ",0" selects the first icon resource inside the given file.
                TheShortcut.IconLocation = TheIconLocation & ",0"
            End If
            TheShortcut.Save()
            Return True
        Catch ex As Exception
            ' Cleanup inside the Catch removes a link file that was created before the error, so a
            ' False result always means no link exists at that path.
            If System.IO.File.Exists(TheLinkFilePathName) Then
                System.IO.File.Delete(TheLinkFilePathName)
            End If
            Return False
        End Try
    End Function
End Class
