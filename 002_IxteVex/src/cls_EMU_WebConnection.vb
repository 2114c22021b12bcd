Option Explicit On
Imports System.IO
Imports System.Net
Imports System.Runtime.InteropServices
Imports System.Text
Imports System.Windows.Forms
Imports JalreLix
Imports Excel = Microsoft.Office.Interop.Excel

''' <summary>
''' Moves update files between this machine and the update server and turns the files customers
''' report back into a status workbook. Uploads compress a file, AES-encrypt it with P_CAON_CryptPW
''' and send it over SFTP, falling back to plain FTP; downloads reverse those steps, trying SFTP
''' before WebClient. Every SFTP transfer shares the client in cls_SFTPShared, reconnecting it when
''' it is missing or disconnected. Switches such as TransferPerEmail and NoApToWeb come from the
''' update ini file named by m_EMU_Netconnection. ProviderCopyDataFromWeb downloads each customer's
''' action, error and info files and fills a copy of an Excel template, colouring overdue updates
''' and backups.
''' </summary>
Public Class cls_EMU_WebConnection
    ''' <summary>
    ''' Filled by the constructor: the provider pair by default, or the client pair when it is
    ''' passed False.
    ''' </summary>
    Private m_TheUserID As String = String.Empty
    Private m_TheUserPW As String = String.Empty

    ''' <summary>
    ''' Each instance creates its own helpers. m_EMU_System reads ini entries and the customer
    ''' number, m_EMU_Netconnection names the update ini file that holds the transfer switches, and
    ''' m_EMU_FileSystem deletes, creates and writes local files.
    ''' </summary>
    Private m_EMU_System As New cls_EMU_System
    Private m_EMU_FileSystem As New cls_EMU_FileSystem
    Private m_EMU_Netconnection As New cls_EMU_NetConnection

    ''' <summary>
    ''' Disconnects the shared SFTP client and ignores any error from doing so. The client object
    ''' stays in cls_SFTPShared, so the next upload or download sees IsConnected = False and builds
    ''' and connects a new one.
    ''' </summary>
    Public Shared Sub KillSftpClient()
        Try
            If cls_SFTPShared.SFTP_Client IsNot Nothing Then
                cls_SFTPShared.SFTP_Client.Disconnect()
            End If
        Catch ex As Exception

        End Try

    End Sub

    Public Sub New(Optional ByVal TheProviderConnection As Boolean = True)
        If TheProviderConnection = False Then
            m_TheUserID = "<CLIENT_FTP_USER>"
            m_TheUserPW = "<CLIENT_FTP_PASSWORD>"
        Else
            m_TheUserID = "<PROVIDER_FTP_USER>"
            m_TheUserPW = "<PROVIDER_FTP_PASSWORD>"
        End If
    End Sub


    ''' <summary>
    ''' The same password goes to Encode in Save_File_CompCrypt_ToWeb and to Decode in
    ''' Read_File_Compcrypt_FromWeb. Changing it therefore affects both directions at once, while
    ''' files already on the server stay encoded with the value that was in use when they were
    ''' uploaded.
    ''' </summary>
    Public ReadOnly Property P_CAON_CryptPW As String
        Get
            Return "<CRYPT_PASSWORD>"
        End Get
    End Property

    ''' <summary>
    ''' These are relative paths with no drive or root. They are returned as they stand and resolve
    ''' against whatever base the caller combines them with.
    ''' </summary>
    Public ReadOnly Property P_CAON_TempCryptComp_Rel_FPN As String
        Get
            Return "TempPath\CryptCompDatei"
        End Get
    End Property

    Public ReadOnly Property P_CCOF_TempComp_Rel_FPN As String
        Get
            Return "TempPath\CompDatei"
        End Get
    End Property


    ''' <summary>
    ''' This login is used by the Save_ProviderFile_ and Read_ProviderFile_ wrappers; the P_CCON_
    ''' pair below is used by the client wrappers.
    ''' </summary>
    Public ReadOnly Property P_CPON_User As String
        Get
            Return "<PROVIDER_FTP_USER>"
        End Get
    End Property

    Public ReadOnly Property P_CPON_PW As String
        Get
            Return "<PROVIDER_FTP_PASSWORD>"
        End Get
    End Property

    Public ReadOnly Property P_CCON_User As String
        Get
            Return "<CLIENT_FTP_USER>"
        End Get
    End Property

    Public ReadOnly Property P_CCON_PW As String
        Get
            Return "<CLIENT_FTP_PASSWORD>"
        End Get
    End Property

    Public ReadOnly Property P_CPON_http_Base_FP As String
        Get
            Return "http://www.vendor.example/"
        End Get
    End Property

    Public ReadOnly Property P_CPON_ftp_Base_FP As String
        Get
            Return "ftp://www.vendor.example/" & "VendorFiles/"
        End Get
    End Property

    'Die allgemeine globale Liste der Klienten zu den KundenUpdateAll
    Public ReadOnly Property P_CCON_StartAlreTixKundenUpdateAllListe_FPN As String
        Get
            Return "http://update.vendor.example/" & "RelatingProgs/StartGlobalUpdate/FileListe.txt.compcrypt"
        End Get
    End Property

    'Der allgemeine Pfad zu globalen Liste der Klienten zu den KundenUpdateAll
    Public ReadOnly Property P_CCON_StartAlreTixKundenUpdateAll_FP As String
        Get
            Return "http://update.vendor.example/" & "RelatingProgs/StartGlobalUpdate"
        End Get
    End Property
    'Der Auf dem Server gespeichert Pfad von AlreTixStartService
    Public ReadOnly Property P_CCON_AlreTixStartService_FP As String
        Get
            Return "http://update.vendor.example/" & "RelatingProgs/AlreTixStartService"
        End Get
    End Property
    'Die Auf dem Server gespeicherten zum Updaten benötigten Dateien von AlreTix  
    Public ReadOnly Property P_CCON_AlreTixStartServiceListe_FPN As String
        Get
            ' The .compcrypt list files are read through Read_File_Compcrypt_FromWeb.
            ' DownloadFileSFTP strips the http host from these URLs, so the SFTP path becomes
            ' "/RelatingProgs/...". If that yields fewer than 5 bytes, the full http URL is
            ' fetched with WebClient instead.
            Return "http://update.vendor.example/" & "RelatingProgs/AlreTixStartService" & "/FileListe.txt.compcrypt"
        End Get
    End Property


    'Die Auf dem Server gespeicherten zum Updaten benötigten Dateien von StandardTextPrepare 
    Public ReadOnly Property P_CCON_StandardTextPrepareListe_FPN As String
        Get
            Return "http://update.vendor.example/" & "RelatingProgs/StandardTextPrepare" & "/FileListe.txt.compcrypt"
        End Get
    End Property

    'Die Auf dem Server gespeicherten zum Updaten benötigten Dateien von AlreTixKundenUpdateAll  
    Public ReadOnly Property P_CCON_AlreTixKundenUpdateAllListe_FPN As String
        Get
            Return "http://update.vendor.example/" & "RelatingProgs/GlobalUpdate" & "/FileListe.txt.compcrypt"
        End Get
    End Property
    'Der Auf dem Server gespeichert Pfad von StandardTextPrepare
    Public ReadOnly Property P_CCON_StandardTextPrepare_FP As String
        Get
            Return "http://update.vendor.example/" & "RelatingProgs/StandardTextPrepare"
        End Get
    End Property
    'Der Auf dem Server gespeichert Pfad von AlreTixKundenUpdateAll
    Public ReadOnly Property P_CCON_AlreTixKundenUpdateAll_FP As String
        Get
            Return "http://update.vendor.example/" & "RelatingProgs/GlobalUpdate"
        End Get
    End Property


    ''' <summary>
    ''' Uploads with the provider login. Exceptions from the compress, encrypt or transfer steps are
    ''' rethrown unchanged.
    ''' </summary>
    Public Sub Save_ProviderFile_CompCrypt_ToWeb(ByVal TheSourceOfflinePathName As String, ByVal TheDestOnlinePathName As String)
        Try
            '-- und speichert eine Datei von Offline im Web.
            Call Save_File_CompCrypt_ToWeb(TheSourceOfflinePathName, TheDestOnlinePathName, P_CPON_User, P_CPON_PW)
        Catch ex As Exception
            Throw
        End Try
    End Sub


    ''' <summary>
    ''' Same as the provider variant, but with the client login. SaveActionAndErrorToWeb uses this
    ''' for the customer log files.
    ''' </summary>
    Public Sub Save_ClientFile_CompCrypt_ToWeb(ByVal TheSourceOfflinePathName As String, ByVal TheDestOnlinePathName As String)
        Try
            Call Save_File_CompCrypt_ToWeb(TheSourceOfflinePathName, TheDestOnlinePathName, P_CCON_User, P_CCON_PW)
        Catch ex As Exception
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Like Save_ClientFile_CompCrypt_ToWeb, but the upload can be switched off per installation
    ''' through the ini key NoApToWeb.
    ''' </summary>
    Public Sub Save_ClientApFile_CompCrypt_ToWeb(ByVal TheSourceOfflinePathName As String, ByVal TheDestOnlinePathName As String)
        Try
            'TheDestOnlinePathName soll auch später die ApPaths mitnehmen.
            Dim m_Ap_IniSection As String = m_EMU_System.P_CAOF_LastInfoUpdate_Ini_SectionName_Global
            ' Only the exact string "1" suppresses the upload; a missing key, an empty value or
            ' anything else lets it go ahead. When the upload is suppressed, nothing is sent and
            ' no exception is raised.
            Dim m_NoApToWeb As String = m_EMU_System.ReadPrivateProfileString(m_Ap_IniSection, "NoApToWeb", m_EMU_Netconnection.P_VCOF_Net_Update_IniFile_FPN)
            'NoApToWeb
            If m_NoApToWeb <> "1" Then
                Call Save_File_CompCrypt_ToWeb(TheSourceOfflinePathName, TheDestOnlinePathName, P_CCON_User, P_CCON_PW)
            End If
        Catch ex As Exception
            Throw
        End Try
    End Sub


    ''' <summary>
    ''' Upload pipeline: the source file is compressed into memory, the compressed bytes are
    ''' AES-encoded with P_CAON_CryptPW, and the result goes to the byte-array Save_File_ToWeb,
    ''' which tries SFTP and then FTP. Read_File_Compcrypt_FromWeb undoes these steps in reverse
    ''' order (decode, then decompress), so both sides must keep the same algorithm, password and
    ''' 4096 argument.
    ''' </summary>
    Public Sub Save_File_CompCrypt_ToWeb(ByVal TheSourceOfflinePathName As String, ByVal TheDestOnlinePathName As String, ByVal TheUser As String, ByVal ThePW As String)
        Dim m_SourceStream As MemoryStream

        ' Kommt aus dem Stream
        Dim m_CryptBytes() As Byte = Nothing

        Try

            ' Quelle als Stream sichern
            '-------------------------------
            m_SourceStream = New MemoryStream


            Dim m_Ap_IniSection As String = m_EMU_System.P_CAOF_LastInfoUpdate_Ini_SectionName_Global
            ' When TransferPerEmail is exactly "J", nothing is uploaded. Only the source path is
            ' handed to Save_File_ToWeb_TransferPerEmail, which decides from the ini counters
            ' whether to mail log copies; the destination and credentials are not used on this
            ' path. Any other value takes the compress-encrypt-upload route.
            Dim m_TransferPerEmail As String = m_EMU_System.ReadPrivateProfileString(m_Ap_IniSection, "TransferPerEmail", m_EMU_Netconnection.P_VCOF_Net_Update_IniFile_FPN)
            '-- Abfrage zu Email Version.
            'Prüfen ob nur durch email hochgeladen werden soll!
            If m_TransferPerEmail = "J" Then

                'Aufruf nur Speicherung der Datei zum email Senden in das Web.
                Call Save_File_ToWeb_TransferPerEmail(TheSourceOfflinePathName)

            Else
                'Standartullne Senden der Daten zum FTP.
                'Original Ursprungsart!

                ' Compress die Quelle  als Stream auf m_SourceStream
                ' ------------------------------------------------
                Dim m_Comp As New cls_Compress

                'Komprimiert um Quelle um zu sichern!
                m_Comp.Compress(TheSourceOfflinePathName, m_SourceStream)


                ' Verschlüsselt Stream auf die Datei
                ' ---------------------------------------
                Dim m_Crypt As New cls_Crypt()

                'hier wurde Crypt auf den Stream gesetzt..
                m_Crypt.Encode(m_SourceStream.ToArray(), m_CryptBytes, P_CAON_CryptPW, JalreLix.cls_Crypt.ALGO.P_CAOI_Crypt_AES, 4096)


                '-- Übergibt alle Werte alles Gecrypt in die Web Methode.
                '-----------------------------------------------
                Call Save_File_ToWeb(m_CryptBytes, TheDestOnlinePathName, TheUser, ThePW)

            End If

        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Uploads a local file unencrypted, trying three transports in turn: SFTP through the shared
    ''' client, then FtpWebRequest, then My.Computer.Network.UploadFile. Any exception in an earlier
    ''' stage, including a failed path split or connect, moves on to the next stage; only the last
    ''' stage's exception reaches the caller.
    ''' </summary>
    Public Sub Save_File_ToWeb(ByVal TheSourceOfflinePathName As String,
                               ByVal TheDestOnlinePathName As String,
                               ByVal TheUser As String,
                               ByVal ThePW As String)
        Try

            ' Both backslashes and forward slashes are accepted. The result is used to build the
            ' SFTP path and, in the fallbacks, as the FTP URL.
            TheDestOnlinePathName = TheDestOnlinePathName.Replace("\", "/")
            ' The remote SFTP path is whatever follows the first ".example/". For example, a
            ' target ending in ".example/RelatingClients/123/LastActionUpdate.compcrypt" splits
            ' into two parts and uploads to "/RelatingClients/123/LastActionUpdate.compcrypt".
            ' Without that text the split gives one element, m_DestFile(1) throws, and the FTP
            ' fallback takes over.
            Dim m_DestPath As String = TheDestOnlinePathName.Replace("ftp://", "")
            '-- Aufteilen des Pfads.
            Dim m_DestFile() As String = m_DestPath.Split(New String() {".example/"}, StringSplitOptions.None)

            '-- neu mit Login aufmachen mit NEUEM SFTP STANDART.
            If cls_SFTPShared.SFTP_Client Is Nothing OrElse cls_SFTPShared.SFTP_Client.IsConnected = False Then
                ' A connected client is reused whatever TheUser is, so the login of the call that
                ' opened the connection stays in effect until the connection drops or
                ' KillSftpClient runs.
                cls_SFTPShared.SFTP_Client = New Renci.SshNet.SftpClient("ftp.vendor.example", TheUser, ThePW)
                ' The handler is attached before Connect because the host key is offered during
                ' the handshake that Connect performs.
                AddHandler cls_SFTPShared.SFTP_Client.HostKeyReceived, AddressOf cls_SFTPShared.CheckHostKey
                Call cls_SFTPShared.SFTP_Client.Connect()
            End If
            '-- die Memory Stream
            Dim msSource As New IO.MemoryStream(System.IO.File.ReadAllBytes(TheSourceOfflinePathName))
            ' UploadFile is told to overwrite an existing remote file. A failure is rethrown into
            ' the outer Catch, so it falls through to the FTP attempt.
            Try
                '-- Memory Stream auf Web übertragen.
                cls_SFTPShared.SFTP_Client.UploadFile(msSource, "/" & m_DestFile(1), True, Nothing)
            Catch ex As Exception
                Throw
            End Try

        Catch ex As Exception
            Try
                ' Speichert Byte Array ohne Crypt auf FTP Webserver
                ' -------------------------------------------------
                Dim m_FtpWebRequest As Net.FtpWebRequest = Net.WebRequest.Create(TheDestOnlinePathName)
                m_FtpWebRequest.Method = Net.WebRequestMethods.Ftp.UploadFile
                m_FtpWebRequest.UsePassive = True
                m_FtpWebRequest.Credentials = New Net.NetworkCredential(TheUser, ThePW)
                m_FtpWebRequest.UseBinary = True

                Dim m_CryptBytes As Byte() = System.IO.File.ReadAllBytes(TheSourceOfflinePathName)

                m_FtpWebRequest.ContentLength = m_CryptBytes.Length
                Using m_FtpRequestStream As IO.Stream = m_FtpWebRequest.GetRequestStream
                    m_FtpRequestStream.Write(m_CryptBytes, 0, m_CryptBytes.Length)
                End Using
                ' GetResponse waits for the server's completion reply. Errors reported there
                ' surface as an exception and move on to the last fallback; Close ends the
                ' response.
                Dim m_FtpWebResponse As Net.FtpWebResponse = m_FtpWebRequest.GetResponse
                m_FtpWebResponse.Close()
            Catch ex2 As Exception
                Try
                    ' Last resort: the VB My.Computer.Network upload with the same URL and login.
                    ' Unlike the earlier stages, its exception is rethrown to the caller.
                    My.Computer.Network.UploadFile(TheSourceOfflinePathName,
                                                   TheDestOnlinePathName,
                                                   TheUser,
                                                   ThePW)
                Catch ex3 As Exception
                    Throw
                End Try
            End Try
        End Try
    End Sub

    ''' <summary>
    ''' Byte-array variant, used by Save_File_CompCrypt_ToWeb for the encrypted payload. It handles
    ''' the SFTP path the same way as the file variant but has only one fallback, an FTP upload of
    ''' the same bytes; if that also fails, its exception reaches the caller. SourceBytes is only
    ''' read, never reassigned.
    ''' </summary>
    Public Sub Save_File_ToWeb(ByRef SourceBytes() As Byte,
                               ByVal TheDestOnlinePathName As String,
                               ByVal TheUser As String,
                               ByVal ThePW As String)
        Try

            'Diese Stelle wird nur momentan mit NEWSFTP benutzt 
            TheDestOnlinePathName = TheDestOnlinePathName.Replace("\", "/")
            Dim m_DestPath As String = TheDestOnlinePathName.Replace("ftp://", "")
            '-- Aufteilen des Pfads.
            Dim m_DestFile() As String = m_DestPath.Split(New String() {".example/"}, StringSplitOptions.None)

            '-- neu mit Login aufmachen.
            If cls_SFTPShared.SFTP_Client Is Nothing OrElse cls_SFTPShared.SFTP_Client.IsConnected = False Then
                cls_SFTPShared.SFTP_Client = New Renci.SshNet.SftpClient("ftp.vendor.example", TheUser, ThePW)
                AddHandler cls_SFTPShared.SFTP_Client.HostKeyReceived, AddressOf cls_SFTPShared.CheckHostKey
                Call cls_SFTPShared.SFTP_Client.Connect()
            End If
            Try
                '-- die Memory Stream
                Dim msSource As New IO.MemoryStream(SourceBytes)
                '-- Memory Stream auf Web übertragen.
                cls_SFTPShared.SFTP_Client.UploadFile(msSource, "/" & m_DestFile(1), True, Nothing)
            Catch ex As Exception
                Throw
            End Try

        Catch ex As Exception
            ' FTP fallback with the same passive, binary settings as the file variant, sending
            ' SourceBytes as they are.
            Try
                ' Speichert Byte Array ohne Crypt auf FTP Webserver
                ' -------------------------------------------------
                Dim m_FtpWebRequest As Net.FtpWebRequest = Net.WebRequest.Create(TheDestOnlinePathName)
                m_FtpWebRequest.Method = Net.WebRequestMethods.Ftp.UploadFile
                m_FtpWebRequest.UsePassive = True
                m_FtpWebRequest.Credentials = New Net.NetworkCredential(TheUser, ThePW)
                m_FtpWebRequest.UseBinary = True

                Dim m_CryptBytes As Byte() = SourceBytes
                m_FtpWebRequest.ContentLength = m_CryptBytes.Length
                Using m_FtpRequestStream As IO.Stream = m_FtpWebRequest.GetRequestStream
                    m_FtpRequestStream.Write(m_CryptBytes, 0, m_CryptBytes.Length)
                End Using
                Dim m_FtpWebResponse As Net.FtpWebResponse = m_FtpWebRequest.GetResponse
                m_FtpWebResponse.Close()
            Catch ex2 As Exception
                Throw
            End Try
        End Try
    End Sub

    ''' <summary>
    ''' Instead of uploading, mails copies of the update ini, LastActionUpdate.txt and
    ''' LastErrorUpdate.txt. It does so at most once per 23 hours, and only when the ini counter
    ''' SaveForEmail has reached 16. Returning early is the normal case and raises nothing.
    ''' </summary>
    Public Sub Save_File_ToWeb_TransferPerEmail(ByVal TheSourceOfflinePathName As String)
        Try
            Dim m_Ap_IniSection As String = m_EMU_System.P_CAOF_LastInfoUpdate_Ini_SectionName_Global


            'prüfen ob schon gesendet wurde
            '---------------------------------
            Dim LastValid_Reg_Update_Date As DateTime = CType("1.1.2016", DateTime)

            ' Both log paths sit beside the ini: "...\AlreTixKundenUpdateAll.ini" becomes
            ' "...\LastActionUpdate.txt" and "...\LastErrorUpdate.txt". If the ini file has
            ' another name, Replace changes nothing and both paths equal the ini path.
            Dim m_LastAction_FPN As String = m_EMU_Netconnection.P_VCOF_Net_Update_IniFile_FPN.Replace("AlreTixKundenUpdateAll.ini", "LastActionUpdate.txt")
            Dim m_LastError_FPN As String = m_EMU_Netconnection.P_VCOF_Net_Update_IniFile_FPN.Replace("AlreTixKundenUpdateAll.ini", "LastErrorUpdate.txt")
            '--Wie oft soll versendet werden.
            'Wenn die Abfrage größer gleich 16 wird dann wird versendet
            Dim m_SaveForEmail As Int32 = Val(m_EMU_System.ReadPrivateProfileString(m_Ap_IniSection, "SaveForEmail", m_EMU_Netconnection.P_VCOF_Net_Update_IniFile_FPN))
            ' SaveForEmail is read through Val, so empty or non-numeric text counts as 0. Together
            ' with DateForEmail, the time of the last mail, it gates the send.
            Dim m_LastDate As String = m_EMU_System.ReadPrivateProfileString(m_Ap_IniSection, "DateForEmail", m_EMU_Netconnection.P_VCOF_Net_Update_IniFile_FPN)
            ' A missing or unreadable DateForEmail becomes 1.1.2000, so the 23-hour check below
            ' always passes. The check returns when the last mail is newer than now minus 23
            ' hours: with the last mail at 10:00 and now 08:00 the next day (22 hours), it
            ' returns; from just after 09:00 it goes on.
            If IsDate(m_LastDate) Then
                LastValid_Reg_Update_Date = CDate(m_LastDate)
            Else
                LastValid_Reg_Update_Date = CDate("1.1.2000")
            End If
            '---
            Dim m_ReduceLastDateMore24 As Boolean = (LastValid_Reg_Update_Date > Now.AddHours(-23))
            '--- Muss größer als 1 sein Tag weniger Stunde 23
            If m_ReduceLastDateMore24 Then
                '--- Es kann noch nicht am Ende des Tages sein. < 23 Stunden
                Exit Sub
            End If


            '-- Wenn kleiner 16 werden keine Daten hochgeladen

            If m_SaveForEmail < 16 Then
                ' A counter below 16 also returns, so both conditions must hold; for example, a
                ' count of 15 after 30 hours still sends nothing.
                Exit Sub
            End If

            'In die Datei File LastActionUpdate.txt wird Last_Action_Update gespeichert..

            File.Copy(m_EMU_Netconnection.P_VCOF_Net_Update_IniFile_FPN, m_EMU_Netconnection.P_VCOF_Net_Update_IniFile_FPN & ".txt", True)
            ' Copies with an extra .txt suffix are made of the ini and both logs, overwriting
            ' earlier copies, and the mail attaches these copies rather than the originals. A
            ' missing source file throws here, before the counters are reset.
            File.Copy(m_LastAction_FPN, m_LastAction_FPN & ".txt", True)
            File.Copy(m_LastError_FPN, m_LastError_FPN & ".txt", True)

            'write_SaveForEmail
            Call WritePrivateProfileString(m_Ap_IniSection, "SaveForEmail", "0", m_EMU_Netconnection.P_VCOF_Net_Update_IniFile_FPN)
            ' SaveForEmail goes back to 0 and DateForEmail to now before the mail is built. An
            ' exception from here on therefore still keeps the gate closed for the next 23 hours
            ' and until the counter reaches 16 again.
            Call WritePrivateProfileString(m_Ap_IniSection, "DateForEmail", CStr(Now), m_EMU_Netconnection.P_VCOF_Net_Update_IniFile_FPN)



            ' The sender is "u" followed by Hauptkundennummer at the vendor domain; an empty value
            ' leaves just "u" before the @.
            Dim m_H_knr As String = m_EMU_System.ReadPrivateProfileString(m_Ap_IniSection, "Hauptkundennummer", m_EMU_Netconnection.P_VCOF_Net_Update_IniFile_FPN)
            ' SSL is switched on only by the value "1". TransferPerEmail_ThisPortNumber is read
            ' through Val, so an empty entry gives 0.
            Dim m_UseSSL As Boolean = IIf(m_EMU_System.ReadPrivateProfileString(m_Ap_IniSection, "TransferPerEmail_UseSSL", m_EMU_Netconnection.P_VCOF_Net_Update_IniFile_FPN) = "1", True, False)
            Dim m_PortNumber As Int32 = Val(m_EMU_System.ReadPrivateProfileString(m_Ap_IniSection, "TransferPerEmail_ThisPortNumber", m_EMU_Netconnection.P_VCOF_Net_Update_IniFile_FPN))

            Dim m_from As String = "u" & m_H_knr & "@vendor.example"

            Dim m_to As String = "updatereports@vendor.example"
            Dim m_Subject As String = "Kunden Update All -- Update Report von: " & Now.ToShortDateString
            Dim m_Body As String = "In Anlge finden Sie die täglichen Update Reports von " & m_from

            Dim m_SendMessage As New System.Net.Mail.MailMessage()
            Dim m_NetAutorisation As New System.Net.NetworkCredential()

            Dim m_EmailUser As String = "updatereports@vendor.example"
            Dim m_EmailPW As String = "<SMTP_PASSWORD>"

            Dim m_SmtpHost As String = "smtp.1und1.de"
            Dim m_SmtpClient As New System.Net.Mail.SmtpClient(m_SmtpHost)

            m_NetAutorisation.UserName = m_EmailUser
            m_NetAutorisation.Password = m_EmailPW
            m_SendMessage.IsBodyHtml = False
            m_SmtpClient.EnableSsl = m_UseSSL
            m_SmtpClient.Host = m_SmtpHost
            ' A port of 0 or less keeps SmtpClient's default port.
            If m_PortNumber > 0 Then m_SmtpClient.Port = m_PortNumber
            m_SmtpClient.DeliveryMethod = Net.Mail.SmtpDeliveryMethod.Network
            m_SmtpClient.UseDefaultCredentials = False
            m_SmtpClient.Credentials = m_NetAutorisation
            m_SendMessage.From = New System.Net.Mail.MailAddress(m_from)
            m_SendMessage.To.Add(m_to)
            m_SendMessage.Subject = m_Subject
            m_SendMessage.Body = m_Body
            m_SendMessage.Attachments.Add(New System.Net.Mail.Attachment(m_EMU_Netconnection.P_VCOF_Net_Update_IniFile_FPN & ".txt"))
            m_SendMessage.Attachments.Add(New System.Net.Mail.Attachment(m_LastAction_FPN & ".txt"))
            m_SendMessage.Attachments.Add(New System.Net.Mail.Attachment(m_LastError_FPN & ".txt"))

            ' Send blocks until the server accepts or rejects the message. On failure the
            ' exception propagates and the two log files are not touched.
            m_SmtpClient.Send(m_SendMessage)
            m_SendMessage.Dispose()
            m_SmtpClient.Dispose()
            ' Only after a successful send are the two original log files passed to SaveToCurrent
            ' with ". ". The .txt copies stay on disk.
            m_EMU_FileSystem.SaveToCurrent(". ", m_LastAction_FPN)
            m_EMU_FileSystem.SaveToCurrent(". ", m_LastError_FPN)

        Catch ex As Exception
            Throw
        End Try
    End Sub


#Region "SaveLastActionErrorUpdateToWeb"
    '' Wird beim Ersten Update doch hochgeladen. 
    '' Speichert LastActionUpdate.txt auf ftp Webserver
    '' Auch wenn das Update automatisch gesendet wird
    '' wird an dieser auch eigentlich die Datei gesandet.
    '' -------------------------------------------------------------
    Public Sub SaveActionAndErrorToWeb()
        ' Uploads both update logs into the customer's folder on the server, replacing the
        ' placeholder that CAOF_Kunde_Replace_Key matches with KundeNummer(1).
        Try
            Call Save_ClientFile_CompCrypt_ToWeb(m_EMU_Netconnection.P_VCOF_Net_Update_LastAction_FPN,
                                                     "ftp://www.vendor.example/RelatingClients/$KUNDE$/LastActionUpdate.compcrypt".Replace(CAOF_Kunde_Replace_Key, m_EMU_System.KundeNummer(1)))

            Call Save_ClientFile_CompCrypt_ToWeb(m_EMU_Netconnection.P_VCOF_Net_Update_LastError_FPN,
                                                  "ftp://www.vendor.example/RelatingClients/$KUNDE$/LastErrorUpdate.compcrypt".Replace(CAOF_Kunde_Replace_Key, m_EMU_System.KundeNummer(1)))
        Catch ex As Exception
            ' Any failure, whether in looking up the customer number or in uploading, retries both
            ' files into the fixed folder 999997, so a file already uploaded in the first attempt
            ' is sent again. Only a failure of this retry reaches the caller.
            Try
                Call Save_ClientFile_CompCrypt_ToWeb(m_EMU_Netconnection.P_VCOF_Net_Update_LastAction_FPN,
                                                                 "ftp://www.vendor.example/RelatingClients/$KUNDE$/LastActionUpdate.compcrypt".Replace(CAOF_Kunde_Replace_Key, "999997"))

                Call Save_ClientFile_CompCrypt_ToWeb(m_EMU_Netconnection.P_VCOF_Net_Update_LastError_FPN,
                                                  "ftp://www.vendor.example/RelatingClients/$KUNDE$/LastErrorUpdate.compcrypt".Replace(CAOF_Kunde_Replace_Key, "999997"))

            Catch ex2 As Exception
                Throw

            End Try

        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Downloads and decodes with the provider login. ProviderCopyDataFromWeb reads every customer
    ''' file through here.
    ''' </summary>
    Public Sub Read_ProviderFile_Compcrypt_FromWeb(ByVal TheCompCryptFileName As String, ByVal TheDest_FPN As String)
        '21032017 komm aus read_Compcrypt_FromWeb
        Try
            'Read_File_Compcrypt_FromWeb
            Call Read_File_Compcrypt_FromWeb(TheCompCryptFileName, TheDest_FPN, P_CPON_User, P_CPON_PW)

        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Downloads a client .compcrypt file to a fixed temp file, reads it with the system ANSI code
    ''' page (Encoding.Default), and splits it on TheSplit into TheStringArray through EMSplit. The
    ''' temp file is left on disk afterwards.
    ''' </summary>
    Public Sub Read_ClientFile_Compcrypt_FromWeb_ToStringArray(ByVal TheFileName As String, ByRef TheStringArray() As String, Optional ByVal TheSplit As String = CAOF_GroupBreak)
        Dim m_TheDest_FPN As String
        Try
            ' The base folder comes from the VB registry setting SpecialUpdateSicherungPfad. If it
            ' is unset, "" is combined, and the temp file lands under a relative
            ' Installation\ApUpdateInstall\Install folder below the current directory.
            m_TheDest_FPN = Path.Combine(Path.Combine(GetSetting("JUMASXP", "AlreTixUpdate", "SpecialUpdateSicherungPfad", ""), "Installation\ApUpdateInstall\Install"), "UpdateTemp.txt")

            ' Clears any old copy and makes sure the folder exists; Read_File_Compcrypt_FromWeb
            ' deletes and creates them again on its own.
            m_EMU_FileSystem.TryDeleteFile(m_TheDest_FPN)
            m_EMU_FileSystem.CreateDirsToFile(m_TheDest_FPN)

            Call Read_ClientFile_Compcrypt_FromWeb(TheFileName, m_TheDest_FPN)
            Dim m_Content As String = My.Computer.FileSystem.ReadAllText(m_TheDest_FPN, System.Text.Encoding.Default)

            Call m_EMU_System.EMSplit(m_Content, TheStringArray, TheSplit)
        Catch ex As Exception
            Throw
        End Try
    End Sub

    Public Sub Read_ClientFile_Compcrypt_FromWeb(ByVal TheCompCryptFileName As String, ByVal TheDest_FPN As String)
        Try
            'Read_File_Compcrypt_FromWeb
            Call Read_File_Compcrypt_FromWeb(TheCompCryptFileName, TheDest_FPN, P_CCON_User, P_CCON_PW)

        Catch ex As Exception
            Throw
        End Try
    End Sub


    ''' <summary>
    ''' Download pipeline, the reverse of Save_File_CompCrypt_ToWeb: fetch the encrypted bytes,
    ''' AES-decode them with P_CAON_CryptPW, then decompress straight into TheDestFile_PathName. The
    ''' destination is deleted first, so after any failure it does not exist rather than holding an
    ''' older version.
    ''' </summary>
    Public Sub Read_File_Compcrypt_FromWeb(ByVal TheCompCryptFile_PathName As String,
                                            ByVal TheDestFile_PathName As String,
                                            ByVal TheUser As String,
                                            ByVal ThePW As String)
        ''#########################################################
        ''Wird hier für die globalen FileSetizungen verwendet.
        ''#########################################################

        Try

            ' BufferFile (Compcrypt)
            Dim m_TheCompcryptBuffer_FPN As String = TheDestFile_PathName & ".compcrypt"
            ' The .compcrypt and .comp names beside the destination are only cleared below; all
            ' intermediate data stays in memory.
            Dim m_TheCompBuffer_FPN As String = TheDestFile_PathName & ".comp"

            ' Array: Compcrypt --> ThenDest_PFN
            Dim m_Crypt_OutputArray() As Byte = Nothing 'Comp

            ' Aufräumen
            m_EMU_FileSystem.TryDeleteFile(m_TheCompcryptBuffer_FPN)
            m_EMU_FileSystem.TryDeleteFile(m_TheCompBuffer_FPN)
            m_EMU_FileSystem.TryDeleteFile(TheDestFile_PathName)

            ' Ordner anlegen
            m_EMU_FileSystem.CreateDirsToFile(TheDestFile_PathName)


            'Herunterladen   der File und speichern Ergebnis ist Compcrypt
            '-------------------------------------------------------------------
            Dim theByte() As Byte

            ' SFTP is tried first. DownloadFileSFTP returns Nothing when it cannot connect, and an
            ' empty or partial array when the transfer itself fails.
            theByte = DownloadFileSFTP(TheCompCryptFile_PathName, TheUser, ThePW)
            ' Fewer than 5 bytes is taken as a failed SFTP read. For example, a missing remote
            ' file yields 0 bytes and triggers the WebClient fetch of the full URL, which may be
            ' http or ftp.
            If theByte Is Nothing OrElse theByte.Length() < 5 Then
                Using TheWebClient As New WebClient
                    ' NoCacheNoStore forces a fresh copy from the server, so a list file that
                    ' changed there is not answered from a local cache.
                    TheWebClient.CachePolicy = New Net.Cache.RequestCachePolicy(System.Net.Cache.RequestCacheLevel.NoCacheNoStore)
                    Try
                        'theByte hat die Inhalte
                        theByte = TheWebClient.DownloadData(TheCompCryptFile_PathName)

                    Catch ex As System.Net.WebException
                        Throw
                    End Try
                End Using
            End If

            'In Ourput was befindet, Compcrypt
            '-------------------------------------
            Dim m_Crypt As New cls_Crypt
            Try
                ' Decode fills m_Crypt_OutputArray with the compressed bytes. The password,
                ' algorithm and 4096 argument must match the ones used when the file was encoded.
                m_Crypt.Decode(theByte, m_Crypt_OutputArray, Me.P_CAON_CryptPW, cls_Crypt.ALGO.P_CAOI_Crypt_AES, 4096)
            Catch ex As Exception
                Throw
            End Try


            'In Ourput was befindet, Comp
            '-------------------------------------

            Dim m_Comp As New cls_Compress
            Try
                ' The decompressed content is written to TheDestFile_PathName, whose folder was
                ' created above.
                m_Comp.DeCompress(New MemoryStream(m_Crypt_OutputArray), TheDestFile_PathName)
            Catch ex As Exception
                Throw
            End Try

        Catch ex As Exception
            Throw
        End Try
    End Sub


    ''' <summary>
    ''' Reads a remote file into memory over the shared SFTP client. Connection errors return
    ''' Nothing; transfer errors are swallowed and whatever bytes arrived are returned, so the
    ''' caller sees only a short or empty array.
    ''' </summary>
    Private Function DownloadFileSFTP(ByVal url As String, ByVal TheUser As String, ByVal ThePW As String) As Byte()
        ''#########################################################
        ''SpeichertdieBytes der Datei in DownloadData
        ''#########################################################
        Dim DownloadData() As Byte = Nothing
        Try

            Dim m_IO As New MemoryStream
            '-- neu mit Login aufmachen.
            If cls_SFTPShared.SFTP_Client Is Nothing OrElse cls_SFTPShared.SFTP_Client.IsConnected = False Then
                cls_SFTPShared.SFTP_Client = New Renci.SshNet.SftpClient("ftp.vendor.example", TheUser, ThePW)
                AddHandler cls_SFTPShared.SFTP_Client.HostKeyReceived, AddressOf cls_SFTPShared.CheckHostKey
                Call cls_SFTPShared.SFTP_Client.Connect()
            End If

            Try
                If url.ToLower.StartsWith("ftp://www.") Then
                    cls_SFTPShared.SFTP_Client.DownloadFile(url.Replace("ftp://www.vendor.example", ""), m_IO, Nothing)
                Else
                    cls_SFTPShared.SFTP_Client.DownloadFile(url.Replace("http://update.vendor.example", ""), m_IO, Nothing)
                End If
            Catch ex As Exception
            End Try

            DownloadData = m_IO.ToArray
            Return DownloadData

        Catch ex As Exception
            Return Nothing
        End Try

    End Function


    ''' <summary>
    ''' Listet alle KundenIds auf ohne eine Spezielle.
    ''' Das System funktioniert für bis zu 40 Kunden so lang Kundennummer noch im Alpha Format ist.
    ''' Wenn Kundennummer später Numerisch sind kann man auf bis zu 999999 gehen.
    ''' Kunden die übersprungen werden nicht angezeigt, da dort die Sicherung bereits seperat
    ''' mit den Backups durchgeführt wird.
    ''' </summary>
    ''' <remarks></remarks>
    Sub AllKundenIds()
        ' Walks the customer folders under P_CPOF_Service_FP and joins their numbers with "xYx",
        ' leaving out numbers found in the special list and ending the string with "99999".
        Dim Count As Int32 = 0
        Dim m_EMU_Service As New cls_EMU_Service
        Dim m_Ergebnis As String = ""
        Dim Kundennummer As String = ""
        For Each m_Kunde As String In My.Computer.FileSystem.GetDirectories(m_EMU_Service.P_CPOF_Service_FP)
            ' Numbers are matched with Contains against this "xYx"-joined text.
            Dim m_SpecialKunden As String = "9902xYx20744xYx23508xYx36931xYx59607xYx40686xYx56908xYx59360xYx59363xYx59537xYx60349xYx9800xYx13787xYx14610xYx59417xYx60150"
            Dim A() As String

            ' Count rises for every folder, so only folders at positions 1 to 39 (0-based) in
            ' enumeration order are considered: position 0 is always left out, and position 40 and
            ' later are ignored.
            If Count > 0 Then
                If Count < 40 Then '(so viele maximal in Mailboxsymb Zuweisung)
                    A = m_Kunde.Split("\"c)
                    ' The number is the last path segment up to the first underscore, so
                    ' "...\Service\12345_Name" gives "12345"; a folder without an underscore
                    ' yields its whole name.
                    Kundennummer = A(A.GetUpperBound(0)).Split("_"c)(0)
                    If m_SpecialKunden.Contains(Kundennummer) Then
                    Else
                        m_Ergebnis = m_Ergebnis & Kundennummer & "xYx"
                    End If
                End If
            End If
            Count = Count + 1
        Next
        ' With numbers 12345 and 23456 kept, the result is "12345xYx23456xYx99999".
        m_Ergebnis = m_Ergebnis & "99999"


    End Sub


    ''' <summary>
    ''' Kopiert alle Infodaten zum Provider herunter 
    ''' </summary>
    ''' <remarks></remarks>
    Sub ProviderCopyDataFromWeb(TheListbox As Object)

        ' Builds the service report. It copies the Excel template to a timestamped file, then for
        ' each customer folder downloads the action, error and info files with the provider login.
        ' It writes one row per configured system with update and backup dates and appends each
        ' workstation's status to the right. Cells and the customer name turn red when a date is
        ' overdue. Progress and caught failures are written to the VB registry under
        ' Jumasxp\Dienst1.
        Dim m_EmUpdateService As New cls_EMU_Service



        Dim m_Results As New StringBuilder("Ergebnisse:")
        Dim m_LasAllgemeineUpdateDatum As Date = Nothing
        Dim m_LasApUpdateDatum As Date = Nothing

        Dim m_LastControlUpdateDatum As Date = Nothing

        Dim m_Ziel_AddTime As String = m_EmUpdateService.P_CPOF_Service_Back_FPN.Replace(CAOF_DATETIME_Replace_Key, Now.ToString("yyMMddhhmmss"))
        ' Two reference dates come from the service: the last general update and the last AP
        ' update. Both must parse as dates, or the method returns before any workbook is made.
        Dim m_AllgemeineUpdateDatum As String = m_EmUpdateService.GetLastUpdateDate()
        Dim m_ApUpdateDatum As String = m_EmUpdateService.GetLastApUpdateDate()

        Dim m_Mail As New StringBuilder(Now.ToString() + ";;;;;;" + m_AllgemeineUpdateDatum + vbNewLine)

        Dim m_SystemVarBuff As New StringBuilder()
        Dim m_RowVarBuff As New StringBuilder()

        Dim m_ActionResults As String = String.Empty
        Dim m_ErrorResults As String = String.Empty

        Dim m_Nummern() As String = Nothing

        '--für Rows
        Dim m_RowNr As Int32 = 4
        ' m_RowNr is advanced before each write, so the first data row is 5, below the header in
        ' row 3. m_SpalteNr is reset to 13 for every system row.
        Dim m_SpalteNr As Int32 = 1

        Dim m_Action_FPN As String
        Dim m_Error_FPN As String

        '--für ServiceBackFile 
        Dim m_SoftwareVariante As String
        Dim m_MusterFile_FPN As String = "\\192.168.1.10\Develop\Develop_AlreTix\Update\Current\Service\ServiceBacks\Muster_ServiceBackLast.xlsx"
        ' The name starts with year, month, day, 12-hour hour, minute and second, two digits each.
        Dim m_NeuFile_FPN As String = "\\192.168.1.10\Develop\Develop_AlreTix\Update\Current\Service\ServiceBacks\Service_bearbeitet\" & Now.ToString("yyMMddhhmmss") & "_ServiceBackLast.xlsx"


        Try
            Call AllKundenIds()

            ' B1 marks the start. B3, after the Try, marks the end but is skipped by the early
            ' Exit Sub returns below; B2_Error and B2_Error2 record an exception.
            SaveSetting("Jumasxp", "Dienst1", "B1_Start_ProviderCopyDataFromWeb", Now.ToString())

            If IsDate(m_AllgemeineUpdateDatum) Then
                m_LasAllgemeineUpdateDatum = CType(m_AllgemeineUpdateDatum, DateTime)
            Else
                Exit Sub
            End If

            If IsDate(m_ApUpdateDatum) Then
                m_LasApUpdateDatum = CType(m_ApUpdateDatum, DateTime)
            Else
                Exit Sub
            End If
            ' B10 to B17 record the template and target paths and whether each exists.
            SaveSetting("Jumasxp", "Dienst1", "B10", m_MusterFile_FPN)
            SaveSetting("Jumasxp", "Dienst1", "B11", m_NeuFile_FPN)

            If File.Exists(m_MusterFile_FPN) Then
                SaveSetting("Jumasxp", "Dienst1", "B12", m_MusterFile_FPN & " existiert")
            Else
                SaveSetting("Jumasxp", "Dienst1", "B13", m_MusterFile_FPN & " existiert nicht")
            End If

            If Directory.Exists(Path.GetDirectoryName(m_NeuFile_FPN)) Then
                SaveSetting("Jumasxp", "Dienst1", "B14", Path.GetDirectoryName(m_NeuFile_FPN) & " existiert")
            Else
                SaveSetting("Jumasxp", "Dienst1", "B15", Path.GetDirectoryName(m_NeuFile_FPN) & " existiert nicht")
            End If


            ' File.Copy without overwrite throws if the target already exists or the template is
            ' missing; the outer Catch then ends the run.
            File.Copy(m_MusterFile_FPN, m_NeuFile_FPN)

            If File.Exists(m_MusterFile_FPN) Then
                SaveSetting("Jumasxp", "Dienst1", "B16", m_NeuFile_FPN & " existiert")
            Else
                SaveSetting("Jumasxp", "Dienst1", "B17", m_NeuFile_FPN & " existiert nicht")
            End If

            '--Excel beginnen zu arbeiten
            Dim ObjExcel As New Excel.Application
            ' Excel is started as a COM server. The workbook must contain a sheet named Tabelle1,
            ' or the lookup below throws.
            Dim ObjWb As Excel.Workbook = ObjExcel.Workbooks.Open(m_NeuFile_FPN)
            Dim ObjWs As Excel.Worksheet = CType(ObjWb.Worksheets("Tabelle1"), Excel.Worksheet)

            ObjWs.Select()

            '-- Terminstellung für Control.
            ObjWs.Cells(3, 1) = "Diese Datei wurde am " & Now.ToString("dd.MM.yy hh:mm:ss") & " erstellt"
            ' Row 3 holds the creation time (red, columns 1 and 2) and, in columns 8 and 9, the
            ' general update date that the checks below measure against.
            SetRangeRed(ObjWs.Cells(3, 1))
            SetRangeRed(ObjWs.Cells(3, 2))

            SetRangeStd(ObjWs.Cells(3, 8))
            ObjWs.Cells(3, 8) = "Letztes Update"
            SetRangeGreen(ObjWs.Cells(3, 9))
            SetRangeDate(ObjWs.Cells(3, 9))
            ObjWs.Cells(3, 9) = m_LasAllgemeineUpdateDatum

            '----------------------------------------------
            '-- die Schleife für die Kunden anfang (Alle Kunden)
            '----------------------------------------------
            For Each m_Kunde As String In My.Computer.FileSystem.GetDirectories(m_EmUpdateService.P_CPOF_Service_FP)

                ' Only folders whose name contains "_" are evaluated. Others are skipped here, but
                ' the ten-day cleanup at the end still runs for them.
                Dim m_KundeDir As String = Path.GetFileName(m_Kunde)

                '--Extrakt aus m_KundeDir
                If InStr(m_KundeDir, "_") = 0 Then
                Else
                    ' The part before the first underscore is appended to a fixed share path, and
                    ' the next statement strips P_CPOF_Service_FP plus a backslash from it.
                    ' m_KundenDir is therefore the bare number only when P_CPOF_Service_FP is that
                    ' same share path.
                    Dim m_KundenNummer As String = "\\192.168.1.10\develop\Develop_AlreTix\Update\Current\Service\" & m_KundeDir.Substring(0, (InStr(m_KundeDir, "_")) - 1)


                    Dim m_KundenDir As String = m_KundenNummer.Replace((m_EmUpdateService.P_CPOF_Service_FP & "\"), "")
                    ' temp.txt in the service folder is the file uploaded over each customer's web
                    ' files after they are read.
                    Dim m_LastAPInfo As String = My.Computer.FileSystem.CombinePath(m_EmUpdateService.P_CPOF_Service_FP, "temp.txt")

                    'Änderung 09.12.22
                    'Pfade definieren wo und welche ini Datei abgespeichert wird
                    Dim m_LastAction_CopyFile As String = My.Computer.FileSystem.CombinePath(m_Kunde, m_EmUpdateService.P_CPOF_Action_FN)
                    ' Local copies take the service file names with the datetime placeholder
                    ' replaced by the current timestamp, so each run writes new files beside the
                    ' old ones.
                    m_Action_FPN = m_LastAction_CopyFile.Replace(CAOF_DATETIME_Replace_Key, Now.ToString("yyMMddhhmmss"))

                    Dim m_LastError_CopyFile As String = My.Computer.FileSystem.CombinePath(m_Kunde, m_EmUpdateService.P_CPOF_Error_FN)
                    m_Error_FPN = m_LastError_CopyFile.Replace(CAOF_DATETIME_Replace_Key, Now.ToString("yyMMddhhmmss"))

                    Dim m_LastInfo_CopyFile As String = My.Computer.FileSystem.CombinePath(m_Kunde, m_EmUpdateService.P_CPOF_Info_FN)
                    m_SoftwareVariante = m_LastInfo_CopyFile.Replace(CAOF_DATETIME_Replace_Key, Now.ToString("yyMMddhhmmss"))


                    ' Web paths of the three customer files: the customer placeholder in each
                    ' service path is replaced with m_KundenDir.
                    Dim m_LastAction_WebPFN As String = m_EmUpdateService.P_CPON_KundenLastAction_FPN.Replace(CAOF_Kunde_Replace_Key, m_KundenDir)
                    Dim m_LastError_WebFPN As String = m_EmUpdateService.P_CPON_KundenLastError_FPN.Replace(CAOF_Kunde_Replace_Key, m_KundenDir)
                    Dim m_LastInfo_WebFPN As String = m_EmUpdateService.P_CPON_KundenInfo_FPN.Replace(CAOF_Kunde_Replace_Key, m_KundenDir)


                    Try
                        ' TheListbox is a late-bound Object, so anything with Items.Add and
                        ' SelectedIndex works, and Nothing skips the display. Setting
                        ' SelectedIndex keeps the newest entry selected.
                        If TheListbox IsNot Nothing Then
                            TheListbox.Items.Add(m_LastAction_WebPFN)
                        End If
                        If TheListbox IsNot Nothing Then
                            TheListbox.SelectedIndex = TheListbox.Items.Count - 1
                        End If
                        '-- lese von der Datei m_LastAction_WebPFN und schreibe die Daten in m_Action_FPN 
                        m_ActionResults = String.Empty
                        ' m_ActionResults was cleared just before this, so if the download fails
                        ' it stays empty and the row shows "N" in column 5.
                        Read_ProviderFile_Compcrypt_FromWeb(m_LastAction_WebPFN, m_Action_FPN)
                        'Lesen der UpdateDatei.
                        m_ActionResults = My.Computer.FileSystem.ReadAllText(m_Action_FPN, System.Text.Encoding.Default).ToString().Trim()

                        ' After a successful read, temp.txt is passed through SaveToCurrent with
                        ' "" and uploaded over the customer's action file on the server. The next
                        ' run then reads that file instead of the same log again.
                        m_EMU_FileSystem.SaveToCurrent("", m_LastAPInfo)
                        Save_ProviderFile_CompCrypt_ToWeb(m_LastAPInfo, m_LastAction_WebPFN)

                    Catch ex As Exception
                        ' On failure, the local action file is passed to SaveToCurrent with "" and
                        ' temp.txt is still uploaded over the web path. An exception from this
                        ' upload is not caught here and ends the whole run in the outer Catch.
                        m_EMU_FileSystem.SaveToCurrent("", m_Action_FPN)
                        Save_ProviderFile_CompCrypt_ToWeb(m_LastAPInfo, m_LastAction_WebPFN)
                    End Try

                    'lese von der Datei m_LastError_WebFPN die Datei und Schreibe die Daten in m_Error_FPN
                    Try
                        If TheListbox IsNot Nothing Then
                            TheListbox.Items.Add(m_LastError_WebFPN)
                        End If
                        If TheListbox IsNot Nothing Then
                            TheListbox.SelectedIndex = TheListbox.Items.Count - 1
                        End If

                        m_ErrorResults = String.Empty
                        ' Same sequence for the error log: m_ErrorResults stays empty unless both
                        ' the download and the read succeed.
                        Read_ProviderFile_Compcrypt_FromWeb(m_LastError_WebFPN, m_Error_FPN)
                        'Lesen der UpdateDatei.
                        m_ErrorResults = My.Computer.FileSystem.ReadAllText(m_Error_FPN, System.Text.Encoding.Default).ToString().Trim()

                        m_EMU_FileSystem.SaveToCurrent("", m_LastAPInfo)
                        Save_ProviderFile_CompCrypt_ToWeb(m_LastAPInfo, m_LastError_WebFPN)

                    Catch ex As Exception
                        m_EMU_FileSystem.SaveToCurrent("", m_Error_FPN)
                        Save_ProviderFile_CompCrypt_ToWeb(m_LastAPInfo, m_LastError_WebFPN)
                    End Try

                    ' The info file is downloaded but not replaced on the server when the read
                    ' succeeds. It is the ini that all per-system and workstation values below are
                    ' read from.
                    Try
                        If TheListbox IsNot Nothing Then
                            TheListbox.Items.Add(m_LastInfo_WebFPN)
                        End If
                        If TheListbox IsNot Nothing Then
                            TheListbox.SelectedIndex = TheListbox.Items.Count - 1
                        End If

                        '-- lese von der Datei m_LastInfo_WebFPN und schreibe die Daten in m_SoftwareVariante 
                        Read_ProviderFile_Compcrypt_FromWeb(m_LastInfo_WebFPN, m_SoftwareVariante)

                    Catch ex As Exception
                        ' If the info download fails, the local file is passed to SaveToCurrent
                        ' with "" and temp.txt replaces the web copy; the lookups below then read
                        ' from that local file.
                        m_EMU_FileSystem.SaveToCurrent("", m_SoftwareVariante)
                        Save_ProviderFile_CompCrypt_ToWeb(m_LastAPInfo, m_LastInfo_WebFPN)
                    End Try
                    '-- Speicherung in Excel Liste

                    '-------------------------------------------------------------------------------------
                    'Zeile für Zeile wird die Excel Liste geschrieben.
                    For m_Systems As Int32 = 1 To 10

                        ' DoEvents lets the Windows Forms message loop run between systems, so the
                        ' list box updates during the long run.
                        Application.DoEvents()

                        ' Sections System1 to System10 are checked; a system gets a row only when
                        ' its PfadDefinition entry is non-empty.
                        Dim m_ZwiErg As String = m_EMU_System.ReadPrivateProfileString("System" & m_Systems.ToString, "PfadDefinition", m_SoftwareVariante)


                        If m_ZwiErg <> String.Empty Then

                            m_RowNr = m_RowNr + 1

                            ' The name cell is coloured green first. SetRangeStd changes alignment
                            ' and font only, so the green stays unless a later check turns the
                            ' cell red or yellow.
                            SetRangeGreen(ObjWs.Cells(m_RowNr, 1))
                            SetRangeStd(ObjWs.Cells(m_RowNr, 1))
                            'Kundenname
                            ObjWs.Cells(m_RowNr, 1) = m_KundeDir
                            SetRangeStd(ObjWs.Cells(m_RowNr, 2))
                            'Art 
                            ObjWs.Cells(m_RowNr, 2) = "Sonstiges"
                            SetRangeStd(ObjWs.Cells(m_RowNr, 3))
                            'Control
                            ObjWs.Cells(m_RowNr, 3) = m_Systems.ToString
                            SetRangeStd(ObjWs.Cells(m_RowNr, 4))
                            'Kunden Id
                            ObjWs.Cells(m_RowNr, 4) = m_EMU_System.ReadPrivateProfileString("System" & m_Systems.ToString, "Kundennummer", m_SoftwareVariante)

                            SetRangeStd(ObjWs.Cells(m_RowNr, 5))
                            ' Column 5: a trimmed action log longer than 20 characters counts as
                            ' present ("X"). Anything of 20 characters or fewer, including an
                            ' empty result after a failed download, gives "N" and marks both the
                            ' cell and the name red.
                            If m_ActionResults.Length > 20 Then
                                ObjWs.Cells(m_RowNr, 5) = "X"
                            Else
                                ObjWs.Cells(m_RowNr, 5) = "N"
                                SetRangeRed(ObjWs.Cells(m_RowNr, 5))
                                SetRangeRed(ObjWs.Cells(m_RowNr, 1))
                            End If

                            'Action/Error 6
                            SetRangeStd(ObjWs.Cells(m_RowNr, 6))
                            ' Column 6 works the other way round: an error log longer than 20
                            ' characters shows "X" and marks red, while a short or empty one shows
                            ' "N".
                            If m_ErrorResults.Length > 20 Then
                                ObjWs.Cells(m_RowNr, 6) = "X"
                                SetRangeRed(ObjWs.Cells(m_RowNr, 6))
                                SetRangeRed(ObjWs.Cells(m_RowNr, 1))
                            Else
                                ObjWs.Cells(m_RowNr, 6) = "N"
                            End If

                            'Art 7
                            SetRangeStd(ObjWs.Cells(m_RowNr, 7))
                            ' UpdateTyp is read from the Global section and defaults to "0". It
                            ' selects the thresholds for column 8 and the reference check for
                            ' column 9.
                            Dim m_UpdateArt As String = m_EMU_System.ReadPrivateProfileString("Global", "UpdateTyp", m_SoftwareVariante)
                            m_UpdateArt = IIf(m_UpdateArt = "", "0", m_UpdateArt)
                            ObjWs.Cells(m_RowNr, 7) = m_UpdateArt

                            'Letzer Versuch 8 Import Daten 8
                            SetRangeDate(ObjWs.Cells(m_RowNr, 8))
                            ' A missing or unparsable LastTryUpdate becomes 1.1.2000, which every
                            ' threshold below flags as overdue.
                            If IsDate(m_EMU_System.ReadPrivateProfileString("System" & m_Systems.ToString, "LastTryUpdate", m_SoftwareVariante)) Then
                                m_LastControlUpdateDatum = CType(m_EMU_System.ReadPrivateProfileString("System" & m_Systems.ToString, "LastTryUpdate", m_SoftwareVariante), DateTime)
                            Else
                                m_LastControlUpdateDatum = CType("1.1.2000", DateTime)
                            End If
                            ObjWs.Cells(m_RowNr, 8) = m_LastControlUpdateDatum

                            ' The last try is overdue at least 1 day old for type "1", at least 2
                            ' days old for type "2", and at least 18 hours old otherwise. For
                            ' example, with type "0", a try 19 hours ago turns column 8 and the
                            ' name red.
                            Select Case m_UpdateArt
                                Case "1"
                                    If m_LastControlUpdateDatum <= (Now.AddDays(-1)) Then
                                        'Warnwenn älter als 1 Tag
                                        SetRangeRed(ObjWs.Cells(m_RowNr, 8))
                                        SetRangeRed(ObjWs.Cells(m_RowNr, 1))
                                    Else
                                        'alles Okay
                                    End If
                                Case "2"
                                    If m_LastControlUpdateDatum <= (Now.AddDays(-2)) Then
                                        'Warnwenn älter als 2 Tage
                                        SetRangeRed(ObjWs.Cells(m_RowNr, 8))
                                        SetRangeRed(ObjWs.Cells(m_RowNr, 1))
                                    Else
                                        'alles Okay
                                    End If
                                Case Else
                                    If m_LastControlUpdateDatum <= (Now.AddHours(-18)) Then
                                        'Warnwenn älter als 18 Stunden
                                        SetRangeRed(ObjWs.Cells(m_RowNr, 8))
                                        SetRangeRed(ObjWs.Cells(m_RowNr, 1))
                                    Else
                                        'alles Okay
                                    End If
                            End Select

                            'Letzter Erfolg 9 Import Daten 9 
                            SetRangeDate(ObjWs.Cells(m_RowNr, 9))
                            ' Column 9 compares the last successful update with the general update
                            ' date from row 3.
                            If IsDate(m_EMU_System.ReadPrivateProfileString("System" & m_Systems.ToString, "LastPositivUpdate", m_SoftwareVariante)) Then
                                m_LastControlUpdateDatum = CType(m_EMU_System.ReadPrivateProfileString("System" & m_Systems.ToString, "LastPositivUpdate", m_SoftwareVariante), DateTime)
                            Else
                                m_LastControlUpdateDatum = CType("1.1.2000", DateTime)
                            End If
                            ObjWs.Cells(m_RowNr, 9) = m_LastControlUpdateDatum

                            ' Stays at 1.1.2000 unless the column 9 check succeeds below; the
                            ' workstation checks run only when it ends up later than the general
                            ' update date.
                            Dim m_PositivInThisRoundUpdated As DateTime = CType("1.1.2000", DateTime)

                            ' Type "1" is judged only once the general update is more than a day
                            ' old. With that update at 08:00 yesterday and now 12:00 today, a
                            ' success at or before 08:00 yesterday turns red, while a later one is
                            ' stored in m_PositivInThisRoundUpdated.
                            If m_UpdateArt = "1" Then
                                'Wenn keine LastUpdateDate vorhalden ist ,ein Tag muss darum abgezogen werden.
                                If m_LasAllgemeineUpdateDatum.AddDays(1) < Now Then
                                    If m_LasAllgemeineUpdateDatum >= m_LastControlUpdateDatum Then
                                        'Fehler wenn LastUpdateDate (Das ist das Update das Kunden bekommen sollen) größer als Kunden Letztes Update ist
                                        SetRangeRed(ObjWs.Cells(m_RowNr, 9))
                                        SetRangeRed(ObjWs.Cells(m_RowNr, 1))
                                    Else
                                        m_PositivInThisRoundUpdated = m_LastControlUpdateDatum
                                    End If
                                End If
                            ElseIf m_UpdateArt = "2" Then
                                ' Type "2" waits two days and only marks red. It never sets
                                ' m_PositivInThisRoundUpdated, so workstations of type "2" systems
                                ' are never marked.
                                If m_LasAllgemeineUpdateDatum.AddDays(2) < Now Then
                                    If m_LasAllgemeineUpdateDatum >= m_LastControlUpdateDatum Then
                                        'Fehler wenn LastUpdateDate (Das ist das Update das Kunden bekommen sollen) größer als Kunden Letztes Update ist
                                        SetRangeRed(ObjWs.Cells(m_RowNr, 9))
                                        SetRangeRed(ObjWs.Cells(m_RowNr, 1))
                                    End If
                                End If
                            Else
                                ' Any other type is judged at once, with no waiting period.
                                If m_LasAllgemeineUpdateDatum >= m_LastControlUpdateDatum Then
                                    'Fehler wenn LastUpdateDate (Das ist das Update das Kunden bekommen sollen) größer als Kunden Letztes Update ist
                                    SetRangeRed(ObjWs.Cells(m_RowNr, 9))
                                    SetRangeRed(ObjWs.Cells(m_RowNr, 1))
                                Else
                                    m_PositivInThisRoundUpdated = m_LastControlUpdateDatum
                                End If

                            End If

                            'Sicherung Art 10
                            SetRangeStd(ObjWs.Cells(m_RowNr, 10))
                            ' SaveTyp, from the Global section with default "0", chooses the
                            ' backup thresholds for columns 11 and 12.
                            Dim m_SicherungsArt As String = m_EMU_System.ReadPrivateProfileString("Global", "SaveTyp", m_SoftwareVariante)
                            m_SicherungsArt = IIf(m_SicherungsArt = "", "0", m_SicherungsArt)
                            ObjWs.Cells(m_RowNr, 10) = m_SicherungsArt

                            'Letzte positive Sicherung Nacht Import Daten 11
                            SetRangeDate(ObjWs.Cells(m_RowNr, 11))
                            If IsDate(m_EMU_System.ReadPrivateProfileString("System" & m_Systems.ToString, "LastPositivSicherungNacht", m_SoftwareVariante)) Then
                                m_LastControlUpdateDatum = CType(m_EMU_System.ReadPrivateProfileString("System" & m_Systems.ToString, "LastPositivSicherungNacht", m_SoftwareVariante), DateTime)
                            Else
                                m_LastControlUpdateDatum = CType("1.1.2000", DateTime)
                            End If
                            ObjWs.Cells(m_RowNr, 11) = m_LastControlUpdateDatum

                            Select Case m_SicherungsArt

                                Case "1"
                                    ' Night backup for types "1" and "2" is compared by calendar
                                    ' day and turns red when older than yesterday. For example, a
                                    ' run the day before yesterday at 23:59 is red, while one
                                    ' yesterday at 00:01 is fine.
                                    If m_LastControlUpdateDatum.Date < Now.Date.AddDays(-1) Then
                                        SetRangeRed(ObjWs.Cells(m_RowNr, 11))
                                        SetRangeRed(ObjWs.Cells(m_RowNr, 1))
                                    Else
                                        'alles Okay
                                    End If
                                Case "2"
                                    If m_LastControlUpdateDatum.Date < Now.Date.AddDays(-1) Then
                                        SetRangeRed(ObjWs.Cells(m_RowNr, 11))
                                        SetRangeRed(ObjWs.Cells(m_RowNr, 1))
                                    Else
                                        'alles Okay
                                    End If
                                Case Else
                                    ' Other types need a night backup dated today; yesterday's is
                                    ' already red.
                                    If m_LastControlUpdateDatum.Date <> Now.Date Then
                                        SetRangeRed(ObjWs.Cells(m_RowNr, 11))
                                        SetRangeRed(ObjWs.Cells(m_RowNr, 1))
                                    Else
                                        'alles Okay
                                    End If
                            End Select

                            'Letzte positive Sicherung Mittag Import Daten 12
                            SetRangeDate(ObjWs.Cells(m_RowNr, 12))

                            If IsDate(m_EMU_System.ReadPrivateProfileString("System" & m_Systems.ToString, "LastPositivSicherungMittag", m_SoftwareVariante)) Then
                                m_LastControlUpdateDatum = CType(m_EMU_System.ReadPrivateProfileString("System" & m_Systems.ToString, "LastPositivSicherungMittag", m_SoftwareVariante), DateTime)
                            Else
                                m_LastControlUpdateDatum = CType("1.1.2000", DateTime)
                            End If
                            ObjWs.Cells(m_RowNr, 12) = m_LastControlUpdateDatum

                            Select Case m_SicherungsArt
                                Case "1"
                                    ' Midday backup for types "1" and "2" turns red when older
                                    ' than 48 hours, measured to the current time rather than by
                                    ' calendar day.
                                    If m_LastControlUpdateDatum < Now.AddDays(-2) Then
                                        'laut time Fehler
                                        '  Warnwenn älter als 2 Tage
                                        SetRangeRed(ObjWs.Cells(m_RowNr, 12))
                                        SetRangeRed(ObjWs.Cells(m_RowNr, 1))
                                    Else
                                        'alles Okay
                                    End If
                                Case "2"
                                    If m_LastControlUpdateDatum < Now.AddDays(-2) Then
                                        'laut time Fehler
                                        '  Warnwenn älter als 2 Tage
                                        SetRangeRed(ObjWs.Cells(m_RowNr, 12))
                                        SetRangeRed(ObjWs.Cells(m_RowNr, 1))
                                    Else
                                        'alles Okay
                                    End If
                                Case Else
                                    ' For other types, the midday backup turns red when it is at
                                    ' least 24 hours old.
                                    If m_LastControlUpdateDatum <= Now.AddHours(-24) Then
                                        'laut time Fehler
                                        '  Warnwenn älter als 1 Tag
                                        SetRangeRed(ObjWs.Cells(m_RowNr, 12))
                                        SetRangeRed(ObjWs.Cells(m_RowNr, 1))
                                    Else
                                        'alles Okay
                                    End If
                            End Select


                            '-------------------------------------------------------------------------------------
                            '#######################################################################################
                            '- Neues System. Control Arbeitsplätze beginn
                            '#######################################################################################
                            Dim m_Text As String


                            'nach dem Arbeitsplatz suchen
                            m_Text = My.Computer.FileSystem.ReadAllText(m_SoftwareVariante, System.Text.Encoding.Default)
                            Dim m_ControlArray() As String = Nothing

                            Dim ControlKey As String = "Arbeitsplatz"
                            ' The info ini text is split at each "Arbeitsplatz". Element 0 is the
                            ' text before the first occurrence, and each later element continues a
                            ' workstation section name.
                            Call m_EMU_System.EMSplit(m_Text, m_ControlArray, ControlKey)

                            'Von Spalte 13 bis 52 
                            m_SpalteNr = 13


                            ' From element 1 on, elements beginning with "Dummy" are skipped; the
                            ' others are cut to their first 12 characters and prefixed with the
                            ' key again to form the section name. An element shorter than 5 or 12
                            ' characters makes Substring throw, which ends the run in the outer
                            ' Catch.
                            For DurchlaufzahlInt32 As Int32 = 1 To m_ControlArray.GetUpperBound(0)

                                'ob noch Control_Arbeitsplatz vorhanden ist!
                                If m_ControlArray(DurchlaufzahlInt32).Substring(0, 5) <> "Dummy" Then
                                    'weil 12 Kommt PFAD 1 Kommt
                                    m_ControlArray(DurchlaufzahlInt32) = ControlKey & m_ControlArray(DurchlaufzahlInt32).Substring(0, 12)
                                    ' Each workstation takes four columns (PC, USER, last try,
                                    ' last success), so columns 13 to 52 (M to AZ) hold ten. The
                                    ' eleventh finds m_SpalteNr at 53, opens a new row, carries
                                    ' over columns 1 to 12 from the row above, and starts again at
                                    ' column 13.
                                    If m_SpalteNr > 52 Then
                                        ' Fängt seine Zeile von vorne an!
                                        m_RowNr = m_RowNr + 1
                                        For n As Int32 = 1 To 12
                                            ObjWs.Cells(m_RowNr, n) = ObjWs.Cells(m_RowNr - 1, n)
                                        Next
                                        m_SpalteNr = 13
                                    End If

                                    SetRangeStd(ObjWs.Cells(m_RowNr, m_SpalteNr))
                                    ' PC and USER are read from the workstation's own section in
                                    ' the info file.
                                    ObjWs.Cells(m_RowNr, m_SpalteNr) = m_EMU_System.ReadPrivateProfileString(m_ControlArray(DurchlaufzahlInt32), "PC", m_SoftwareVariante)
                                    m_SpalteNr = m_SpalteNr + 1
                                    SetRangeStd(ObjWs.Cells(m_RowNr, m_SpalteNr))

                                    ObjWs.Cells(m_RowNr, m_SpalteNr) = m_EMU_System.ReadPrivateProfileString(m_ControlArray(DurchlaufzahlInt32), "USER", m_SoftwareVariante)
                                    m_SpalteNr = m_SpalteNr + 1
                                    SetRangeDate(ObjWs.Cells(m_RowNr, m_SpalteNr))

                                    If IsDate(m_EMU_System.ReadPrivateProfileString(m_ControlArray(DurchlaufzahlInt32), "LastTryUpdate", m_SoftwareVariante)) Then
                                        m_LastControlUpdateDatum = CType(m_EMU_System.ReadPrivateProfileString(m_ControlArray(DurchlaufzahlInt32), "LastTryUpdate", m_SoftwareVariante), DateTime)
                                    Else
                                        m_LastControlUpdateDatum = CType("1.1.2000", DateTime)
                                    End If
                                    ObjWs.Cells(m_RowNr, m_SpalteNr) = m_LastControlUpdateDatum
                                    m_SpalteNr = m_SpalteNr + 1

                                    ' Kept for the comparison below, because
                                    ' m_LastControlUpdateDatum is reused for the success date.
                                    Dim LastTryUpdate As DateTime = m_LastControlUpdateDatum

                                    SetRangeDate(ObjWs.Cells(m_RowNr, m_SpalteNr))

                                    If IsDate(m_EMU_System.ReadPrivateProfileString(m_ControlArray(DurchlaufzahlInt32), "LastPositivUpdate", m_SoftwareVariante)) Then
                                        m_LastControlUpdateDatum = CType(m_EMU_System.ReadPrivateProfileString(m_ControlArray(DurchlaufzahlInt32), "LastPositivUpdate", m_SoftwareVariante), DateTime)
                                    Else
                                        m_LastControlUpdateDatum = CType("1.1.2000", DateTime)
                                    End If

                                    ObjWs.Cells(m_RowNr, m_SpalteNr) = m_LastControlUpdateDatum

                                    ' The workstation is judged only if the system succeeded after
                                    ' the general update in this round. If it tried later than
                                    ' that success, but its own last success is neither later than
                                    ' it nor after the AP update date, its success cell turns red
                                    ' and the name turns yellow unless already red.
                                    Dim LastPositivUpdate As DateTime = m_LastControlUpdateDatum


                                    'Letzter Erfolg

                                    If m_PositivInThisRoundUpdated > m_LasAllgemeineUpdateDatum Then

                                        If LastTryUpdate > m_PositivInThisRoundUpdated Then
                                            'Hat er es in diesem Durchlauf versucht? Wenn ja dann ist alles okay
                                            If (LastPositivUpdate > m_PositivInThisRoundUpdated) Then
                                                'Hat funktioniert, in diesem Lauf
                                            Else
                                                'letzter Versuch funktionierte nicht,
                                                If LastPositivUpdate > m_LasApUpdateDatum Then
                                                    'hat funktioniert, holt aber den alten Stand 
                                                Else
                                                    ' m_SpalteNr still points at the success column
                                                    ' here; it moves on only after this check.
                                                    SetRangeRed(ObjWs.Cells(m_RowNr, m_SpalteNr))
                                                    SetRangeYellowIfNotRed(ObjWs.Cells(m_RowNr, 1))
                                                End If
                                            End If
                                        Else
                                            'hat heute noch nicht versucht, da noch zu früh zugreifen
                                        End If
                                    Else
                                        'über die letzten Lauf hat geklappt
                                    End If
                                    m_SpalteNr = m_SpalteNr + 1

                                End If
                                'This Dummy ist ! Prüfen

                            Next
                            'Ende des Schleifenzähler 12 für jeden durchläfe
                        End If

                    Next
                End If


                ' CreateDirectory returns the existing folder, so GetFiles lists the customer's
                ' files. Any file not written for more than 10 days is deleted, including
                ' downloads from earlier runs, except names containing Muster_ServiceBackLast.
                For Each Datei As IO.FileInfo In IO.Directory.CreateDirectory(m_Kunde).GetFiles
                    'nur Dateien löschen, die älter als 10 Tage sind.
                    If (Datei.LastWriteTime.AddDays(10) < Now) Then
                        If Datei.Name.Contains("Muster_ServiceBackLast") Then
                            'hier sollte die Muster Datei bleiben!
                        Else
                            System.IO.File.Delete(Datei.FullName)
                        End If
                    End If
                Next
            Next

            ' Columns A to AZ cover all 52 written columns, from the header to the tenth
            ' workstation. The workbook is saved in place and then closed without a second save.
            ObjWb.ActiveSheet.Cells.Select()
            ObjWb.ActiveSheet.Columns("A:AZ").AutoFit()
            ObjWb.Save()
            ObjWb.Close(SaveChanges:=False)

            '--5. Excel schließen
            Marshal.ReleaseComObject(ObjWb)
            ' The workbook's COM reference is released before Excel is told to quit, and the
            ' application object is released last.
            ObjExcel.Quit()

            Marshal.ReleaseComObject(ObjExcel)
        Catch ex As Exception
            ' Any exception in the run lands here: the time goes to B2_Error and the full
            ' exception text, including the stack trace, to B2_Error2.
            SaveSetting("Jumasxp", "Dienst1", "B2_Error", Now.ToString())
            SaveSetting("Jumasxp", "Dienst1", "B2_Error2", ex.ToString())
        End Try

        ' Written after a normal end and after a caught exception, but not after the early returns
        ' for unparsable dates.
        SaveSetting("Jumasxp", "Dienst1", "B3_END_ProviderCopyDataFromWeb", Now.ToString())


    End Sub


    ''' <summary>
    ''' Excel's Color value is red + 256·green + 65536·blue. These helpers pass fixed values: 255 is
    ''' pure red, and 65535 is red plus green, which gives yellow.
    ''' </summary>
    Public Sub SetRangeGreen(TheRange As Excel.Range)
        ' Hellgrün
        SetRangeColor(TheRange, 5287936)
    End Sub

    Public Sub SetRangeRed(TheRange As Excel.Range)
        ' Rot
        SetRangeColor(TheRange, 255)
    End Sub


    ''' <summary>
    ''' Reads back the colour first, so a cell already marked red keeps that mark. It is used on the
    ''' name cell, which earlier checks may have turned red.
    ''' </summary>
    Public Sub SetRangeYellowIfNotRed(TheRange As Excel.Range)
        ' Gelb
        If TheRange.Interior.Color <> 255 Then
            SetRangeColor(TheRange, 65535)
        End If
    End Sub

    Public Sub SetRangeColor(TheRange As Excel.Range, TheColorInt32 As Int32)
        TheRange.Interior.Color = TheColorInt32
    End Sub

    Public Sub SetRangeDate(TheRange As Excel.Range)
    End Sub

    ''' <summary>
    ''' Resets alignment, wrapping and font to a fixed standard. Interior is untouched, so a colour
    ''' set before the call survives.
    ''' </summary>
    Public Sub SetRangeStd(TheRange As Excel.Range)

        With TheRange
            .HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignLeft
            .VerticalAlignment = Microsoft.Office.Interop.Excel.XlVAlign.xlVAlignCenter
            .WrapText = True
            .Orientation = 0
            .AddIndent = False
            .IndentLevel = 0
            .ShrinkToFit = False
            .ReadingOrder = Microsoft.Office.Interop.Excel.XlReadingOrder.xlContext
            .MergeCells = False
        End With

        With TheRange.Font
            .Name = "Calibri"
            .FontStyle = "Standard"
            .Size = 12
            .Strikethrough = False
            .Superscript = False
            .Subscript = False
            .OutlineFont = False
            .Shadow = False
            .Underline = Microsoft.Office.Interop.Excel.XlUnderlineStyle.xlUnderlineStyleNone
            .ThemeColor = Microsoft.Office.Interop.Excel.XlThemeColor.xlThemeColorLight1
            .TintAndShade = 0
            .ThemeFont = Microsoft.Office.Interop.Excel.XlThemeFont.xlThemeFontNone
        End With

    End Sub


End Class
