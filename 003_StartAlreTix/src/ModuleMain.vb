Imports System.IO
Imports System.Net
Imports System.IO.Compression

Module ModuleMain

    Public StartAlretixNetCurrentExe As FileInfo
    Public StartAlretixNetCurrentFolder As DirectoryInfo
    Public MyApplicationPath As DirectoryInfo
    Public m_client As WebClient
    Public MyVersion As String
    Public LastOnlineVersion As String
    Public OnlineVersionInfos As Dictionary(Of String, String)


    Public localAlreTixXpPath As DirectoryInfo

    Sub Main()

        Try

            ' Before anything else, every other running process named "Start AlreTix" is killed so
            ' only this instance goes on; errors while listing or killing processes are ignored.
            checkSingleInstance()

            MyApplicationPath = New DirectoryInfo(My.Application.Info.DirectoryPath)
            ' The one WebClient is shared by DownLoadFile and DownLoadString, so it must exist
            ' before GetOnlineversionInfos and CheckMyUpdate run.
            m_client = New WebClient

            ' This must run before CheckMyUpdate, which reads OnlineVersionInfos; both of its
            ' paths assign the dictionary, so the ContainsKey call there never meets Nothing.
            GetOnlineversionInfos()

            If CheckMyUpdate() = True Then

                ' CheckMyUpdate returns True only after the updater process was started, so this
                ' instance ends itself and leaves the application folder to the updater.
                System.Diagnostics.Process.GetCurrentProcess().Kill()

                Exit Sub

            End If

            Dim frm As New StartAlreTixNetExt.frm_Main(MyApplicationPath.FullName)


            frm.ShowDialog()

            ' The default "True" means that when the setting has never been written, the
            ' old-install check runs. It keeps running on later starts until
            ' UninstallOldStartAlretixNet finds no matching uninstall entry and stores "False".
            If GetSetting("JUMASXP", "Settings", "IsPreviousStartAlretixInstalled", "True") = "True" Then
                UninstallOldStartAlretixNet()
            End If

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try


    End Sub


    Private Sub GetOnlineversionInfos()
        Try

            ' A failed download returns "" rather than throwing, which is what sends the code to
            ' the local VersionInfo.txt.
            Dim versionText As String = DownLoadString("https://update.example/StartAlretix/VersionInfo.txt")

            If String.IsNullOrEmpty(versionText) = True Then

                versionText = GetLocalUpdateDataVersionTxt()

            End If

            ' Splitting on both CR and LF with empty entries removed handles files with CRLF or LF
            ' line ends alike.
            Dim lines As String() = versionText.Split(vbCrLf.ToCharArray, StringSplitOptions.RemoveEmptyEntries)

            OnlineVersionInfos = New Dictionary(Of String, String)
            For Each line As String In lines.Where(Function(x) x.Contains(":"))
                OnlineVersionInfos(line.Split(":"c)(0)) = line.Split(":"c)(1)
            Next
        Catch ex As Exception
            OnlineVersionInfos = New Dictionary(Of String, String)
        End Try
    End Sub

    Private Function CheckMyUpdate() As Boolean
        Try
            If OnlineVersionInfos.ContainsKey("StartAlretix") = False Then
                Return False
            End If
            Dim LastOnlineVersionStartAlretix As New Version(OnlineVersionInfos("StartAlretix").Trim)

            If My.Application.Info.Version.CompareTo(LastOnlineVersionStartAlretix) < 0 Then

                Dim myUpdaterDir As New DirectoryInfo(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "StartAlretixUpdater"))

                ' The folder is deleted and created again because ZipFile.ExtractToDirectory
                ' throws when a file it would write already exists.
                If myUpdaterDir.Exists() Then
                    myUpdaterDir.Delete(True)
                End If

                myUpdaterDir.Create()

                Dim myUpdaterZip As New FileInfo(Path.Combine(myUpdaterDir.FullName, "StartAlretixUpdater.zip"))

                Dim ZipBuf = DownLoadFile("https://update.example/StartAlretix/StartAlretixUpdater.zip")

                File.WriteAllBytes(myUpdaterZip.FullName, ZipBuf)

                ZipFile.ExtractToDirectory(myUpdaterZip.FullName, myUpdaterDir.FullName)

                Dim UpdateDirectory As New DirectoryInfo(Path.Combine(myUpdaterDir.FullName, "Downloads"))

                If Not UpdateDirectory.Exists Then
                    UpdateDirectory.Create()
                Else
                    UpdateDirectory.Delete(True)
                    UpdateDirectory.Create()
                End If

                Dim UpdateBuf = DownLoadFile("https://update.example/StartAlretix/StartAlretix" & LastOnlineVersionStartAlretix.ToString & ".zip")

                ' A null download or one shorter than 100 bytes is treated as failed, and the zip
                ' is read from the local folder named in the registry instead. If that read fails
                ' too, UpdateBuf stays Nothing, WriteAllBytes throws, and the outer Catch returns
                ' False.
                If UpdateBuf Is Nothing OrElse UpdateBuf.Count < 100 Then
                    UpdateBuf = GetStartAlretixZip()
                End If

                Dim UpdateZip = New FileInfo(Path.Combine(UpdateDirectory.FullName, "StartAlretix" & LastOnlineVersionStartAlretix.ToString & ".zip"))

                File.WriteAllBytes(UpdateZip.FullName, UpdateBuf)


                Dim UpdateTempExtractionDirectory As New DirectoryInfo(MyApplicationPath.FullName & "Temp")

                ' A failed delete is ignored here. Leftover files can then make the extraction
                ' below throw, and the outer Catch turns that into False.
                Try
                    If UpdateTempExtractionDirectory.Exists Then
                        UpdateTempExtractionDirectory.Delete(True)
                    End If
                Catch ex As Exception

                End Try

                UpdateTempExtractionDirectory.Create()

                ZipFile.ExtractToDirectory(UpdateZip.FullName, UpdateTempExtractionDirectory.FullName)

                Dim UpdaterExe = New FileInfo(Path.Combine(myUpdaterDir.FullName, "StartAlretixUpdater.exe"))

                ' This modal message blocks until the user closes it, and only after that is the
                ' updater started.
                Call New StartAlreTixNetExt.frm_UpdateMessage().ShowDialog()

                Try
                    ' The application folder is passed in quotes as the updater's only argument,
                    ' so paths that contain spaces stay whole.
                    System.Diagnostics.Process.Start(UpdaterExe.FullName, """" & MyApplicationPath.FullName & """")
                Catch ex As Exception
                    Return False
                End Try

                Return True

            Else
                Return False
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Any failure, such as a missing "StartAlretix" key or text that does not parse as a version,
    ''' counts as current and gives True.
    ''' </summary>
    Private Function IsAlreTixStartUpdateCurrent() As Boolean
        Try
            Dim startAlretixNewestVersion As New Version(OnlineVersionInfos("StartAlretix").Trim)

            If My.Application.Info.Version.CompareTo(startAlretixNewestVersion) < 0 Then
                Return False
            Else
                Return True
            End If

        Catch ex As Exception
            Return True
        End Try
    End Function

    Private Sub checkSingleInstance()

        Try

            Dim processes As IEnumerable(Of Process) = Process.GetProcesses.Where(Function(f) f.ProcessName = "Start AlreTix")

            For Each theProcess As Process In processes

                If Not theProcess.Id = Process.GetCurrentProcess.Id Then
                    theProcess.Kill()
                End If

            Next

        Catch ex As Exception

        End Try

    End Sub

    Private Function DownLoadFile(ByVal Address As String) As Byte()
        Try
            ' Validate SSL server certificates.
            ServicePointManager.Expect100Continue = True
            ' These ServicePointManager settings are process-wide, so they are set again before
            ' each download.
            ServicePointManager.SecurityProtocol = System.Net.SecurityProtocolType.Tls12
            ServicePointManager.ServerCertificateValidationCallback = AddressOf ValidateServerCertificate
            Return m_client.DownloadData(Address)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Private Function DownLoadString(ByVal Address As String) As String
        Try
            ' Validate SSL server certificates.
            ServicePointManager.Expect100Continue = True
            ServicePointManager.SecurityProtocol = System.Net.SecurityProtocolType.Tls12
            ServicePointManager.ServerCertificateValidationCallback = AddressOf ValidateServerCertificate
            Return m_client.DownloadString(Address)
        Catch ex As Exception
            Return ""
        End Try
    End Function

    Private Sub UninstallOldStartAlretixNet()

        Dim subkeyName As String = "SOFTWARE\Microsoft\Windows\CurrentVersion\Uninstall"

        Dim foundOldStartAlreTixNet As Boolean = False

        Try

            Using regkey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(subkeyName)

                ' When the Uninstall key is missing, the empty array skips the loop and
                ' "IsPreviousStartAlretixInstalled" is stored as "False".
                Dim subkeyNames As String() = If(regkey Is Nothing, New String() {}, regkey.GetSubKeyNames())

                Dim Subkey As String

                For Each Subkey In subkeyNames

                    Using oSubKey As Microsoft.Win32.RegistryKey = regkey.OpenSubKey(Subkey)

                        Dim sShortcutFileName As String = CStr(oSubKey.GetValue("ShortcutFileName"))

                        Dim sUninstallString As String = CStr(oSubKey.GetValue("UninstallString"))

                        If sShortcutFileName = "Start AlreTix Net" Then

                            foundOldStartAlreTixNet = True

                            Dim InstallerForm As New FormDeinstall

                            Dim p As New Process
                            p.StartInfo.FileName = "rundll32.exe"
                            ' "rundll32.exe" is removed from the stored uninstall command, and
                            ' what is left becomes the arguments for a fresh rundll32.exe process.
                            p.StartInfo.Arguments = sUninstallString.Replace("rundll32.exe", "")
                            p.Start()

                            ' The dialog opens right after the uninstaller starts and does not
                            ' wait for that process to exit.
                            InstallerForm.ShowDialog()

                        End If

                    End Using

                Next

            End Using

            SaveSetting("JUMASXP", "Settings", "IsStartAlretixInstalled", "True")

            ' The flag is cleared only when no entry matched, so after a run that launched an
            ' uninstaller the check repeats on the next start.
            If foundOldStartAlreTixNet = False Then
                SaveSetting("JUMASXP", "Settings", "IsPreviousStartAlretixInstalled", "False")
            End If

        Catch E As System.Exception
        End Try

    End Sub

    Private Function GetStartAlretixZip() As Byte()

        Try
            ' The folder is looked up lazily and shared with GetLocalUpdateDataVersionTxt. If it
            ' stays Nothing, FullName throws and this Catch returns Nothing.
            If localAlreTixXpPath Is Nothing Then
                GetlocalAlreTixXpPath()
            End If

            Return File.ReadAllBytes(Path.Combine(localAlreTixXpPath.FullName, "StartAlretix.zip"))

        Catch ex As Exception
            Return Nothing
        End Try

    End Function

    Private Function GetLocalUpdateDataVersionTxt() As String

        Try
            If localAlreTixXpPath Is Nothing Then
                GetlocalAlreTixXpPath()
            End If

            Return File.ReadAllText(Path.Combine(localAlreTixXpPath.FullName, "VersionInfo.txt"))

        Catch ex As Exception
            Return ""
        End Try

    End Function


#Region " ssl problem "

    Private Sub GetlocalAlreTixXpPath()

        Try
            ' When the setting is missing or not a valid path, the exception is swallowed and the
            ' field stays Nothing. The callers' Catch blocks then return their empty results.
            localAlreTixXpPath = New DirectoryInfo(GetSetting("JUMASXP", "PfadDefinition", "SoftwareApp", ""))
        Catch ex As Exception
        End Try

    End Sub

    Private Function ValidateServerCertificate(ByVal sender As Object, ByVal certification As System.Security.Cryptography.X509Certificates.X509Certificate, ByVal chain As System.Security.Cryptography.X509Certificates.X509Chain, ByVal policyErrors As System.Net.Security.SslPolicyErrors) As Boolean

        ' A server certificate is accepted only when the platform reported no policy errors,
        ' meaning no name mismatch, chain error or missing certificate.
        Return policyErrors = System.Net.Security.SslPolicyErrors.None

    End Function
#End Region

End Module
