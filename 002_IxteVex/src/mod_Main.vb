' Holds the program-wide settings for the update process as constants and public module fields.
' These cover placeholder tokens and the templates that embed them, and paths to the same update
' files on a network share (CPOF), by ftp (CPON) and by http (CCON and CGL_Client). They also
' cover ini section and key names, name-matching patterns, and fixed-size per-slot arrays for
' server, database and directory state. Because this is a Module, every member is shared and
' reachable without qualification from the whole project, so the arrays act as process-wide state
' that any caller can read or overwrite. Template constants are not usable as they stand: callers
' must substitute the $...$ tokens first. Three Win32 functions are also declared, for reading and
' writing ini files and for resolving mapped drives.
Imports System.Security.Cryptography
Imports System.Data.SqlClient
Imports System.IO
Imports System.Data.OleDb
Imports Renci.SshNet
Imports System.Data.Common
Imports Microsoft.SqlServer.Management.Smo
Imports Microsoft.SqlServer.Management.Common
Imports IWshRuntimeLibrary
Imports JalreLix

Module mod_Main
    ''' <summary>
    ''' Text separators. None of the three contains another as a substring, so splitting text on one
    ''' of them never cuts through one of the other two markers.
    ''' </summary>
    Public Const CAOF_Break As String = "_$#_"
    Public Const CAOF_BinaryBreak As String = "_$ThisIsABinaryBreak#_"
    Public Const CAOF_GroupBreak As String = "_$GroupBreak#_"
    ''' <summary>
    ''' Placeholder tokens, each wrapped in dollar signs. The path, SQL and message templates
    ''' further down embed these exact strings. Renaming a key therefore means changing every
    ''' template that contains it; otherwise the token stays in the final text unreplaced. Matching
    ''' is on the literal text, including its case, so $IDKey$ must keep its mixed case.
    ''' </summary>
    Public Const CAOF_Kunde_Replace_Key As String = "$KUNDE$"
    Public Const CAOF_Name_Replace_Key As String = "$NAME$"
    Public Const CAOF_DATETIME_Replace_Key As String = "$DATETIME$"
    ''' <summary>
    ''' Substituted into CPOF_SelectKundenNamen. For an ID of 42, the WHERE clause becomes WHERE ID
    ''' = 42.
    ''' </summary>
    Public Const CAOF_ID_Replace_Key As String = "$IDKey$"
    Public Const CAOF_Kundedaten_Replace_Key As String = "$KUNDENDATEN$"
    Public Const CAOF_UpdateDate_Replace_Key As String = "$UPDATEDATE$"
    Public Const CAOF_TryDate_Replace_Key As String = "$TRYDATE$"
    ''' <summary>
    ''' These are plain identifiers with no path or URL parts. The PathName/Version constants come
    ''' in matching pairs for the global update, the start of the global update and
    ''' StandardTextPrepare.
    ''' </summary>
    Public Const CCOF_JUMASXP As String = "JUMASXP"

    Public Const CCOF_AlreTixUpdate As String = "AlreTixUpdate"
    Public Const CCOF_GlobalUpdatePathName As String = "GlobalUpdatePathName"
    Public Const CCOF_GlobalUpdateVersion As String = "GlobalUpdateVersion"
    Public Const CCOF_StartGlobalUpdatePathName As String = "StartGlobalUpdatePathName"
    Public Const CCOF_StartGlobalUpdateVersion As String = "StartGlobalUpdateVersion"

    Public Const CCOF_SpecialUpdateSicherungPfad As String = "SpecialUpdateSicherungPfad"
    Public Const CCOF_StandardTextPreparePathName As String = "StandardTextPreparePathName"
    Public Const CCOF_StandardTextPrepareVersion As String = "StandardTextPrepareVersion"

    ''' <summary>
    ''' CPOF constants point to folders and files on a network share. The folder form here has no
    ''' trailing backslash, so joining it with a file name needs Path.Combine or an added separator.
    ''' The next constant names Service.ini directly inside this folder; the two differ only in the
    ''' case of one folder name, which Windows path lookup ignores.
    ''' </summary>
    Public Const CPOF_Service_FP As String = "\\192.168.1.10\develop\Develop_AlreTix\Update\Current\Service"
    Public Const CPOF_Service_FPN As String = "\\192.168.1.10\Develop\Develop_AlreTix\Update\Current\Service\Service.ini"

    ''' <summary>
    ''' Section name for Service.ini, meant for the profile functions declared near the end of the
    ''' module. Those functions match section and key names without regard to case.
    ''' </summary>
    Public Const CAOF_Service_Ini_SectionName As String = "Service"

    ''' <summary>
    ''' Key names inside the Service section. Each LastVersion key has a matching Start variant, and
    ''' each Update key has a matching Ap variant.
    ''' </summary>
    Public Const CAOF_Service_Ini_KeyName_LastUpdateDate As String = "LastUpdate"
    Public Const CAOF_Service_Ini_KeyName_LastUpdateDateAp As String = "LastUpdateAp"
    Public Const CAOF_Service_Ini_KeyName_LastVersionGlobalUpdate As String = "LastVersionGlobalUpdate"
    Public Const CAOF_Service_Ini_KeyName_LastVersionGlobalUpdateStart As String = "LastVersionGlobalUpdateStart"
    Public Const CAOF_Service_Ini_KeyName_LastVersionApUpdate As String = "LastVersionApUpdate"
    Public Const CAOF_Service_Ini_KeyName_LastVersionApUpdateStart As String = "LastVersionApUpdateStart"
    ''' <summary>
    ''' Only $DATETIME$ varies, so each distinct timestamp text produces a separate csv beside
    ''' Service.ini. Two writes with the same timestamp text target the same file.
    ''' </summary>
    Public Const CPOF_Service_Back_FPN As String = "\\192.168.1.10\develop\Develop_AlreTix\Update\Current\Service\Service_Back_All_$DATETIME$.csv"
    ''' <summary>
    ''' The ID is inserted as bare text with no quotes, so the substituted value is read as part of
    ''' the SQL statement itself. TOP 1 returns at most one row. Under SQL Server's default null
    ''' handling, the Client column is NULL if either Name_2 or Ort is NULL, because + does not skip
    ''' nulls.
    ''' </summary>
    Public Const CPOF_SelectKundenNamen = "SELECT TOP 1 Name_2 +' ' + Ort as Client FROM Stammdaten WHERE ID = $IDKey$"
    ''' <summary>
    ''' With KUNDENDATEN "Name Ort" (for example the Client value from the query above) and ID 7,
    ''' this gives "Kunde Name Ort ID 7 Update " followed by the two substituted timestamps.
    ''' </summary>
    Public Const CPOF_Update_Back_Message = "Kunde $KUNDENDATEN$ ID $IDKey$ Update $UPDATEDATE$ Try $TRYDATE$"
    ''' <summary>
    ''' Same as the previous template, but it has no $TRYDATE$ token. The try part is fixed text, so
    ''' this form suits the case where no try value exists, and substituting a try date into it has
    ''' no effect.
    ''' </summary>
    Public Const CPOF_Update_NoBack_Message = "Kunde $KUNDENDATEN$ ID $IDKey$ Update $UPDATEDATE$ Try nicht vorhanden"
    ''' <summary>
    ''' A relative name. File APIs given it resolve it against the process's current directory.
    ''' </summary>
    Public Const CCOF_UpdateTempName = "temp.txt"
    ''' <summary>
    ''' Local file-name templates, each stamped through $DATETIME$. The Info variant is an .ini
    ''' file, so it can be read and written with the profile functions, using the section and key
    ''' names declared further down.
    ''' </summary>
    Public Const CPOF_Action_FN As String = "LastActionUpdate_$DATETIME$.txt"
    Public Const CPOF_Error_FN As String = "LastErrorUpdate_$DATETIME$.txt"
    Public Const CPOF_Info_FN As String = "LastInfoUpdate_$DATETIME$.ini"
    ''' <summary>
    ''' The same Service.compcrypt file, reached by ftp here and by http in the next constant. The
    ''' ftp form carries a deeper folder prefix than the http form.
    ''' </summary>
    Public Const CPON_Service_FPN As String = "ftp://www.vendor.example/VendorRoot/JuMaSXP/UpdateAll/RelatingClients/Service.compcrypt"
    Public Const CCON_Service_FPN As String = "http://jumasupdate.vendor.example/RelatingClients/Service.compcrypt"
    ''' <summary>
    ''' $KUNDE$ selects a per-client folder. A KUNDE of 1234 gives a path ending in
    ''' /1234/LastActionUpdate.compcrypt. The three constants share the same folder and differ only
    ''' in the file name.
    ''' </summary>
    Public Const CPON_KundenLastAction_FPN As String = "ftp://www.vendor.example/VendorRoot/JuMaSXP/UpdateAll/RelatingClients/$KUNDE$/LastActionUpdate.compcrypt"
    Public Const CPON_KundenLastError_FPN As String = "ftp://www.vendor.example/VendorRoot/JuMaSXP/UpdateAll/RelatingClients/$KUNDE$/LastErrorUpdate.compcrypt"
    Public Const CPON_KundenInfo_FPN As String = "ftp://www.vendor.example/VendorRoot/JuMaSXP/UpdateAll/RelatingClients/$KUNDE$/Info.compcrypt"
    ''' <summary>
    ''' A bare file name with no folder, so the location it is joined to decides which file is used.
    ''' The per-slot array VCOF_Net_Update_IniFile_PathName holds full paths.
    ''' </summary>
    Public Const CCOF_Update_IniFile_FN = "AlreTixKundenUpdateAll.ini"
    ''' <summary>
    ''' The _WR_ entries are ftp addresses and the _RD_ entries are http addresses for the same
    ''' three per-client files. These ftp forms start at the server root, unlike the CPON forms
    ''' above, so the two ftp sets cannot be swapped.
    ''' </summary>
    Public Const CCON_KundenInfo_WR_FPN As String = "ftp://www.vendor.example/RelatingClients/$KUNDE$/Info.compcrypt"
    Public Const CCON_KundenLastAction_WR_FPN As String = "ftp://www.vendor.example/RelatingClients/$KUNDE$/LastActionUpdate.compcrypt"
    Public Const CCON_KundenLastError_WR_FPN As String = "ftp://www.vendor.example/RelatingClients/$KUNDE$/LastErrorUpdate.compcrypt"
    Public Const CCON_KundenInfo_RD_FPN As String = "http://jumasupdate.vendor.example/RelatingClients/$KUNDE$/Info.compcrypt"
    Public Const CCON_KundenLastAction_RD_FPN As String = "http://jumasupdate.vendor.example/RelatingClients/$KUNDE$/LastActionUpdate.compcrypt"
    Public Const CCON_KundenLastError_RD_FPN As String = "http://jumasupdate.vendor.example/RelatingClients/$KUNDE$/LastErrorUpdate.compcrypt"
    ''' <summary>
    ''' Keys in the System section come in Try/Positiv pairs for Update, SicherungNacht and
    ''' SicherungMittag. Kundennummer also belongs to this group.
    ''' </summary>
    Public Const CAOF_LastInfoUpdate_Ini_SectionName_System As String = "System"
    Public Const CAOF_LastInfoUpdate_Ini_KeyName_Try As String = "LastTryUpdate"
    Public Const CAOF_LastInfoSicherungNacht_Ini_KeyName_Try As String = "LastTrySicherungNacht"
    Public Const CAOF_LastInfoSicherungMittag_Ini_KeyName_Try As String = "LastTrySicherungMittag"
    Public Const CAOF_LastInfoUpdate_Ini_KeyName_LastPositivUpdate As String = "LastPositivUpdate"
    Public Const CAOF_LastInfoUpdate_Ini_KeyName_LastPositivSicherungNacht As String = "LastPositivSicherungNacht"
    Public Const CAOF_LastInfoUpdate_Ini_KeyName_LastPositivSicherungMittag As String = "LastPositivSicherungMittag"
    Public Const CAOF_LastInfoUpdate_Ini_KeyName_Kundennummer As String = "Kundennummer"

    ''' <summary>
    ''' Further key names. Only System, Global and Arbeitsplatz are declared as section names, so
    ''' the section these keys go under is chosen by the code that writes them.
    ''' </summary>
    Public Const CAOF_LastInfoUpdate_Ini_KeyName_FileSERVER As String = "File-SERVER"
    Public Const CAOF_LastInfoUpdate_Ini_KeyName_Database As String = "Database"
    Public Const CAOF_LastInfoUpdate_Ini_KeyName_Vorlagen As String = "Vorlagen"
    Public Const CAOF_LastInfoUpdate_Ini_KeyName_Datenbanken As String = "Datenbanken"
    Public Const CAOF_LastInfoUpdate_Ini_KeyName_Standardtexte As String = "Standardtexte"
    Public Const CAOF_LastInfoUpdate_Ini_KeyName_FileDSN As String = "FileDSN"
    Public Const CAOF_LastInfoUpdate_Ini_KeyName_PfadDefinition As String = "PfadDefinition"
    ''' <summary>
    ''' The Global section and its key names.
    ''' </summary>
    Public Const CAOF_LastInfoUpdate_Ini_SectionName_Global As String = "Global"
    Public Const CAOF_LastInfoUpdate_Ini_KeyName_Argument As String = "Argument"
    Public Const CAOF_LastInfoUpdate_Ini_KeyName_MAC As String = "MAC"
    Public Const CAOF_LastInfoUpdate_Ini_KeyName_SQLSERVERName As String = "SQL-SERVER-Name"
    Public Const CAOF_LastInfoUpdate_Ini_KeyName_SQLSERVERIP As String = "SQL-SERVER-IP"
    Public Const CAOF_LastInfoUpdate_Ini_KeyName_SQLVersion As String = "SQLVersion"
    Public Const CAOF_LastInfoUpdate_Ini_KeyName_OS As String = "OS"
    Public Const CAOF_LastInfoUpdate_Ini_KeyName_Is64Bit As String = "Is64Bit"
    ''' <summary>
    ''' PC and USER appear twice with identical text, once for the server update and once for the
    ''' Arbeitsplatz section. Ini keys are scoped by section, so the same key text in two sections
    ''' does not collide.
    ''' </summary>
    Public Const CAOF_LastInfoUpdate_Ini_KeyName_ServerUpdate_PC As String = "PC"
    Public Const CAOF_LastInfoUpdate_Ini_KeyName_ServerUpdate_USER As String = "USER"
    Public Const CAOF_LastInfoUpdate_Ini_SectionName_Arbeitsplatz As String = "Arbeitsplatz"
    Public Const CAOF_LastInfoUpdate_Ini_KeyName_APUpdate_PC As String = "PC"
    Public Const CAOF_LastInfoUpdate_Ini_KeyName_APUpdate_USER As String = "USER"

    ''' <summary>
    ''' These folder forms end in a backslash. Plain concatenation with a relative entry of
    ''' VPOF_AllVorlagen_REl_FPN, such as Notariat\Massenbuch.dot, therefore gives a full path
    ''' without a doubled or missing separator.
    ''' </summary>
    Public Const CPOF_Vorlagen_Base_FP As String = "\\192.168.1.10\Develop\Develop_AlreTix\DefaultSystem\"
    Public Const CPOF_Vorlagen_FP As String = "\\192.168.1.10\Develop\Develop_AlreTix\DefaultSystem\Vorlagen\"
    ''' <summary>
    ''' Local list, negative list in a NegativListe subfolder, and a further list file. The same
    ''' layout of list plus NegativListe repeats for the other object kinds below.
    ''' </summary>
    Public Const CPOF_AllVorlagen_FPN As String = "\\192.168.1.10\Develop\Develop_AlreTix\Update\Current\StdVorlagen\AllVorlagen.txt"
    Public Const CPOF_AllVorlagen_Negativ_FPN As String = "\\192.168.1.10\Develop\Develop_AlreTix\Update\Current\StdVorlagen\NegativListe\AllVorlagenNegativListe.txt"
    Public Const CPOF_AllVorlagenListe_FPN As String = "\\192.168.1.10\Develop\Develop_AlreTix\Update\Current\StdVorlagen\StdVorlagenListe.txt"
    ''' <summary>
    ''' Remote copy of the local AllVorlagen.txt. Here .txt is replaced by .compcrypt, whereas the
    ''' program file lists append the suffix (FileListe.txt becomes FileListe.txt.compcrypt).
    ''' Neither rule can be applied blindly across all groups.
    ''' </summary>
    Public Const CPON_AllVorlagen_FPN As String = "ftp://www.vendor.example/VendorRoot/JuMaSXP/UpdateAll/RelatingDB/AllVorlagen.compcrypt"
    Public Const CCON_AllVorlagen_FPN As String = "http://jumasupdate.vendor.example/RelatingDB/AllVorlagen.compcrypt"
    ''' <summary>
    ''' Has the same text as CPOF_Vorlagen_Base_FP, so both names point to one base folder.
    ''' </summary>
    Public Const CPOF_StadaTexte_Base_FP As String = "\\192.168.1.10\Develop\Develop_AlreTix\DefaultSystem\"
    Public Const CPOF_StadaTexte_FP As String = "\\192.168.1.10\Develop\Develop_AlreTix\DefaultSystem\Standardtexte\"

    ''' <summary>
    ''' Standard-text group: local list, negative list, name list, then the ftp and http remote
    ''' forms of the list.
    ''' </summary>
    Public Const CPOF_AllTexte_FPN As String = "\\192.168.1.10\Develop\Develop_AlreTix\Update\Current\StdTexte\AllTexte.txt"
    Public Const CPOF_AllTexte_NegativListe_FPN As String = "\\192.168.1.10\Develop\Develop_AlreTix\Update\Current\StdTexte\NegativListe\AllTexteNegativListe.txt"
    Public Const CPOF_StdTextListe_FPN As String = "\\192.168.1.10\Develop\Develop_AlreTix\Update\Current\StdTexte\StdTextListe.txt"
    Public Const CPON_AllTexte_FPN As String = "ftp://www.vendor.example/VendorRoot/JuMaSXP/UpdateAll/RelatingDB/AllTexte.compcrypt"
    Public Const CCON_AllTexte_FPN As String = "http://jumasupdate.vendor.example/RelatingDB/AllTexte.compcrypt"

    ''' <summary>
    ''' From here on, each database object kind gets a local All list, usually a NegativListe
    ''' counterpart, an ftp form and an http form. Single-object templates are added where a kind
    ''' exports individual files.
    ''' </summary>
    Public Const CPOF_AllDB_FPN As String = "\\192.168.1.10\Develop\Develop_AlreTix\Update\Current\ALLDB\AllDB.txt"
    Public Const CPOF_AllDB_NegativListe_FPN As String = "\\192.168.1.10\Develop\Develop_AlreTix\Update\Current\ALLDB\NegativListe\AllDBNegativListe.txt"
    Public Const CPON_AllDB_FPN As String = "ftp://www.vendor.example/VendorRoot/JuMaSXP/UpdateAll/RelatingDB/AllDB.compcrypt"
    Public Const CCON_AllDB_FPN As String = "http://jumasupdate.vendor.example/RelatingDB/AllDB.compcrypt"
    ''' <summary>
    ''' Per-object file template. With NAME set to SP_AK01_Test, the file name becomes SP_AK01_Test_
    ''' followed by the timestamp text and .txt. The folder matches the folder of the AllStoredProcs
    ''' list.
    ''' </summary>
    Public Const CPOF_SingleStoredProc_FPN As String = "\\192.168.1.10\Develop\Develop_AlreTix\Update\Current\StoredProcs\$NAME$_$DATETIME$.txt"
    Public Const CPOF_AllStoredProcs_FPN As String = "\\192.168.1.10\Develop\Develop_AlreTix\Update\Current\StoredProcs\AllStoredProcs.txt"
    Public Const CPOF_AllStoredProcs_NegativListeFPN As String = "\\192.168.1.10\Develop\Develop_AlreTix\Update\Current\StoredProcs\NegativListe\AllStoredProcsNegativListe.txt"
    Public Const CPON_AllStoredProcs_FPN As String = "ftp://www.vendor.example/VendorRoot/JuMaSXP/UpdateAll/RelatingDB/AllStoredProcs.compcrypt"
    Public Const CCON_AllStoredProcs_FPN As String = "http://jumasupdate.vendor.example/RelatingDB/AllStoredProcs.compcrypt"
    Public Const CPOF_SingleFunction_FPN As String = "\\192.168.1.10\Develop\Develop_AlreTix\Update\Current\Functions\$NAME$_$DATETIME$.txt"
    Public Const CPOF_AllFunctions_FPN As String = "\\192.168.1.10\Develop\Develop_AlreTix\Update\Current\Functions\AllFunctions.txt"
    Public Const CPOF_AllFunctions_NegativListe_FPN As String = "\\192.168.1.10\Develop\Develop_AlreTix\Update\Current\Functions\NegativListe\AllFunctionsNegativListe.txt"
    Public Const CPON_AllFunctions_FPN As String = "ftp://www.vendor.example/VendorRoot/JuMaSXP/UpdateAll/RelatingDB/AllFunctions.compcrypt"
    Public Const CCON_AllFunctions_FPN As String = "http://jumasupdate.vendor.example/RelatingDB/AllFunctions.compcrypt"
    Public Const CPOF_SingleTrigger_FPN As String = "\\192.168.1.10\Develop\Develop_AlreTix\Update\Current\Trigger\$NAME$_$DATETIME$.txt"
    Public Const CPOF_AllTrigger_FPN As String = "\\192.168.1.10\Develop\Develop_AlreTix\Update\Current\Trigger\AllTrigger.txt"
    Public Const CPOF_AllTrigger_NegativListe_FPN As String = "\\192.168.1.10\Develop\Develop_AlreTix\Update\Current\Trigger\NegativListe\AllTriggerNegativListe.txt"
    ''' <summary>
    ''' Unlike stored procs and functions, the trigger remote file is named Trigger.compcrypt rather
    ''' than AllTrigger.compcrypt, and it sits in a different remote folder. The remote name cannot
    ''' be derived from the local one by swapping the extension. Data and TCI follow the same rule.
    ''' </summary>
    Public Const CPON_AllTrigger_FPN As String = "ftp://www.vendor.example/VendorRoot/JuMaSXP/UpdateAll/RelatingTable/Trigger.compcrypt"
    Public Const CCON_AllTrigger_FPN As String = "http://jumasupdate.vendor.example/RelatingTable/Trigger.compcrypt"
    ''' <summary>
    ''' The Data group declares no negative-list constant, unlike the other object kinds.
    ''' </summary>
    Public Const CPOF_SingleData_FPN As String = "\\192.168.1.10\Develop\Develop_AlreTix\Update\Current\Data\$NAME$_$DATETIME$.txt"
    Public Const CPOF_AllData_FPN As String = "\\192.168.1.10\Develop\Develop_AlreTix\Update\Current\Data\AllData.txt"
    Public Const CPON_AllData_FPN As String = "ftp://www.vendor.example/VendorRoot/JuMaSXP/UpdateAll/RelatingTable/Data.compcrypt"
    Public Const CCON_AllData_FPN As String = "http://jumasupdate.vendor.example/RelatingTable/Data.compcrypt"
    Public Const CPOF_SingleTCI_FPN As String = "\\192.168.1.10\Develop\Develop_AlreTix\Update\Current\TCI\$NAME$_$DATETIME$.txt"
    Public Const CPOF_AllTCI_FPN As String = "\\192.168.1.10\Develop\Develop_AlreTix\Update\Current\TCI\AllTCI.txt"
    Public Const CPOF_AllTCI_NegativListe_FPN As String = "\\192.168.1.10\Develop\Develop_AlreTix\Update\Current\TCI\NegativListe\AllTCINegativListe.txt"
    Public Const CPON_AllTCI_FPN As String = "ftp://www.vendor.example/VendorRoot/JuMaSXP/UpdateAll/RelatingTable/TCI.compcrypt"
    Public Const CCON_AllTCI_FPN As String = "http://jumasupdate.vendor.example/RelatingTable/TCI.compcrypt"
    Public Const CPOF_SingleView_FPN As String = "\\192.168.1.10\Develop\Develop_AlreTix\Update\Current\Views\$NAME$_$DATETIME$.txt"
    Public Const CPOF_AllViews_FPN As String = "\\192.168.1.10\Develop\Develop_AlreTix\Update\Current\Views\AllViews.txt"
    Public Const CPOF_AllViews_NegativListe_FPN As String = "\\192.168.1.10\Develop\Develop_AlreTix\Update\Current\Views\NegativListe\AllViewsNegativListe.txt"
    Public Const CPON_AllViews_FPN As String = "ftp://www.vendor.example/VendorRoot/JuMaSXP/UpdateAll/RelatingDB/AllViews.compcrypt"
    Public Const CCON_AllViews_FPN As String = "http://jumasupdate.vendor.example/RelatingDB/AllViews.compcrypt"
    Public Const CAON_CryptPW As String = "<CRYPT_PASSWORD>"
    ''' <summary>
    ''' Relative paths. They resolve against the current directory of the process, not against the
    ''' program folder.
    ''' </summary>
    Public Const CAON_TempCryptComp_Rel_FPN As String = "TempPath\CryptCompDatei"
    Public Const CCOF_TempComp_Rel_FPN As String = "TempPath\CompDatei"
    Public Const CPON_User As String = "<PROVIDER_FTP_USER>"
    Public Const CPON_PW As String = "<PROVIDER_FTP_PASSWORD>"
    Public Const CCON_User As String = "<CLIENT_USER>"
    Public Const CCON_PW As String = "<CLIENT_PASSWORD>"
    Public Const CPON_http_Base_FP As String = "http://www.vendor.example/"
    Public Const CPON_ftp_Base_FP As String = "ftp://www.vendor.example/VendorRoot/"
    ''' <summary>
    ''' Fixed names with no $DATETIME$ token, unlike the single-object templates. Each use of one of
    ''' these names therefore refers to the same file.
    ''' </summary>
    Public Const CCOF_Download_CryptComp_PathName As String = "AlreTix_Datei.CryptComp"
    Public Const CCOF_Download_Comp_PathName As String = "AlreTix_Datei.Comp"
    Public Const CCOF_Download_Txt_PathName As String = "AlreTix_Datei.Txt"
    Public Const CAOF_CurrentUserId1 As String = "SuperVisorProvider"
    Public Const CAOF_CurrentUserPW1 As String = "<SUPERVISOR_PASSWORD>"
    ''' <summary>
    ''' A plain folder name with no separators, to be appended below a standard-text directory.
    ''' VCOF_NET_StadaTextsDirectoriesKanzleiBehandelt at the end of the module holds the per-slot
    ''' results.
    ''' </summary>
    Public Const CCOF_NET_StadaTextsDirectoriesKanzleiBehandeltRel As String = "DurchKanzleiBehandelteTexte"
    ''' <summary>
    ''' Not initialised, so it is Nothing until assigned. The VCOF_Current fields further down start
    ''' as String.Empty instead, so String.IsNullOrEmpty covers both starting states.
    ''' </summary>
    Public VCOF_NET_SteuerungenMax As String

    ''' <summary>
    ''' Each program folder holds a FileListe.txt. Its remote counterpart appends .compcrypt to that
    ''' name, as the CCON list constants show.
    ''' </summary>
    Public Const CPOF_AlreTixStartService_FP As String = "\\192.168.1.10\Develop\Develop_AlreTix\Update\Current\Progs\AlreTixStartService"
    Public Const CPOF_AlreTixStartServiceListe_FPN As String = "\\192.168.1.10\Develop\Develop_AlreTix\Update\Current\Progs\AlreTixStartService\FileListe.txt"
    Public Const CPON_AlreTixStartService_FP As String = "ftp://www.vendor.example/VendorRoot/JuMaSXP/UpdateAll/RelatingProgs/AlreTixStartService"
    Public Const CCON_AlreTixStartService_FP As String = "http://jumasupdate.vendor.example/RelatingProgs/AlreTixStartService"
    Public Const CCON_AlreTixStartServiceListe_FPN As String = "http://jumasupdate.vendor.example/RelatingProgs/AlreTixStartService/FileListe.txt.compcrypt"
    ''' <summary>
    ''' This folder lies under a different root and a build output folder, unlike the other program
    ''' folders, which all sit under the Progs folder of the current update.
    ''' </summary>
    Public Const CPOF_StandardTextPrepare_FP As String = "\\192.168.1.10\Develop\Develop_AlreTixNet\ProgExes\StandardTextPrepare\StandardTextPrepare\bin\Release"
    Public Const CPOF_StandardTextPrepareListe_FPN As String = "\\192.168.1.10\Develop\Develop_AlreTixNet\ProgExes\StandardTextPrepare\StandardTextPrepare\bin\Release\FileListe.txt"
    Public Const CPON_StandardTextPrepare_FP As String = "ftp://www.vendor.example/VendorRoot/JuMaSXP/UpdateAll/RelatingProgs/StandardTextPrepare"
    Public Const CCON_StandardTextPrepareListe_FPN As String = "http://jumasupdate.vendor.example/RelatingProgs/StandardTextPrepare/FileListe.txt.compcrypt"
    Public Const CCON_StandardTextPrepare_FP As String = "http://jumasupdate.vendor.example/RelatingProgs/StandardTextPrepare"
    Public Const CPOF_StartAlreTixKundenUpdateAll_FP As String = "\\192.168.1.10\Develop\Develop_AlreTix\Update\Current\Progs\ClientAllStartUpdate"
    Public Const CPOF_StartAlreTixKundenUpdateAllListe_FPN As String = "\\192.168.1.10\Develop\Develop_AlreTix\Update\Current\Progs\ClientAllStartUpdate\FileListe.txt"
    Public Const CPON_StartAlreTixKundenUpdateAll_FP As String = "ftp://www.vendor.example/VendorRoot/JuMaSXP/UpdateAll/RelatingProgs/StartGlobalUpdate"
    Public Const CCON_StartAlreTixKundenUpdateAllListe_FPN As String = "http://jumasupdate.vendor.example/RelatingProgs/StartGlobalUpdate/FileListe.txt.compcrypt"
    Public Const CCON_StartAlreTixKundenUpdateAll_FP As String = "http://jumasupdate.vendor.example/RelatingProgs/StartGlobalUpdate"
    ''' <summary>
    ''' The satellite resource assemblies live in culture subfolders: de-DE, fr, it and zh-CN.
    ''' </summary>
    Public Const CPOF_AlreTixKundenUpdateAll_FP As String = "\\192.168.1.10\Develop\Develop_AlreTix\Update\Current\Progs\ClientAllUpdate"
    Public Const CPOF_AlreTixKundenUpdateAllde_FPN As String = "\\192.168.1.10\Develop\Develop_AlreTix\Update\Current\Progs\ClientAllUpdate\de-DE\Microsoft.Win32.TaskScheduler.resources.dll"
    Public Const CPOF_AlreTixKundenUpdateAllfr_FPN As String = "\\192.168.1.10\Develop\Develop_AlreTix\Update\Current\Progs\ClientAllUpdate\fr\Microsoft.Win32.TaskScheduler.resources.dll"
    Public Const CPOF_AlreTixKundenUpdateAllit_FPN As String = "\\192.168.1.10\Develop\Develop_AlreTix\Update\Current\Progs\ClientAllUpdate\it\Microsoft.Win32.TaskScheduler.resources.dll"
    Public Const CPOF_AlreTixKundenUpdateAllzh_FPN As String = "\\192.168.1.10\Develop\Develop_AlreTix\Update\Current\Progs\ClientAllUpdate\zh-CN\Microsoft.Win32.TaskScheduler.resources.dll"
    Public Const CPOF_AlreTixKundenUpdateAllListe_FPN As String = "\\192.168.1.10\Develop\Develop_AlreTix\Update\Current\Progs\ClientAllUpdate\FileListe.txt"
    Public Const CPON_AlreTixKundenUpdateAll_FP As String = "ftp://www.vendor.example/VendorRoot/JuMaSXP/UpdateAll/RelatingProgs/GlobalUpdate"
    ''' <summary>
    ''' Remote names flatten the culture folder into a name prefix. The local
    ''' de-DE\Microsoft.Win32.TaskScheduler.resources.dll becomes
    ''' deMicrosoft.Win32.TaskScheduler.resources.dll.compcrypt, with only "de" kept from de-DE
    ''' (likewise "zh" from zh-CN) and no separator before the file name.
    ''' </summary>
    Public Const CPON_AlreTixKundenUpdateAllde_FPN As String = "ftp://www.vendor.example/VendorRoot/JuMaSXP/UpdateAll/RelatingProgs/GlobalUpdate/deMicrosoft.Win32.TaskScheduler.resources.dll.compcrypt"
    Public Const CPON_AlreTixKundenUpdateAllfr_FPN As String = "ftp://www.vendor.example/VendorRoot/JuMaSXP/UpdateAll/RelatingProgs/GlobalUpdate/frMicrosoft.Win32.TaskScheduler.resources.dll.compcrypt"
    Public Const CPON_AlreTixKundenUpdateAllit_FPN As String = "ftp://www.vendor.example/VendorRoot/JuMaSXP/UpdateAll/RelatingProgs/GlobalUpdate/itMicrosoft.Win32.TaskScheduler.resources.dll.compcrypt"
    Public Const CPON_AlreTixKundenUpdateAllzh_FPN As String = "ftp://www.vendor.example/VendorRoot/JuMaSXP/UpdateAll/RelatingProgs/GlobalUpdate/zhMicrosoft.Win32.TaskScheduler.resources.dll.compcrypt"
    Public Const CCON_AlreTixKundenUpdateAllListe_FPN As String = "http://jumasupdate.vendor.example/RelatingProgs/GlobalUpdate/FileListe.txt.compcrypt"
    Public Const CCON_AlreTixKundenUpdateAll_FP As String = "http://jumasupdate.vendor.example/RelatingProgs/GlobalUpdate"
    ''' <summary>
    ''' The _FN, _FPN and _FP constants of one group satisfy FPN = FP &amp; "\" &amp; FN, so
    ''' changing any one of them means changing the other two.
    ''' </summary>
    Public Const CPOF_JuMaSAPINstallListe_FN As String = "FileListeInstall.txt"
    Public Const CPOF_JuMaSAPINstallListe_FPN As String = "\\192.168.1.10\Develop\Develop_AlreTix\Update\Current\Progs\APUpdateInstall\Install\FileListeInstall.txt"
    Public Const CPOF_JuMaSAPINstall_FP As String = "\\192.168.1.10\Develop\Develop_AlreTix\Update\Current\Progs\APUpdateInstall\Install"
    ''' <summary>
    ''' Remote list names here end in .compCrypt with a capital C, while the program groups above
    ''' use .compcrypt. The text is used exactly as written.
    ''' </summary>
    Public Const CPON_AlreTixApInstallListe_FPN As String = "ftp://www.vendor.example/VendorRoot/JuMaSXP/UpdateAll/RelatingProgs/AP/Install/FileListeInstall.txt.compCrypt"
    Public Const CPON_AlreTixApInstall_FP As String = "ftp://www.vendor.example/VendorRoot/JuMaSXP/UpdateAll/RelatingProgs/AP/Install"
    Public Const CCON_JuMaSAPInstall_FP As String = "http://jumasupdate.vendor.example/RelatingProgs/AP/Install"
    Public Const CCON_JuMaSAPInstallAllListe_FPN As String = "http://jumasupdate.vendor.example/RelatingProgs/AP/Install/FileListeInstall.txt.compCrypt"


    ''' <summary>
    ''' Same FN/FPN/FP triple layout as the install list above, with matching ftp and http folder
    ''' and list constants.
    ''' </summary>
    Public Const CPOF_AlreTixBeaServerListe_FN As String = "FileListeBeaServerForUpdate.txt"
    Public Const CPOF_AlreTixBeaServerListe_FPN As String = "\\192.168.1.10\Develop\Develop_AlreTix\Update\Current\Progs\BeaServer\FileListeBeaServerForUpdate.txt"
    Public Const CPOF_AlreTixBeaServerListe_FP As String = "\\192.168.1.10\Develop\Develop_AlreTix\Update\Current\Progs\BeaServer"
    Public Const CPON_AlreTixBeaServerListe_FPN As String = "ftp://www.vendor.example/VendorRoot/JuMaSXP/UpdateAll/RelatingProgs/BeaServer/FileListeBeaServerForUpdate.txt.compCrypt"
    Public Const CPON_AlreTixBeaServerListe_FP As String = "ftp://www.vendor.example/VendorRoot/JuMaSXP/UpdateAll/RelatingProgs/BeaServer"
    Public Const CCON_AlreTixBeaServerAllListe_FPN As String = "http://jumasupdate.vendor.example/RelatingProgs/BeaServer/FileListeBeaServerForUpdate.txt.compCrypt"
    Public Const CCON_AlreTixBeaServerListe_FP As String = "http://jumasupdate.vendor.example/RelatingProgs/BeaServer"

    ''' <summary>
    ''' The remote start list (CPON_AlreTixApStartListe_FPN) is named FileListeStart.txt, not this
    ''' name, so it cannot be built from this constant.
    ''' </summary>
    Public Const CPOF_JuMaSAPStartListe_FN As String = "FileListeAlreTixNetStart.txt"
    Public Const CPOF_JuMaSAPStartListe_FPN As String = "\\192.168.1.10\Develop\Develop_AlreTix\Update\Current\Progs\APUpdateInstall\StartAp\FileListeAlreTixNetStart.txt"
    Public Const CPOF_JuMaSAPStart_FP As String = "\\192.168.1.10\Develop\Develop_AlreTix\Update\Current\Progs\APUpdateInstall\StartAp"
    ''' <summary>
    ''' Same triple layout for the update list. Its remote list keeps the local file name and
    ''' appends the suffix.
    ''' </summary>
    Public Const CPOF_JuMaSAPUpdateListe_FN As String = "FileListeAndOrderUpdate.txt"
    Public Const CPOF_JuMaSAPUpdateListe_FPN As String = "\\192.168.1.10\Develop\Develop_AlreTix\Update\Current\Progs\APUpdateInstall\Update\FileListeAndOrderUpdate.txt"
    Public Const CPOF_JuMaSAPUpdate_FP As String = "\\192.168.1.10\Develop\Develop_AlreTix\Update\Current\Progs\APUpdateInstall\Update"
    Public Const CPON_AlreTixApUpdateListe_FPN As String = "ftp://www.vendor.example/VendorRoot/JuMaSXP/UpdateAll/RelatingProgs/AP/Update/FileListeAndOrderUpdate.txt.compCrypt"
    Public Const CPON_AlreTixApStartListe_FPN As String = "ftp://www.vendor.example/VendorRoot/JuMaSXP/UpdateAll/RelatingProgs/AP/Start/FileListeStart.txt.compCrypt"
    Public Const CPON_AlreTixApUpdate_FP As String = "ftp://www.vendor.example/VendorRoot/JuMaSXP/UpdateAll/RelatingProgs/AP/Update"
    Public Const CPON_AlreTixApStart_FP As String = "ftp://www.vendor.example/VendorRoot/JuMaSXP/UpdateAll/RelatingProgs/AP/Start"
    Public Const CCON_JuMaSAPUpdate_FP As String = "http://jumasupdate.vendor.example/RelatingProgs/AP/Update"
    Public Const CCON_JuMaSAPStart_FP As String = "http://jumasupdate.vendor.example/RelatingProgs/AP/Start"
    Public Const CCON_JuMaSAPUpdateAllListe_FPN As String = "http://jumasupdate.vendor.example/RelatingProgs/AP/Update/FileListeAndOrderUpdate.txt.compCrypt"
    Public Const CCON_JuMaSAPStartAllListe_FPN As String = "http://jumasupdate.vendor.example/RelatingProgs/AP/Start/FileListeStart.txt.compCrypt"

    ''' <summary>
    ''' Per-name template, stamped with the same $NAME$ and $DATETIME$ tokens as the single-object
    ''' templates above.
    ''' </summary>
    Public Const CGL_Provider_SingleAP_OffLine_Path As String = "\\192.168.1.10\Develop\Develop_AlreTix\Update\Current\AP\$NAME$_$DATETIME$.txt"

    ''' <summary>
    ''' The share path points to a plain .msi file, while the online forms point to .msi.compcrypt
    ''' files.
    ''' </summary>
    Public Const CGL_Provider_AllStartUpdate_OffLine_PathName As String = "\\192.168.1.10\Develop\Develop_AlreTix\Update\Current\Progs\ClientAllStartUpdate\StartAlreTixUpdateAllSetup.msi"
    Public Const CGL_Provider_AllStartUpdateListe_OffLine_PathName As String = "\\192.168.1.10\Develop\Develop_AlreTix\Update\Current\Progs\ClientAllStartUpdate\FileListe.txt"
    Public Const CGL_Provider_APUpdate_OnLine_PathName As String = "ftp://www.vendor.example/VendorRoot/JuMaSXP/UpdateAll/RelatingProgs/AP/AlreTixUpdateApSetup.msi.compcrypt"
    Public Const CGL_Provider_AllUpdate_OnLine_PathName As String = "ftp://www.vendor.example/VendorRoot/JuMaSXP/UpdateAll/RelatingProgs/GlobalUpdate/AlreTixUpdateAllSetup.msi.compcrypt"
    Public Const CGL_Provider_AllStartUpdate_OnLine_PathName As String = "ftp://www.vendor.example/VendorRoot/JuMaSXP/UpdateAll/RelatingProgs/StartGlobalUpdate/AlreTixStartUpdateAllSetup.msi.compcrypt"
    Public Const CGL_Client_APUpdate_OnLine_PathName As String = "http://jumasupdate.vendor.example/RelatingProgs/AP/AlreTixUpdateApSetup.msi.compcrypt"
    Public Const CGL_Client_AllUpdate_OnLine_PathName As String = "http://jumasupdate.vendor.example/RelatingProgs/GlobalUpdate/AlreTixUpdateAllSetup.msi.compcrypt"
    Public Const CGL_Client_AllStartUpdate_OnLine_PathName As String = "http://jumasupdate.vendor.example/RelatingProgs/StartGlobalUpdate/AlreTixStartUpdateAllSetup.msi.compcrypt"
    ''' <summary>
    ''' Several CGL constants repeat the exact text of CCON or CPOF constants above (the
    ''' start-service folder and list, and the start-update folder and list). Changing one copy
    ''' without the other makes two names that now share a location diverge.
    ''' </summary>
    Public Const CGL_Client_AlreTixStartService_OnLine_Path As String = "http://jumasupdate.vendor.example/RelatingProgs/AlreTixStartService"
    Public Const CGL_Client_AlreTixStartServiceListe_OnLine_PathName As String = "http://jumasupdate.vendor.example/RelatingProgs/AlreTixStartService/FileListe.txt.compcrypt"
    Public Const CGL_Client_StartAlreTixKundenUpdateAllListe_OnLine_PathName As String = "http://jumasupdate.vendor.example/RelatingProgs/StartGlobalUpdate/FileListe.txt.compcrypt"
    Public Const CGL_Client_StartAlreTixKundenUpdateAll_OnLine_Path As String = "http://jumasupdate.vendor.example/RelatingProgs/StartGlobalUpdate"


    ''' <summary>
    ''' Host, catalog and server name for one fixed database server. The host is the same as in
    ''' every CPOF share path.
    ''' </summary>
    Public Const CGL_IP1_Provider As String = "192.168.1.10"
    Public Const CGL_CatalogName1_Provider As String = "JUMASXP_Work"
    Public Const CGL_ServerName1_Provider As String = "ServerMain01"

    ''' <summary>
    ''' ANSI profile read. lpReturnedString must be a string already filled to nSize characters,
    ''' because the function writes into that buffer. The return value is the number of characters
    ''' copied, not counting the terminating null. For example, with 255 spaces, nSize 255 and a
    ''' stored value of abc, it returns 3 and only the first three characters are meaningful. A
    ''' missing key yields lpDefault.
    ''' </summary>
    Public Declare Function GetPrivateProfileString Lib "kernel32" Alias "GetPrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedString As String, ByVal nSize As Integer, ByVal lpFileName As String) As Integer
    ''' <summary>
    ''' ANSI profile write. Passing Nothing as lpString deletes the key, and passing Nothing as
    ''' lpKeyName deletes the whole section. A missing file or section is created on write.
    ''' </summary>
    Public Declare Function WritePrivateProfileString Lib "kernel32" Alias "WritePrivateProfileStringA" (<Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.LPStr)> ByVal lpApplicationName As String, <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.LPStr)> ByVal lpKeyName As String, <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.LPStr)> ByVal lpString As String, <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.LPStr)> ByVal lpFileName As String) As Long
    ''' <summary>
    ''' Resolves a mapped drive such as Z: to its remote share name. cbRemoteName is passed in as
    ''' the buffer size and is updated, which is why it is ByRef. A return of 0 means success; a
    ''' buffer that is too small returns an error with cbRemoteName set to the size required.
    ''' </summary>
    Public Declare Function WNetGetConnection Lib "mpr.dll" Alias "WNetGetConnectionA" (ByVal lpszLocalName As String, ByVal lpszRemoteName As String, ByRef cbRemoteName As Integer) As Integer
    ''' <summary>
    ''' Paired path (FPN) and version (AV) values for the current update programs. They start as
    ''' String.Empty, so a caller can test for an unset value without a null check.
    ''' </summary>
    Public VCOF_CurrentUpdateAll_FPN As String = String.Empty
    Public VCOF_CurrentUpdateAll_AV As String = String.Empty

    Public VCOF_CurrentStartUpdateAll_FPN As String = String.Empty
    Public VCOF_CurrentStartUpdateAll_AV As String = String.Empty

    Public VCOF_CurrentStartJuMaSXP_FPN As String = String.Empty
    Public VCOF_CurrentStartJuMaSXP_AV As String = String.Empty

    ''' <summary>
    ''' Starts as an empty string until assigned elsewhere.
    ''' </summary>
    Public GC_Current_SGUpdate_Assembly_Version As String =
        ""
    Public GC_Current_SGUpdate_ProgrammPathName As String =
        ""
    ''' <summary>
    ''' Template paths relative to the Vorlagen folder, with folder and file joined by a backslash.
    ''' Extension case varies (.DOT, .Dot, .dot); Windows file lookup ignores case.
    ''' </summary>
    Public VPOF_AllVorlagen_REl_FPN() As String = {
                                  "Anlage MB Automatisiert\Anlage Mahnbescheid automatisch.DOT",
                                  "Anlage MB Automatisiert\Mahnbescheid_Auto.Dot",
                                  "Anlage MB Automatisiert\Mahnbescheid_Auto.Dot",
                                  "Anlage MB Konventionell\Anlage Mahnbescheid konventionell.dot",
                                  "Ausdruck\Aktenstatistik.Dot",
                                  "Ausdruck\Aktenstatistik3.Dot",
                                  "Ausdruck\Druck_Buchungen1.Dot",
                                  "Ausdruck\Druck_Tabellen1.dot",
                                  "DeckblattEmail\ZZ_Default_eMail.dot",
                                  "DeckblattUrkunde\ZZ_Default_Deckblatt_Urkunde.dot",
                                  "DeckblattUrkunde\Urkunde Notar RA Schlaufuchs.dot",
                                  "Finanzbuchhaltung\Druck_Buchungen1.Dot",
                                  "Finanzbuchhaltung\FibuBuchhaltungJahr_1Konto.Dot",
                                  "Finanzbuchhaltung\FibuBuchhaltungJahr_All.Dot",
                                  "Mahnbescheid automatisiert\Mahnbescheid_Auto.Dot",
                                  "Mahnbescheid konventionell\Mahnbescheid_Konv.dot",
                                  "Notariat\Bankenliste.dot",
                                  "Notariat\Bestandsverzeichnis.dot",
                                  "Notariat\Erbregister.dot",
                                  "Notariat\Jahresstatistik.dot",
                                  "Notariat\Massenbuch.dot",
                                  "Notariat\Massennamensverzeichnis.dot",
                                  "Notariat\Urkundennamensverzeichnis.dot",
                                  "Notariat\Urkundenrolle.dot",
                                  "Notariat\Urkundenrolle_Querformat.dot",
                                  "Notariat\Verwahrbuch.dot",
                                  "Original mit Kopf Aktenfrei\Original mit Kopf aktenfrei Muster.dot",
                                  "Original mit Kopf Einzelanwalt\1_Mustermann.dot",
                                  "Original mit Kopf Kanzlei\1_Mustermann.dot",
                                  "Original mit Kopf Kostenrechnung\1_Mustermann.dot",
                                  "Original mit Kopf Notar\1_Mustermann.dot",
                                  "Original neutral \Default_Intern.dot",
                                  "Original neutral \Fristen_Zettel.dot",
                                  "Original neutral \Nachnahme.dot",
                                  "Protokoll MB Automatisiert\Protokoll Mahnbescheid EDA.dot",
                                  "Original mit Kopf Kanzlei\zz_Default_Kopf_Kanzlei.dot",
                                  "Original mit Kopf Einzelanwalt\zz_Def_Anwalt.dot"}
    ''' <summary>
    ''' Standard-text folders relative to the StadaTexte folder, without file names or extensions.
    ''' Several entries contain umlauts, so the source file's encoding must preserve them for the
    ''' names to match the folders on disk.
    ''' </summary>
    Public VPOF_AllStadaTexte_REl_FPN() As String = {
                                  "Anw\Allgemeine Korrespondenz\Mandantenseite",
                                  "Anw\Allgemeine Korrespondenz\Gegenseite",
                                  "Anw\Allgemeine Korrespondenz\Rechtsschutz",
                                  "Anw\Allgemeine Korrespondenz\Sonstige",
                                  "Anw\Anmahnungen\Gegenseite",
                                  "Anw\Anmahnungen\Mandantenseite",
                                  "Anw\Anmahnungen\Rechtsschutz",
                                  "Anw\Anmahnungen\Sonstige",
                                  "Anw\Auskunft",
                                  "Anw\Intern",
                                  "Anw\Kosten",
                                  "Anw\Mahnwesen\Aussergerichtliches Mahnwesen",
                                  "Anw\Mahnwesen\Gerichtliches Mahnverfahren",
                                  "Anw\Mandanteninformation",
                                  "Anw\Rechtsgebiete\Allg. Zivilrecht\Aussergerichtlich",
                                  "Anw\Rechtsgebiete\Allg. Zivilrecht\Prozess I. Inst\Einstw. Verfügungen",
                                  "Anw\Rechtsgebiete\Allg. Zivilrecht\Prozess I. Inst\KFB und PKH",
                                  "Anw\Rechtsgebiete\Allg. Zivilrecht\Prozess I. Inst\Klagen",
                                  "Anw\Rechtsgebiete\Allg. Zivilrecht\Prozess I. Inst\Korresp. GE",
                                  "Anw\Rechtsgebiete\Allg. Zivilrecht\Prozess I. Inst\Korresp. MD",
                                  "Anw\Rechtsgebiete\Allg. Zivilrecht\Prozess I. Inst\Korresp. Sonstige",
                                  "Anw\Rechtsgebiete\Allg. Zivilrecht\Prozess I. Inst\Sonst. Schriftsätze",
                                  "Anw\Rechtsgebiete\Allg. Zivilrecht\Prozess II.u.III",
                                  "Anw\Rechtsgebiete\Arbeitsrecht\Aussergerichtlich",
                                  "Anw\Rechtsgebiete\Arbeitsrecht\Prozess I. Instanz",
                                  "Anw\Rechtsgebiete\Familienrecht\Aussergerichtlich\Folgesachen",
                                  "Anw\Rechtsgebiete\Familienrecht\Aussergerichtlich\Sonstiges",
                                  "Anw\Rechtsgebiete\Familienrecht\Prozess I. Instanz\Scheidung",
                                  "Anw\Rechtsgebiete\Familienrecht\Prozess I. Instanz\Sonstige",
                                  "Anw\Rechtsgebiete\Familienrecht\Prozess I. Instanz\Unterhalt",
                                  "Anw\Rechtsgebiete\Straf- und Bussgeldsachen\Owi_Bussgeld",
                                  "Anw\Rechtsgebiete\Straf- und Bussgeldsachen\Privat_Nebenklage",
                                  "Anw\Rechtsgebiete\Straf- und Bussgeldsachen\Strafverfahren",
                                  "Anw\Rechtsgebiete\Straf- und Bussgeldsachen\Strafvollzug",
                                  "Anw\Rechtsgebiete\Verkehrsrecht\Aussergerichtlich",
                                  "Anw\Rechtsgebiete\Verkehrsrecht\Prozess I. Instanz",
                                  "Anw\Vertraege und Vergleiche",
                                  "Anw\Zwangsvollstreckung\Anträge und Korresp",
                                  "Anw\Zwangsvollstreckung\Eid.Vers",
                                  "Anw\Zwangsvollstreckung\GV_Aufträge",
                                  "Anw\Zwangsvollstreckung\Pfüb",
                                  "Anw\Zwangsvollstreckung\Zahlungsverbot",
                                  "Anw\Zwangsvollstreckung\Zwangsversteigerung",
                                  "MusterUrkunden\1_Grundstückskauf",
                                  "MusterUrkunden\2_Wohnungseigentum",
                                  "MusterUrkunden\3_GmbH",
                                  "MusterUrkunden\4_Sonstiges Gesellschaftsrecht",
                                  "MusterUrkunden\5_Familienrecht",
                                  "MusterUrkunden\6_Erbrecht",
                                  "MusterUrkunden\7_Vollmachten und Genehmigungen",
                                  "MusterUrkunden\8_Sonstiges Schuldrecht",
                                  "MusterUrkunden\9_Diverses",
                                  "Not\Anmahnungen",
                                  "Not\Intern",
                                  "Not\Kosten",
                                  "Not\Nacharbeiten",
                                  "Textbausteine\Kanzleidaten",
                                  "Textbausteine\Kontodaten",
                                  "Textbausteine\Nebenanträge",
                                  "Textbausteine\Not_Urkunde",
                                  "Textbausteine\Rubrum\Bussgeld & Strafsache",
                                  "Textbausteine\Rubrum\Mahnwesen und Vollstreckung",
                                  "Textbausteine\Rubrum\Prozess",
                                  "Textbausteine\Rubrum\Vertraege",
                                  "Textbausteine\Sonstige",
                                  "TextbausteineKanzlei"}
    ''' <summary>
    ''' Read with the Visual Basic Like operator, # stands for one digit and * for any run of
    ''' characters. SP_AK12_Insert matches SP_AK##_*, but SP_AKx2_Insert does not. SP_OR11_* fixes
    ''' its digits, so SP_OR12_Insert matches no entry.
    ''' </summary>
    Public VPOF_StoredProcsLikeCompares() As String = {
                                            "SP_AK##_*",
                                            "SP_FB##_*",
                                            "SP_JM##_*",
                                            "SP_KA##_*",
                                            "SP_NO##_*",
                                            "SP_ST##_*",
                                            "SP_TF##_*",
                                            "SP_OR11_*",
                                            "SP_OR51_*"
                                            }
    ''' <summary>
    ''' These entries carry no wildcard. Names beginning with them also satisfy the positive pattern
    ''' SP_KA##_* above.
    ''' </summary>
    Public VPOF_StoredProcsLikeComparesNegativ() As String = {
                                    "SP_KA50_",
                                    "SP_KA27_"
                                    }
    ''' <summary>
    ''' Table-name counterpart of the stored-proc patterns, without the SP_ prefix. It adds OR80_*,
    ''' which the stored-proc list does not have.
    ''' </summary>
    Public VPOF_TableLikeCompares() As String = {
                                    "AK##_*",
                                    "FB##_*",
                                    "JM##_*",
                                    "KA##_*",
                                    "NO##_*",
                                    "ST##_*",
                                    "TF##_*",
                                    "OR11_*",
                                    "OR51_*",
                                    "OR80_*"
                                    }
    ''' <summary>
    ''' KA50_ and KA27_ have no wildcard, while OR20_* has one. KA50_ and KA27_ names also satisfy
    ''' KA##_* above.
    ''' </summary>
    Public VPOF_TableLikeComparesNegativOverride() As String = {
                                    "KA50_",
                                    "KA27_",
                                    "OR20_*"
                                    }
    ''' <summary>
    ''' Every array here is declared with upper bound 10, giving 11 slots with indexes 0 through 10.
    ''' Index 11 throws IndexOutOfRangeException. Elements are Nothing until assigned.
    ''' </summary>
    Public VCOF_NET_SteuerungenPathNames(10) As String
    Public VCOF_NET_SteuerungenDirectories(10) As String
    Public VCOF_NET_NetProgrammeDirectories(10) As String
    Public VCOF_NET_InstallationenDirectories(10) As String
    Public VCOF_NET_DBDirectories(10) As String
    ''' <summary>
    ''' Relative names (RelName and LogRelName) sit beside full paths (PathNames and LogPathNames)
    ''' for the data and log backups of each slot.
    ''' </summary>
    Public VCOF_NET_DB_TempBackUp_Directories(10) As String
    Public VCOF_NET_DB_TempBackUp_RelName(10) As String
    Public VCOF_NET_DB_TempBackUp_PathNames(10) As String
    Public VCOF_NET_DB_TempBackUp_LogRelName(10) As String
    Public VCOF_NET_DB_TempBackUp_LogPathNames(10) As String
    Public VCOF_NET_BerichteDirectories(10) As String
    ''' <summary>
    ''' Full path of the update ini file for each slot. CCOF_Update_IniFile_FN holds the bare file
    ''' name.
    ''' </summary>
    Public VCOF_Net_Update_IniFile_PathName(10) As String
    Public VCOF_NET_FileDSN_PathName(10) As String
    Public VCOF_NET_StadaTextsDirectories(10) As String
    Public VCOF_NET_VorlagenDirectories(10) As String
    Public VCOF_NET_UpdatesDirectories(10) As String
    ''' <summary>
    ''' Same 11-slot size as the directory arrays above.
    ''' </summary>
    Public VCOF_Start_Args(10) As String

    ''' <summary>
    ''' Per-slot host, catalog and server name. The CGL_*1_Provider constants hold one fixed set of
    ''' these three values.
    ''' </summary>
    Public GL_IP(10) As String
    Public GL_CatalogName(10) As String
    Public GL_ServerName(10) As String

    ''' <summary>
    ''' SMO objects per slot. A Server is built on a ServerConnection, and a Database is taken from
    ''' that server's Databases collection, so the three must be filled in that order. Each slot
    ''' stays Nothing until then.
    ''' </summary>
    Public GL_ServerConnection(10) As Microsoft.SqlServer.Management.Common.ServerConnection
    Public GL_Server(10) As Microsoft.SqlServer.Management.Smo.Server
    Public GL_Version(10) As String
    Public GL_DatabaseName(10) As String
    Public GL_Database(10) As Microsoft.SqlServer.Management.Smo.Database

    ''' <summary>
    ''' Per-slot directories built from the CCOF_NET_StadaTextsDirectoriesKanzleiBehandeltRel folder
    ''' name. Like the other arrays, they are Nothing until assigned.
    ''' </summary>
    Public VCOF_NET_StadaTextsDirectoriesKanzleiBehandelt(10) As String

End Module
