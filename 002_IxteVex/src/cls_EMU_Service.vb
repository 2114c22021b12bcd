''' <summary>
''' Das ist die Klasse für alle Einstellungen die mit "Services" zu tun haben
''' </summary>
Public Class cls_EMU_Service
    '//Deklaration von privaten Variablen
    Private m_UpdateNetProgramme_FP As String = String.Empty    '//Hier wird der Pfad für die Update.inis Net Programme  gewender
    ''' <summary>
    ''' The P_VCOF_ paths are this folder plus a backslash and a file name, so the value must not
    ''' end in a backslash or the results will contain a double one.
    ''' </summary>
    Private m_UpdateBericht_FP As String = String.Empty         '//Hier wird der Pfad für die Updatebericht gewendet / Unter wird die Org. pfad per Get abgerufen
    ''' <summary>
    ''' In this class it is used only to read Service.ini in GetLastUpdateDate and
    ''' GetLastApUpdateDate.
    ''' </summary>
    Private m_EMU_System As New cls_EMU_System

#Region "Const Name privater Read und Write Ini Dateien"
    '//Namen der Privaten Ini Dateien die CPO sind keine Internet sndern nur in CNC Net
    '//Pfad ist: Public ReadOnly Property P_CPOF_Service_FP
#Region "CPO = Constand Privat Ordner"
#Region "Ini Ordner"
    ''' <summary>
    ''' Hier Wird der Datei pfad für Die CNC NET ini Datei Ordner gwendet
    ''' </summary>
    ''' <returns></returns>
    Public ReadOnly Property P_CPOF_Service_FP() As String
        Get

            Return "\\192.168.1.10\develop\Develop_AlreTix\Update\Current\Service"
        End Get
    End Property
#End Region 'Ini Ordner
#Region "Ini Datei"
    ''' <summary>
    ''' Hier wird der Kpl Pfad mit Namen für die CNC Ini Datei gewendet Ini Datei Ordner gwendet
    ''' </summary>
    ''' <returns></returns>
    Public ReadOnly Property P_CPOF_Service_FPN() As String
        Get
            ' This must stay the Service.ini inside the P_CPOF_Service_FP folder. The two are
            ' separate literals, so change both together.
            Return "\\192.168.1.10\Develop\Develop_AlreTix\Update\Current\Service\Service.ini"
        End Get
    End Property
#End Region '  Ini Datei
#Region "Zusatz Datein"
    ''' <summary>
    ''' Hier wird der FPN Nam für die Backup Datei gwendet
    ''' ausgang pfad ist:Server-Updater\Current\Service\Service_Back_All_$DATETIME$.csv
    ''' FORMATTER: SERVER-NAME|USERNAME|KUNDENSTAMMDATEN-ID|KUNDE|VERSION|DATUM|ZEIT
    ''' </summary>
    ''' <returns></returns>
    Public ReadOnly Property P_CPOF_Service_Back_FPN() As String
        Get
            ' The $DATETIME$ token is returned unreplaced. The name is only a usable file name
            ' once a caller substitutes it.
            Return "\\192.168.1.10\develop\Develop_AlreTix\Update\Current\Service\Service_Back_All_$DATETIME$.csv"
        End Get
    End Property

    Public ReadOnly Property P_CPOF_SelectKundenNamen() As String
        Get
            ' Returns at most one row with the single column Client, which is Name_2 and Ort
            ' joined by a space. $IDKey$ must be replaced with the Stammdaten ID before running.
            ' Under the default SQL Server setting, a NULL in either column makes Client NULL.
            Return "SELECT TOP 1 Name_2 +' ' + Ort as Client FROM Stammdaten WHERE ID = $IDKey$"
        End Get
    End Property

    Public ReadOnly Property P_CPOF_Update_Back_Message() As String
        Get
            ' Holds four tokens, $KUNDENDATEN$, $IDKey$, $UPDATEDATE$ and $TRYDATE$. Any token
            ' left unreplaced appears literally in the message.
            Return "Kunde $KUNDENDATEN$ ID $IDKey$ Update $UPDATEDATE$ Try $TRYDATE$"
        End Get
    End Property

    Public ReadOnly Property P_CPOF_Action_FN() As String
        Get
            Return "LastActionUpdate_$DATETIME$.txt"
        End Get
    End Property

    Public ReadOnly Property P_CPOF_Error_FN() As String
        Get
            Return "LastErrorUpdate_$DATETIME$.txt"
        End Get
    End Property

    Public ReadOnly Property P_CPOF_Info_FN() As String
        Get
            ' Unlike the action and error names, this template ends in .ini, not .txt.
            Return "LastInfoUpdate_$DATETIME$.ini"
        End Get
    End Property


#End Region '  Zusatz Datein
#End Region  'CPO
#End Region 'Variablen für PrivatOrdner
    '//Namen der öffentlichen CON Dateien
#Region "CON = Constand Öffentlicher Ordner"
#Region "Service Ini Datei"
    ''' <summary>
    ''' Hier wird die Service.ini für die Internet Updates gewendet
    ''' </summary>
    ''' <returns></returns>
    Public ReadOnly Property P_CCON_Service_FPN() As String
        Get
            Return "http://update.vendor.example/RelatingClients/Service.compcrypt"
        End Get
    End Property
#End Region
#Region "Kundenordner Update"
    Public ReadOnly Property P_CPON_Service_FPN() As String
        Get
            ' Same file name as P_CCON_Service_FPN, but fetched over FTP instead of HTTP.
            Return "ftp://ftp.vendor.example/VendorData/JuMaSXP/UpdateAll/RelatingClients/Service.compcrypt"
        End Get
    End Property

    ''' <summary>
    ''' Hier wird der Ordner für alle folgenden Kundendateien gebildet 'CCON-C' für Online FTP-Hochladen Internet Update
    ''' Hier wird der Kpl Pfad mit Namen für die LastError Datei gwendet
    ''' </summary>
    ''' <returns></returns>
    Public ReadOnly Property P_CPON_KundenLastError_FPN() As String
        Get
            ' $KUNDE$ selects the per-customer folder and must be replaced before use.
            Return "ftp://ftp.vendor.example/VendorData/JuMaSXP/UpdateAll/RelatingClients/$KUNDE$/LastErrorUpdate.compcrypt"
        End Get
    End Property

    ''' <summary>
    ''' Hier wird der 'CCON-C' für Online FTP-Hochladen Internet Update
    ''' </summary>
    ''' <returns></returns>
    Public ReadOnly Property P_CPON_KundenLastAction_FPN() As String
        Get
            Return "ftp://ftp.vendor.example/VendorData/JuMaSXP/UpdateAll/RelatingClients/$KUNDE$/LastActionUpdate.compcrypt"
        End Get
    End Property

    Public ReadOnly Property P_CPON_KundenInfo_FPN() As String
        Get
            Return "ftp://ftp.vendor.example/VendorData/JuMaSXP/UpdateAll/RelatingClients/$KUNDE$/Info.compcrypt"
        End Get
    End Property
#Region "Schreibrecht"
    ''' <summary>
    ''' The write-right paths use a shorter FTP root than the P_CPON_ paths but the same file names.
    ''' Keep each pair's file name in step.
    ''' </summary>
    Public ReadOnly Property P_CCON_KundenInfo_WR_FPN() As String
        Get
            Return "ftp://ftp.vendor.example/RelatingClients/$KUNDE$/Info.compcrypt"
        End Get
    End Property

    Public ReadOnly Property P_CCON_KundenLastAction_WR_FPN() As String
        Get
            Return "ftp://ftp.vendor.example/RelatingClients/$KUNDE$/LastActionUpdate.compcrypt"
        End Get
    End Property

    Public ReadOnly Property P_CCON_KundenLastError_WR_FPN() As String
        Get
            Return "ftp://ftp.vendor.example/RelatingClients/$KUNDE$/LastErrorUpdate.compcrypt"
        End Get
    End Property


#End Region 'Schreibrecht
#End Region 'Kundenordner Update
#End Region
#Region "Const Namen Section und Key Bezeichner Ini Dateien"
#Region "CAO- Constand Aktuelle Ordner Arbeitsplatz"
#Region "Service.Ini Sections und Key Bezeichner "
    ''' <summary>
    ''' Section read by GetLastUpdateDate and GetLastApUpdateDate. Only the key differs between
    ''' them.
    ''' </summary>
    Public ReadOnly Property P_CAOF_Service_Ini_SectionName() As String
        Get
            Return "Service"
        End Get
    End Property

    Public ReadOnly Property P_CAOF_Service_Ini_KeyNameLastUpdateDate() As String
        Get
            Return "LastUpdate"
        End Get
    End Property

    Public ReadOnly Property P_CAOF_Service_Ini_KeyNameLastUpdateDateAp() As String
        Get
            Return "LastUpdateAp"
        End Get
    End Property
    Public ReadOnly Property P_CAOF_Service_Ini_KeyName_LastVersionGlobalUpdate() As String
        Get
            Return "LastVersionGlobalUpdate"
        End Get
    End Property

    Public ReadOnly Property P_CAOF_Service_Ini_KeyName_LastVersionGlobalUpdateStart() As String
        Get
            Return "LastVersionGlobalUpdateStart"
        End Get
    End Property

    Public ReadOnly Property P_CAOF_Service_Ini_KeyName_LastVersionApUpdate() As String
        Get
            Return "LastVersionApUpdate"
        End Get
    End Property

    Public ReadOnly Property P_CAOF_Service_Ini_KeyName_LastVersionApUpdateStart() As String
        Get
            Return "LastVersionApUpdateStart"
        End Get
    End Property

#End Region  'Service.Ini Sections und Key Bezeichner


#Region "Temp Datei Name"
    ''' <summary>
    ''' Nimt alle Begriffe auf welche in Services.txt bearbeitet werden sollen.
    ''' Der Name wird in EMU_DAT gebildet
    ''' </summary>
    ''' <returns></returns>
    Public ReadOnly Property P_CCOF_UpdateTempName() As String
        Get
            Return "temp.txt"
        End Get
    End Property
#End Region
#End Region 'CAO- Constand Aktuelle Ordner Arbeitsplatz
#End Region 'Const Namen Section und Key Bezeichner Ini Dateien
#Region "V- Variable Namen"
#Region "VCO Variable Const Namen"
#Region "Services.txt"
    ''' <summary>
    ''' Der Neue Sammeldatei 
    ''' Kpl-Datei-Namen aus dem Public UBPRI Ordner
    ''' </summary>
    ''' <returns></returns>
    Public ReadOnly Property P_VCOF_Services_FPN() As String
        Get
            Return m_UpdateBericht_FP & "\Services.txt"
        End Get
    End Property
#End Region

#Region "Arbeitsplatz update"
    Public ReadOnly Property P_VCOF_KundenInfo_FPN() As String
        Get
            Return m_UpdateBericht_FP & "\AlreTixKundenUpdateAll.ini"
        End Get
    End Property
    Public ReadOnly Property P_VCOF_LastAction_FPN() As String
        Get
            Return m_UpdateBericht_FP & "\LastActionUpdate.txt"
        End Get
    End Property
    Public ReadOnly Property P_VCOF_LastError_FPN() As String
        Get
            Return m_UpdateBericht_FP & "\LastErrorUpdate.txt"
        End Get
    End Property
#End Region

#End Region
#Region "VCO Variable Const return, Dim, partameter ect. Namen"
#Region "K-public _ varibale Konstant lokal und bezogen auf Sub oder Funktion - FPN"


#End Region '"K- public _ varibale Konstant lokal und bezogen auf Sub oder Funktion - FPN"
#End Region '"V Variablennamen Return und Konstante
#End Region '"V Variablennamen
#Region "Get und Enum Standart abfragen / Private Variablen"

#Region "Functon getter von Standart ini Werten"

    '1 Der zuletzt durchgeführte Updatevorgang 
    '2 Der zuletzt als Client durchlaufene Update Prozess

#Region "Sevices.ini"

    Public Function GetLastUpdateDate() As String
        Dim rDatum As String
        rDatum = m_EMU_System.ReadPrivateProfileString(P_CAOF_Service_Ini_SectionName, P_CAOF_Service_Ini_KeyNameLastUpdateDate, P_CPOF_Service_FPN)

        ' In Visual Basic, comparing Nothing with "" is also True, so a missing value and an empty
        ' value both fall back to the default. A value made only of spaces is returned as it is.
        If rDatum = "" Then
            ' Day and month are both 1, so this default reads as 1 January 2015 whether a parser
            ' expects day or month first. The result stays a string and is not parsed here.
            rDatum = "1.1.2015"
        End If
        Return rDatum
    End Function
    Public Function GetLastApUpdateDate() As String
        Dim rDatum As String
        ' Same section and same ini as GetLastUpdateDate. Only the key LastUpdateAp differs, and
        ' the fallback is the same.
        rDatum = m_EMU_System.ReadPrivateProfileString(P_CAOF_Service_Ini_SectionName, P_CAOF_Service_Ini_KeyNameLastUpdateDateAp, P_CPOF_Service_FPN)
        If rDatum = "" Then
            rDatum = "1.1.2015"
        End If
        Return rDatum
    End Function
#End Region 'Sevices.ini

#Region "LastInfo-Ini"
    Public ReadOnly Property P_CAOF_LastInfoUpdate_Ini_KeyName_Try() As String
        Get
            Return "LastTryUpdate"
        End Get
    End Property

    Public ReadOnly Property P_CAOF_LastInfoUpdate_Ini_KeyName_LastPositivUpdate() As String
        Get
            Return "LastPositivUpdate"
        End Get
    End Property

    ''' <summary>
    ''' The hyphen is part of the key name and must match the ini entry exactly.
    ''' </summary>
    Public ReadOnly Property P_CAOF_LastInfoUpdate_Ini_KeyName_FileSERVER() As String
        Get
            Return "File-SERVER"
        End Get
    End Property

    Public ReadOnly Property P_CAOF_LastInfoUpdate_Ini_KeyName_Database() As String
        Get
            Return "Database"
        End Get
    End Property

    Public ReadOnly Property P_CAOF_LastInfoUpdate_Ini_KeyName_Vorlagen() As String
        Get
            Return "Vorlagen"
        End Get
    End Property

    Public ReadOnly Property P_CAOF_LastInfoUpdate_Ini_KeyName_Datenbanken() As String
        Get
            Return "Datenbanken"
        End Get
    End Property

    Public ReadOnly Property P_CAOF_LastInfoUpdate_Ini_KeyName_Standardtexte() As String
        Get
            Return "Standardtexte"
        End Get
    End Property

    Public ReadOnly Property P_CAOF_LastInfoUpdate_Ini_KeyName_FileDSN() As String
        Get
            Return "FileDSN"
        End Get
    End Property

    Public ReadOnly Property P_CAOF_LastInfoUpdate_Ini_KeyName_PfadDefinition() As String
        Get
            Return "PfadDefinition"
        End Get
    End Property


    '[Global]
    Public ReadOnly Property P_CAOF_LastInfoUpdate_Ini_SectionName_Global() As String
        Get
            Return "Global"
        End Get
    End Property

    Public ReadOnly Property P_CAOF_LastInfoUpdate_Ini_KeyName_MAC() As String
        Get
            Return "MAC"
        End Get
    End Property

    Public ReadOnly Property P_CAOF_LastInfoUpdate_Ini_KeyName_SQLSERVERName() As String
        Get
            Return "SQL-SERVER-Name"
        End Get
    End Property

    Public ReadOnly Property P_CAOF_LastInfoUpdate_Ini_KeyName_SQLSERVERIP() As String
        Get
            Return "SQL-SERVER-IP"
        End Get
    End Property

    Public ReadOnly Property P_CAOF_LastInfoUpdate_Ini_KeyName_SQLVersion() As String
        Get
            Return "SQLVersion"
        End Get
    End Property

    Public ReadOnly Property P_CAOF_LastInfoUpdate_Ini_KeyName_OS() As String
        Get
            Return "OS"
        End Get
    End Property

    Public ReadOnly Property P_CAOF_LastInfoUpdate_Ini_KeyName_Is64Bit() As String
        Get
            Return "Is64Bit"
        End Get
    End Property

    ''' <summary>
    ''' The key names PC and USER also appear in the Arbeitsplatz section. Only the section name
    ''' tells the server update values from the workstation ones.
    ''' </summary>
    Public ReadOnly Property P_CAOF_LastInfoUpdate_Ini_KeyName_ServerUpdate_PC() As String
        Get
            Return "PC"
        End Get
    End Property

    Public ReadOnly Property P_CAOF_LastInfoUpdate_Ini_KeyName_ServerUpdate_USER() As String
        Get
            Return "USER"
        End Get
    End Property


    '[Arbeitsplatz]
    Public ReadOnly Property P_CAOF_LastInfoUpdate_Ini_SectionName_Arbeitsplatz() As String
        Get
            Return "Arbeitsplatz"
        End Get
    End Property

    ''' <summary>
    ''' Same key text as P_CAOF_LastInfoUpdate_Ini_KeyName_ServerUpdate_PC. Write it under the
    ''' Arbeitsplatz section, or it would overwrite the Global entry.
    ''' </summary>
    Public ReadOnly Property P_CAOF_LastInfoUpdate_Ini_KeyName_APUpdate_PC() As String
        Get
            Return "PC"
        End Get
    End Property

    Public ReadOnly Property P_CAOF_LastInfoUpdate_Ini_KeyName_APUpdate_USER() As String
        Get
            Return "USER"
        End Get
    End Property


#End Region 'LastInfo-Ini

#End Region 'Functon getter von Standart ini Werten
#End Region 'Get und Enum Standart abfragen / Private Variablen

End Class
