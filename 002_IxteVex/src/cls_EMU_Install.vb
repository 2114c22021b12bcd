' Keeps three helper programs on a workstation current by comparing each installed executable's
' file version with a version recorded in a profile file, and reinstalling from a web server when
' the recorded one is higher or the executable is absent. The Decide_ and TestIf methods do the
' existence and version check and then call the matching install method. That method backs up and
' empties the program folder, downloads a file list, fetches each listed file into the folder, and
' stores the UNC path and file version through SaveSetting. Every step also writes a timestamped
' SaveSetting key under one application and section, so the registry shows how far the last run
' got. The StartAlreTixKundenUpdateAll path reports as well into two StringBuilders supplied by
' the caller, and IsInsideFolder screens every list entry so downloads land only under the target
' folder.
Option Compare Text

Imports System.Data.SqlClient
Imports System.IO
Imports Microsoft.Win32


''' <summary>
''' Checks and installs three helper programs: StandardTextPrepare, AlreTixKundenUpdateAll and
''' StartAlreTixKundenUpdateAll. Each install follows the same order. It backs up the app folder to
''' "&lt;folder&gt;temp", empties the folder, downloads the server's file list, downloads each
''' listed file, and records path and version in the registry.
''' </summary>
Public Class cls_EMU_Install

    ''' <summary>
    ''' Each instance creates these four helpers once, and all check and install methods share them;
    ''' every folder path, list path and server location used below comes from their properties.
    ''' </summary>
    Private m_EMU_WebConnection As New cls_EMU_WebConnection(True)
    Private m_EMU_System As New cls_EMU_System
    Private m_EMU_NetConnection As New cls_EMU_NetConnection
    Private m_EMU_FileSystem As New cls_EMU_FileSystem

    ''' <summary>
    ''' True allows message boxes. Once TestIfInstallStartAlreTixUpdateAll has run, it stays False.
    ''' </summary>
    Private m_Attended As Boolean = True

    ''' <summary>
    ''' Install Or update StandardTextPrepare dazugehoerigen Dateien
    ''' </summary>
    ''' <returns>0_wenn kein Installation notwendig oder erfogreich, -1 bei Fehler bei Installation </returns>
    ''' <remarks></remarks>
    Public Function Decide_Instal_StandardTextPrepare() As Int16

        Try

            ' sAppExe drives only the existence test: an absent executable forces an install
            ' without any version comparison.
            Dim sAppExe As String = m_EMU_NetConnection.P_VCOF_NET_AppExeStandardTextPrepareExe
            Dim flagInstall As Boolean = False
            Dim returnValue As Int32 = 0

            ' SaveSetting writes under the per-user VB and VBA Program Settings registry branch,
            ' and each run overwrites the value, so these keys hold only the latest timestamp of
            ' each step.
            SaveSetting(m_EMU_System.P_CCOF_JUMASXP, m_EMU_System.P_CCOF_AlreTixUpdate, "C2021_Start_Decide_Instal_StandardTextPrepare", Now.ToString)

            ' Example: the executable exists and IsCurrent_StandardTextPrepare returns True, so
            ' flagInstall stays False and only key C2022 is written.
            If IO.File.Exists(sAppExe) Then
                If IsCurrent_StandardTextPrepare() = False Then
                    flagInstall = True
                End If
            Else
                flagInstall = True
            End If

            If flagInstall = True Then

                SaveSetting(m_EMU_System.P_CCOF_JUMASXP, m_EMU_System.P_CCOF_AlreTixUpdate, "C2023_StandardTextPrepare_HasToInstal = True", Now.ToString)

                ' Instal_StandardTextPrepare turns failures inside its Try blocks into False,
                ' which is mapped to -1 here after logging C2025.
                If Instal_StandardTextPrepare() = False Then
                    ' Übernehme Fehlermeldung von Instal_StandardTextPrepare()
                    SaveSetting(m_EMU_System.P_CCOF_JUMASXP, m_EMU_System.P_CCOF_AlreTixUpdate, "C2025_Instal_StandardTextPrepare() = False", Now.ToString)
                    returnValue = -1
                Else
                    SaveSetting(m_EMU_System.P_CCOF_JUMASXP, m_EMU_System.P_CCOF_AlreTixUpdate, "C2024_Instal_StandardTextPrepare() = True", Now.ToString)
                End If

            Else

                SaveSetting(m_EMU_System.P_CCOF_JUMASXP, m_EMU_System.P_CCOF_AlreTixUpdate, "C2022_ThisStandardTextPrepare_HasToInstal = false", Now.ToString)

            End If


            ' returnValue only ever holds 0 or -1, so narrowing it to Int16 cannot overflow.
            Return CType(returnValue, Int16)

        Catch ex As Exception

            ' Any exception, including one from a logging call or from
            ' Instal_StandardTextPrepare's unguarded first SaveSetting, yields -1 with no error
            ' key written.
            Return -1

        End Try

    End Function

    ''' <summary>
    ''' Test, ob StandardTextPrepare aktuell ist
    ''' </summary>
    ''' <returns>true_wenn aktuell false wenn alt </returns>
    ''' <remarks></remarks>
    Public Function IsCurrent_StandardTextPrepare() As Boolean

        Dim flagcurrent As Boolean = False
        Dim sNewVersion As String
        Dim sOldVersion As String

        Try

            ' The installed version comes from the executable's version resource; if the file has
            ' none, FileVersion is Nothing and ToString throws, which the Catch below turns into
            ' True.
            sNewVersion = FileVersionInfo.GetVersionInfo(m_EMU_NetConnection.P_VCOF_NET_AppExeStandardTextPrepareExe).FileVersion.ToString
            ' The comparison value is read for key LastVersionStandardTextPrepare in section
            ' Service of the profile file named by P_VCOF_NET_Services_FPN.
            sOldVersion = m_EMU_System.ReadPrivateProfileString("Service", "LastVersionStandardTextPrepare", m_EMU_NetConnection.P_VCOF_NET_Services_FPN)

            SaveSetting(m_EMU_System.P_CCOF_JUMASXP, m_EMU_System.P_CCOF_AlreTixUpdate, "C2021a_Start_Decide_Instal_StandardTextPrepare", sNewVersion)
            SaveSetting(m_EMU_System.P_CCOF_JUMASXP, m_EMU_System.P_CCOF_AlreTixUpdate, "C2021b_Start_Decide_Instal_StandardTextPrepare", sOldVersion)


            If sOldVersion <> String.Empty AndAlso New Version(sOldVersion) > New Version(sNewVersion) Then
                flagcurrent = False
            Else
                flagcurrent = True
            End If

            Return flagcurrent

        Catch ex As Exception

            ' Any failure, including a recorded string that Version cannot parse, counts as
            ' current, so a bad profile entry never triggers an install.
            Return True

        End Try

    End Function

    ''' <summary>
    ''' Installiert StandardTextPrepare dazugehoerigen Dateien
    ''' </summary>
    ''' <returns>true_wenn OK, false_bei Fehlern </returns>
    ''' <remarks></remarks>
    Public Function Instal_StandardTextPrepare() As Boolean

        Dim sAppExe As String = m_EMU_NetConnection.P_VCOF_NET_AppExeStandardTextPrepareExe

        ' This logging call sits outside both Try blocks, so an exception from it leaves the
        ' method instead of returning False.
        SaveSetting("JUMASXP", "AlreTixUpdate", "C2031_Start_Instal_StandardTextPrepare", Now.ToString)
        Try
            ' Backup phase. An old backup folder is removed first because File.Copy without the
            ' overwrite flag throws when the target file already exists; the one-second pause
            ' follows that delete before the folder is created again.
            If Directory.Exists(m_EMU_NetConnection.P_VCOF_NET_AppDirStandardTextPrepare & "temp") Then
                Directory.Delete(m_EMU_NetConnection.P_VCOF_NET_AppDirStandardTextPrepare & "temp", True)
                Threading.Thread.Sleep(1000)
            End If
            ' The backup folder is a sibling named by appending temp to the folder path, so the
            ' path must have no trailing separator: C:\Apps\STP becomes C:\Apps\STPtemp.
            Directory.CreateDirectory(m_EMU_NetConnection.P_VCOF_NET_AppDirStandardTextPrepare & "temp")
            If Directory.Exists(m_EMU_NetConnection.P_VCOF_NET_AppDirStandardTextPrepare) Then
                ' All files in all subfolders are listed up front, before anything is deleted.
                Dim dateiArray() As String = Directory.GetFiles(m_EMU_NetConnection.P_VCOF_NET_AppDirStandardTextPrepare, "*", SearchOption.AllDirectories)
                Dim temppath As String
                For Each Datei As String In dateiArray
                    ' String.Replace swaps the folder prefix, ordinal and case-sensitive:
                    ' C:\Apps\STP\sub\a.dll becomes C:\Apps\STPtemp\sub\a.dll.
                    temppath = Datei.Replace(m_EMU_NetConnection.P_VCOF_NET_AppDirStandardTextPrepare, m_EMU_NetConnection.P_VCOF_NET_AppDirStandardTextPrepare & "temp")
                    ' File.Copy does not create folders, so each subfolder is created in the
                    ' backup before its files are copied.
                    Directory.CreateDirectory(Path.GetDirectoryName(temppath))
                    File.Copy(Datei, temppath)
                Next
                ' The live folder is deleted and recreated empty only after every copy succeeded;
                ' a copy failure jumps to the Catch with the live folder untouched and the backup
                ' holding a partial copy.
                Directory.Delete(m_EMU_NetConnection.P_VCOF_NET_AppDirStandardTextPrepare, True)
                Directory.CreateDirectory(m_EMU_NetConnection.P_VCOF_NET_AppDirStandardTextPrepare)
            End If
        Catch ex As Exception
            ' Here the full exception text is stored after the timestamp under the error key, and
            ' False stops the install before anything is downloaded.
            SaveSetting("JUMASXP", "AlreTixUpdate", "C2038_Error_Instal_StandardTextPrepare", Now.ToString & " --  " & ex.ToString)
            Return False
        End Try

        Try
            ' Install phase. The file list is fetched first; Read_ClientFile_Compcrypt_FromWeb
            ' takes a server source and a local target path.
            m_EMU_WebConnection.Read_ClientFile_Compcrypt_FromWeb(m_EMU_WebConnection.P_CCON_StandardTextPrepareListe_FPN, m_EMU_NetConnection.P_VCOF_NET_StandardTextPrepareAllListe_FPN)
            ' Encoding.Default reads the list in the system's default encoding.
            Dim allLines As String = My.Computer.FileSystem.ReadAllText(m_EMU_NetConnection.P_VCOF_NET_StandardTextPrepareAllListe_FPN, System.Text.Encoding.Default)
            ' vbCrLf.ToArray splits on CR and on LF separately, and RemoveEmptyEntries drops the
            ' empty pieces between them: a.dll CRLF sub\b.dll CRLF yields two entries.
            Dim allLinesArray() As String = allLines.Split(vbCrLf.ToArray, StringSplitOptions.RemoveEmptyEntries)
            For Each oneLine As String In allLinesArray
                oneLine = oneLine.Trim
                ' Each entry is a path relative to the program folder; one that resolves outside
                ' it, such as ..\other.dll, is skipped without any log entry.
                If oneLine <> "" AndAlso IsInsideFolder(m_EMU_NetConnection.P_VCOF_NET_AppDirStandardTextPrepare, m_EMU_NetConnection.P_VCOF_NET_AppDirStandardTextPrepare & "\" & oneLine) Then
                    ' Delete, create parent folders, then download. Entry sub\b.dll is fetched as
                    ' the server folder plus /sub\b.dll.compcrypt and stored as the program folder
                    ' plus \sub\b.dll.
                    m_EMU_FileSystem.TryDeleteFile(m_EMU_NetConnection.P_VCOF_NET_AppDirStandardTextPrepare & "\" & oneLine)
                    m_EMU_FileSystem.CreateDirsToFile(m_EMU_NetConnection.P_VCOF_NET_AppDirStandardTextPrepare & "\" & oneLine)
                    m_EMU_WebConnection.Read_ClientFile_Compcrypt_FromWeb(m_EMU_WebConnection.P_CCON_StandardTextPrepare_FP & "/" & oneLine & ".compcrypt", m_EMU_NetConnection.P_VCOF_NET_AppDirStandardTextPrepare & "\" & oneLine)
                End If
            Next

            ' The end key is written before the registry update, so a failure there still leaves
            ' C39 set while the method returns False.
            SaveSetting("JUMASXP", "AlreTixUpdate", "C39_Ende_Instal_StandardTextPrepare", Now.ToString)

            ' Runs only after every listed file was fetched, so the version it records comes from
            ' the newly downloaded executable.
            SetStandardTextPrepareAllAppNameAndVersionToReg()

            Return True
        Catch ex As Exception
            ' No error key is written on this path, unlike the backup-phase Catch.
            Return False
        End Try

    End Function

    ''' <summary>
    '''fuehrt den Systempfad der ServerUpdate gestartet werden kann
    ''' Value, StandardTextPrepare_AppName 
    ''' VALUE, StandardTextPrepare_AppVersion  
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub SetStandardTextPrepareAllAppNameAndVersionToReg()

        Try

            Dim sBasicExe As String = m_EMU_NetConnection.P_VCOF_NET_AppExeStandardTextPrepareExe
            ' The registry receives the UNC form of the executable path produced by GetUNCPath,
            ' and the version is read from that same path.
            Dim sAppPathName As String = m_EMU_FileSystem.GetUNCPath(sBasicExe)
            Dim sVersion As String = FileVersionInfo.GetVersionInfo(sAppPathName).FileVersion.ToString
            ' The value names come from m_EMU_System properties and go under the same application
            ' and section as the progress keys.
            SaveSetting(m_EMU_System.P_CCOF_JUMASXP, m_EMU_System.P_CCOF_AlreTixUpdate, m_EMU_System.P_CCOF_StandardTextPreparePathName, sAppPathName)
            SaveSetting(m_EMU_System.P_CCOF_JUMASXP, m_EMU_System.P_CCOF_AlreTixUpdate, m_EMU_System.P_CCOF_StandardTextPrepareVersion, sVersion)
        Catch ex As Exception
            ' Rethrowing hands any failure to Instal_StandardTextPrepare, whose second Catch turns
            ' it into False.
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Install Or update AlreTixKundenUpdateAll dazugehoerigen Dateien
    ''' </summary>
    ''' <returns>0_wenn kein Installation notwendig oder erfogreich, -1 bei Fehler bei Installation </returns>
    ''' <remarks></remarks>
    Public Function Decide_Instal_AlreTixKundenUpdateAll() As Int16

        Try

            ' Same decision as Decide_Instal_StandardTextPrepare, applied to the
            ' AlreTixKundenUpdateAll executable, with its own set of progress keys.
            Dim globalUpdateExe As String = m_EMU_NetConnection.P_VCOF_NET_AppExeAlreTixKundenUpdateAllexe
            Dim flagInstall As Boolean = False
            Dim returnValue As Int32 = 0

            SaveSetting(m_EMU_System.P_CCOF_JUMASXP, m_EMU_System.P_CCOF_AlreTixUpdate, "C21_Start_Decide_Instal_AlreTixKundenUpdateAll", Now.ToString)

            If IO.File.Exists(globalUpdateExe) Then
                If IsCurrent_AlreTixKundenUpdateAll() = False Then
                    flagInstall = True
                End If
            Else
                flagInstall = True
            End If

            If flagInstall = True Then

                SaveSetting(m_EMU_System.P_CCOF_JUMASXP, m_EMU_System.P_CCOF_AlreTixUpdate, "C23_IsCurrentFalse_Decide_Instal_AlreTixKundenUpdateAll", Now.ToString)

                If Instal_AlreTixKundenUpdateAll() = False Then
                    ' Übernehme Fehlermeldung von Instal_AlreTixKundenUpdateAll()
                    SaveSetting(m_EMU_System.P_CCOF_JUMASXP, m_EMU_System.P_CCOF_AlreTixUpdate, "C25_HasNotInstaled_Decide_Instal_AlreTixKundenUpdateAll", Now.ToString)
                    returnValue = -1
                Else
                    SaveSetting(m_EMU_System.P_CCOF_JUMASXP, m_EMU_System.P_CCOF_AlreTixUpdate, "C24_HasInstaled_Decide_Instal_AlreTixKundenUpdateAll", Now.ToString)
                End If

            Else

                SaveSetting(m_EMU_System.P_CCOF_JUMASXP, m_EMU_System.P_CCOF_AlreTixUpdate, "C22_IsCurrentTrue_Decide_Instal_AlreTixKundenUpdateAll", Now.ToString)

            End If

            ' The end key C29 is written on both the install and skip paths, but not when an
            ' exception ends the method.
            SaveSetting(m_EMU_System.P_CCOF_JUMASXP, m_EMU_System.P_CCOF_AlreTixUpdate, "C29_Ende_Decide_Instal_AlreTixKundenUpdateAll", Now.ToString)

            Return CType(returnValue, Int16)

        Catch ex As Exception

            ' Unlike the StandardTextPrepare variant, an exception here is recorded under C28
            ' before -1 is returned.
            SaveSetting(m_EMU_System.P_CCOF_JUMASXP, m_EMU_System.P_CCOF_AlreTixUpdate, "C28_Error_Decide_Instal_AlreTixKundenUpdateAll", Now.ToString)

            Return -1

        End Try

    End Function
    ''' <summary>
    ''' Installiert AlreTixKundenUpdateAll dazugehoerigen Dateien
    ''' </summary>
    ''' <returns>true_wenn OK, false_bei Fehlern </returns>
    ''' <remarks></remarks>
    Public Function Instal_AlreTixKundenUpdateAll() As Boolean

        ' globalUpdateExe is used later as the target of the desktop shortcut.
        Dim globalUpdateExe As String = m_EMU_NetConnection.P_VCOF_NET_AppExeAlreTixKundenUpdateAllexe


        SaveSetting("JUMASXP", "AlreTixUpdate", "C31_Start_Instal_AlreTixKundenUpdateAll", Now.ToString)


        ' This kills at most one process named AlreTixKundenUpdateAll, then waits 10 s for it to
        ' exit and release its files before they are copied and deleted. The call sits outside the
        ' Try, so an exception from Process.Kill reaches the caller, and
        ' Decide_Instal_AlreTixKundenUpdateAll then returns -1.
        If KillProcessRunning("AlreTixKundenUpdateAll") = True Then
            Threading.Thread.Sleep(10000)
        End If

        Try
            ' Same backup-and-empty sequence as Instal_StandardTextPrepare, for the
            ' AlreTixKundenUpdateAll folder; a failure returns False before any download.
            If Directory.Exists(m_EMU_NetConnection.P_VCOF_NET_AppDirAlreTixKundenUpdateAll & "temp") Then
                Directory.Delete(m_EMU_NetConnection.P_VCOF_NET_AppDirAlreTixKundenUpdateAll & "temp", True)
                Threading.Thread.Sleep(1000)
            End If
            Directory.CreateDirectory(m_EMU_NetConnection.P_VCOF_NET_AppDirAlreTixKundenUpdateAll & "temp")
            If Directory.Exists(m_EMU_NetConnection.P_VCOF_NET_AppDirAlreTixKundenUpdateAll) Then
                Dim dateiArray() As String = Directory.GetFiles(m_EMU_NetConnection.P_VCOF_NET_AppDirAlreTixKundenUpdateAll, "*", SearchOption.AllDirectories)
                Dim temppath As String
                For Each Datei As String In dateiArray
                    temppath = Datei.Replace(m_EMU_NetConnection.P_VCOF_NET_AppDirAlreTixKundenUpdateAll, m_EMU_NetConnection.P_VCOF_NET_AppDirAlreTixKundenUpdateAll & "temp")
                    Directory.CreateDirectory(Path.GetDirectoryName(temppath))
                    File.Copy(Datei, temppath)
                Next
                Directory.Delete(m_EMU_NetConnection.P_VCOF_NET_AppDirAlreTixKundenUpdateAll, True)
                Directory.CreateDirectory(m_EMU_NetConnection.P_VCOF_NET_AppDirAlreTixKundenUpdateAll)
            End If
        Catch ex As Exception
            SaveSetting("JUMASXP", "AlreTixUpdate", "C38_Error_Instal_AlreTixKundenUpdateAll", Now.ToString & " --  " & ex.ToString)
            Return False
        End Try

        Try

            ' The list is fetched from the AlreTixKundenUpdateAll list location and read back like
            ' the StandardTextPrepare list.
            m_EMU_WebConnection.Read_ClientFile_Compcrypt_FromWeb(m_EMU_WebConnection.P_CCON_AlreTixKundenUpdateAllListe_FPN, m_EMU_NetConnection.P_VCOF_NET_AlreTixKundenUpdateAllListe_FPN)
            Dim allLines As String = My.Computer.FileSystem.ReadAllText(m_EMU_NetConnection.P_VCOF_NET_AlreTixKundenUpdateAllListe_FPN, System.Text.Encoding.Default)

            Dim allLinesArray() As String = allLines.Split(vbCrLf.ToArray, StringSplitOptions.RemoveEmptyEntries)
            For Each oneLine As String In allLinesArray
                oneLine = oneLine.Trim
                If oneLine <> "" Then
                    ' An entry beginning with a culture prefix goes to a culture subfolder: the
                    ' two prefix characters are dropped from the local name but kept in the server
                    ' name. Entry deX.resources.dll is fetched as the server folder plus
                    ' /deX.resources.dll.compcrypt and stored as the program folder plus
                    ' \de-DE\X.resources.dll. String.StartsWith here is case-sensitive.
                    If oneLine.StartsWith("de") Then
                        If IsInsideFolder(m_EMU_NetConnection.P_VCOF_NET_AppDirAlreTixKundenUpdateAll, m_EMU_NetConnection.P_VCOF_NET_AppDirAlreTixKundenUpdateAll & "\de-DE\" & oneLine.Substring(2)) Then
                            m_EMU_FileSystem.TryDeleteFile(m_EMU_NetConnection.P_VCOF_NET_AppDirAlreTixKundenUpdateAll & "\de-DE\" & oneLine.Substring(2))
                            m_EMU_FileSystem.CreateDirsToFile(m_EMU_NetConnection.P_VCOF_NET_AppDirAlreTixKundenUpdateAll & "\de-DE\" & oneLine.Substring(2))
                            m_EMU_WebConnection.Read_ClientFile_Compcrypt_FromWeb(m_EMU_WebConnection.P_CCON_AlreTixKundenUpdateAll_FP & "/" & oneLine & ".compcrypt", m_EMU_NetConnection.P_VCOF_NET_AppDirAlreTixKundenUpdateAll & "\de-DE\" & oneLine.Substring(2))
                        End If

                    ElseIf oneLine.StartsWith("it") Then
                        If IsInsideFolder(m_EMU_NetConnection.P_VCOF_NET_AppDirAlreTixKundenUpdateAll, m_EMU_NetConnection.P_VCOF_NET_AppDirAlreTixKundenUpdateAll & "\it\" & oneLine.Substring(2)) Then
                            m_EMU_FileSystem.TryDeleteFile(m_EMU_NetConnection.P_VCOF_NET_AppDirAlreTixKundenUpdateAll & "\it\" & oneLine.Substring(2))
                            m_EMU_FileSystem.CreateDirsToFile(m_EMU_NetConnection.P_VCOF_NET_AppDirAlreTixKundenUpdateAll & "\it\" & oneLine.Substring(2))
                            m_EMU_WebConnection.Read_ClientFile_Compcrypt_FromWeb(m_EMU_WebConnection.P_CCON_AlreTixKundenUpdateAll_FP & "/" & oneLine & ".compcrypt", m_EMU_NetConnection.P_VCOF_NET_AppDirAlreTixKundenUpdateAll & "\it\" & oneLine.Substring(2))
                        End If

                    ElseIf oneLine.StartsWith("fr") Then
                        If IsInsideFolder(m_EMU_NetConnection.P_VCOF_NET_AppDirAlreTixKundenUpdateAll, m_EMU_NetConnection.P_VCOF_NET_AppDirAlreTixKundenUpdateAll & "\fr\" & oneLine.Substring(2)) Then
                            m_EMU_FileSystem.TryDeleteFile(m_EMU_NetConnection.P_VCOF_NET_AppDirAlreTixKundenUpdateAll & "\fr\" & oneLine.Substring(2))
                            m_EMU_FileSystem.CreateDirsToFile(m_EMU_NetConnection.P_VCOF_NET_AppDirAlreTixKundenUpdateAll & "\fr\" & oneLine.Substring(2))
                            m_EMU_WebConnection.Read_ClientFile_Compcrypt_FromWeb(m_EMU_WebConnection.P_CCON_AlreTixKundenUpdateAll_FP & "/" & oneLine & ".compcrypt", m_EMU_NetConnection.P_VCOF_NET_AppDirAlreTixKundenUpdateAll & "\fr\" & oneLine.Substring(2))
                        End If

                    ElseIf oneLine.StartsWith("zh") Then
                        If IsInsideFolder(m_EMU_NetConnection.P_VCOF_NET_AppDirAlreTixKundenUpdateAll, m_EMU_NetConnection.P_VCOF_NET_AppDirAlreTixKundenUpdateAll & "\zh-CN\" & oneLine.Substring(2)) Then
                            m_EMU_FileSystem.TryDeleteFile(m_EMU_NetConnection.P_VCOF_NET_AppDirAlreTixKundenUpdateAll & "\zh-CN\" & oneLine.Substring(2))
                            m_EMU_FileSystem.CreateDirsToFile(m_EMU_NetConnection.P_VCOF_NET_AppDirAlreTixKundenUpdateAll & "\zh-CN\" & oneLine.Substring(2))
                            m_EMU_WebConnection.Read_ClientFile_Compcrypt_FromWeb(m_EMU_WebConnection.P_CCON_AlreTixKundenUpdateAll_FP & "/" & oneLine & ".compcrypt", m_EMU_NetConnection.P_VCOF_NET_AppDirAlreTixKundenUpdateAll & "\zh-CN\" & oneLine.Substring(2))
                        End If

                    Else
                        ' Any other entry is a plain relative path, handled as in the
                        ' StandardTextPrepare install.
                        If IsInsideFolder(m_EMU_NetConnection.P_VCOF_NET_AppDirAlreTixKundenUpdateAll, m_EMU_NetConnection.P_VCOF_NET_AppDirAlreTixKundenUpdateAll & "\" & oneLine) Then
                            m_EMU_FileSystem.TryDeleteFile(m_EMU_NetConnection.P_VCOF_NET_AppDirAlreTixKundenUpdateAll & "\" & oneLine)
                            m_EMU_FileSystem.CreateDirsToFile(m_EMU_NetConnection.P_VCOF_NET_AppDirAlreTixKundenUpdateAll & "\" & oneLine)
                            m_EMU_WebConnection.Read_ClientFile_Compcrypt_FromWeb(m_EMU_WebConnection.P_CCON_AlreTixKundenUpdateAll_FP & "/" & oneLine & ".compcrypt", m_EMU_NetConnection.P_VCOF_NET_AppDirAlreTixKundenUpdateAll & "\" & oneLine)
                        End If

                    End If
                End If

            Next

            ' The shortcut is created after all downloads and points at the newly installed
            ' executable; the description and empty last argument are passed through unchanged.
            m_EMU_System.CreateDesktopShortcut("AlreTix Server Update", globalUpdateExe, "Startet das AlreTix-Server-Update direkt", "")

            ' A failure reading the new file version rethrows into the Catch below, so the method
            ' returns False even though the files are in place.
            SetAlreTixKundenUpdateAllAppNameAndVersionToReg()

            SaveSetting("JUMASXP", "AlreTixUpdate", "C39_Ende_Instal_AlreTixKundenUpdateAll", Now.ToString)


            Return True

        Catch ex As Exception

            ' Only the timestamp is logged here, without the exception text that the backup-phase
            ' Catch stores.
            SaveSetting("JUMASXP", "AlreTixUpdate", "C37_Error_Instal_AlreTixKundenUpdateAll", Now.ToString)

            Return False

        End Try

    End Function

    ''' <summary>
    '''fuehrt den Systempfad der ServerUpdate gestartet werden kann
    ''' Value, GlobalUpdate_AppName 
    ''' VALUE, GlobalUpdate_AppVersion  
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub SetAlreTixKundenUpdateAllAppNameAndVersionToReg()

        Try

            Dim sBasicExe As String = m_EMU_NetConnection.P_VCOF_NET_AppExeAlreTixKundenUpdateAllexe
            ' Same as the StandardTextPrepare variant, but writes the GlobalUpdate path and
            ' version value names; exceptions rethrow to Instal_AlreTixKundenUpdateAll.
            Dim sAppPathName As String = m_EMU_FileSystem.GetUNCPath(sBasicExe)
            Dim sVersion As String = FileVersionInfo.GetVersionInfo(sAppPathName).FileVersion.ToString
            SaveSetting(m_EMU_System.P_CCOF_JUMASXP, m_EMU_System.P_CCOF_AlreTixUpdate, m_EMU_System.P_CCOF_GlobalUpdatePathName, sAppPathName)
            SaveSetting(m_EMU_System.P_CCOF_JUMASXP, m_EMU_System.P_CCOF_AlreTixUpdate, m_EMU_System.P_CCOF_GlobalUpdateVersion, sVersion)
        Catch ex As Exception
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Test, ob AlreTixKundenUpdateAll aktuell ist
    ''' </summary>
    ''' <returns>true_wenn aktuell false wenn alt </returns>
    ''' <remarks></remarks>
    Public Function IsCurrent_AlreTixKundenUpdateAll() As Boolean

        Dim flagcurrent As Boolean = False
        Dim sNewVersion As String
        Dim sOldVersion As String

        Try

            ' Compares the installed AlreTixKundenUpdateAll version with key
            ' LastVersionGlobalUpdate in the same Service section.
            sNewVersion = FileVersionInfo.GetVersionInfo(m_EMU_NetConnection.P_VCOF_NET_AppExeAlreTixKundenUpdateAllexe).FileVersion.ToString
            sOldVersion = m_EMU_System.ReadPrivateProfileString("Service", "LastVersionGlobalUpdate", m_EMU_NetConnection.P_VCOF_NET_Services_FPN)

            SaveSetting(m_EMU_System.P_CCOF_JUMASXP, m_EMU_System.P_CCOF_AlreTixUpdate, "C21a_Start_Decide_Instal_AlreTixKundenUpdateAll", sNewVersion)
            SaveSetting(m_EMU_System.P_CCOF_JUMASXP, m_EMU_System.P_CCOF_AlreTixUpdate, "C21b_Start_Decide_Instal_AlreTixKundenUpdateAll", sOldVersion)


            If sOldVersion <> String.Empty AndAlso New Version(sOldVersion) > New Version(sNewVersion) Then
                flagcurrent = False
            Else
                flagcurrent = True
            End If

            Return flagcurrent

        Catch ex As Exception

            ' Errors return True without any log entry, so no install follows.
            Return True

        End Try

    End Function

    ''' <summary>
    ''' Installiert StartAlreTixKundenUpdateAll dazugehoerigen Dateien
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub TestIfInstallStartAlreTixUpdateAll(ByRef TheActionTextBuilder As System.Text.StringBuilder, ByRef TheErrorTextBuilder As System.Text.StringBuilder)

        Try

            m_Attended = False ' unbeaufsichtigt

            ' The caller's builders receive a start line and an end line, each with the current
            ' time, around the check.
            TheActionTextBuilder.Append("Start TestIfInstallStartAlreTixUpdateAll : ")
            TheActionTextBuilder.AppendLine(Now.ToString)

            SaveSetting("JUMASXP", "AlreTixUpdate", "D401_Start_TestIfInstallStartAlreTixUpdateAll", Now.ToString)

            ' A missing executable is installed at once; an existing one only when
            ' IsCurrent_StartAlreTixKundenUpdateAll returns False.
            If IO.File.Exists(m_EMU_NetConnection.P_VCOF_NET_AppExeStartAlreTixKundenUpdateAll) Then
                If IsCurrent_StartAlreTixKundenUpdateAll(TheActionTextBuilder, TheErrorTextBuilder) = False Then

                    ' The Boolean result is not used; install failures show only in
                    ' TheErrorTextBuilder and the D4xx keys.
                    Install_StartAlreTixKundenUpdateAll(TheActionTextBuilder, TheErrorTextBuilder)

                End If
            Else
                Install_StartAlreTixKundenUpdateAll(TheActionTextBuilder, TheErrorTextBuilder)
            End If


            SaveSetting("JUMASXP", "AlreTixUpdate", "D409_Ende_TestIfInstallStartAlreTixUpdateAll", Now.ToString)

            TheActionTextBuilder.Append("Ende TestIfInstallStartAlreTixUpdateAll : ")
            TheActionTextBuilder.AppendLine(Now.ToString)

        Catch ex As Exception

            ' Because m_Attended was set to False at the start, the MsgBox branch is skipped; the
            ' error goes to the log key and to TheErrorTextBuilder with the full exception text.
            SaveSetting("JUMASXP", "AlreTixUpdate", "D408_Error_Test_IfInstallStartAlreTixUpdateAll", Now.ToString)
            If m_Attended Then
                MsgBox("Fehler bei TestUpdateStart ")
            End If
            TheErrorTextBuilder.AppendLine(Now.ToString & " - " & "Probleme  bei TestUpdateStart: ")
            TheErrorTextBuilder.AppendLine(ex.ToString)
            TheErrorTextBuilder.AppendLine("End Sub  ")

        End Try

    End Sub

    ''' <summary>
    '''  VALUE, Global  ' Update   Start_AppFPN 
    '''  VALUE, Global  ' Update   Start_AppName 
    '''  VALUE, Global  ' Update   Start_AppVersion 
    ''' </summary>
    ''' <remarks></remarks>
    Public Function IsCurrent_StartAlreTixKundenUpdateAll(ByRef TheActionTextBuilder As System.Text.StringBuilder, ByRef TheErrorTextBuilder As System.Text.StringBuilder) As Boolean

        Dim flagcurrent As Boolean

        Try

            ' Reads the installed StartAlreTixKundenUpdateAll version and compares it with key
            ' LastVersionGlobalUpdateStart from the Service section.
            Dim sNewVersion As String = FileVersionInfo.GetVersionInfo(m_EMU_NetConnection.P_VCOF_NET_AppExeStartAlreTixKundenUpdateAll).FileVersion.ToString
            Dim sOldVersion As String = m_EMU_System.ReadPrivateProfileString("Service", "LastVersionGlobalUpdateStart", m_EMU_NetConnection.P_VCOF_NET_Services_FPN)

            SaveSetting(m_EMU_System.P_CCOF_JUMASXP, m_EMU_System.P_CCOF_AlreTixUpdate, "C401a_Start_Decide_Instal_AlreTixKundenUpdateAll", sNewVersion)
            SaveSetting(m_EMU_System.P_CCOF_JUMASXP, m_EMU_System.P_CCOF_AlreTixUpdate, "C401b_Start_Decide_Instal_AlreTixKundenUpdateAll", sOldVersion)


            ' This is the same version comparison as in the other IsCurrent functions. The
            ' recorded version must be above the installed one for Install_StartAlreTixKundenUpdateAll
            ' to run. No recorded version counts as current.
            If sOldVersion <> String.Empty AndAlso New Version(sOldVersion) > New Version(sNewVersion) Then
                flagcurrent = False
            Else
                flagcurrent = True
            End If

            Return flagcurrent

        Catch ex As Exception

            ' On any error the message and exception go to TheErrorTextBuilder and True is
            ' returned, so a failed check suppresses the install.
            If m_Attended Then
                MsgBox("Fehler bei IsCurrent_StartAlreTixKundenUpdateAll ")
            End If
            TheErrorTextBuilder.AppendLine(Now.ToString & " - " & "Probleme  bei IsCurrent_StartAlreTixKundenUpdateAll: ")
            TheErrorTextBuilder.AppendLine(ex.ToString)
            TheErrorTextBuilder.AppendLine("End Sub  ")

            Return True

        End Try

    End Function

    ''' <summary>
    ''' Installiert AlreTixKundenUpdateAll dazugehoerigen Dateien
    ''' </summary>
    ''' <returns>true_wenn OK, false_bei Fehlern </returns>
    ''' <remarks></remarks>
    Public Function Install_StartAlreTixKundenUpdateAll(ByRef TheActionTextBuilder As System.Text.StringBuilder, ByRef TheErrorTextBuilder As System.Text.StringBuilder) As Boolean

        ' The start line is written before any work, so it appears even when the install then
        ' fails.
        TheActionTextBuilder.Append("Start Install_StartAlreTixKundenUpdateAll : ")
        TheActionTextBuilder.AppendLine(Now.ToString)

        Try
            ' Here the process kill sits inside the Try, so an exception from Kill is caught
            ' below, logged as D429 and returned as False.
            If KillProcessRunning("StartAlreTixKundenUpdateAll") = True Then
                Threading.Thread.Sleep(10000)
            End If

            SaveSetting("JUMASXP", "AlreTixUpdate", "D421_Start_Install_StartAlreTixKundenUpdateAll_Temp", Now.ToString)
            ' Same backup-and-empty sequence as the other installers, for the
            ' StartAlreTixKundenUpdateAll folder.
            If Directory.Exists(m_EMU_NetConnection.P_VCOF_NET_AppDirStartAlreTixKundenUpdateAll & "temp") Then
                Directory.Delete(m_EMU_NetConnection.P_VCOF_NET_AppDirStartAlreTixKundenUpdateAll & "temp", True)
                Threading.Thread.Sleep(1000)
            End If
            Directory.CreateDirectory(m_EMU_NetConnection.P_VCOF_NET_AppDirStartAlreTixKundenUpdateAll & "temp")
            If Directory.Exists(m_EMU_NetConnection.P_VCOF_NET_AppDirStartAlreTixKundenUpdateAll) Then
                Dim dateiArray() As String = Directory.GetFiles(m_EMU_NetConnection.P_VCOF_NET_AppDirStartAlreTixKundenUpdateAll, "*", SearchOption.AllDirectories)
                Dim temppath As String
                For Each Datei As String In dateiArray
                    temppath = Datei.Replace(m_EMU_NetConnection.P_VCOF_NET_AppDirStartAlreTixKundenUpdateAll, m_EMU_NetConnection.P_VCOF_NET_AppDirStartAlreTixKundenUpdateAll & "temp")
                    Directory.CreateDirectory(Path.GetDirectoryName(temppath))
                    File.Copy(Datei, temppath)
                Next
                Directory.Delete(m_EMU_NetConnection.P_VCOF_NET_AppDirStartAlreTixKundenUpdateAll, True)
                Directory.CreateDirectory(m_EMU_NetConnection.P_VCOF_NET_AppDirStartAlreTixKundenUpdateAll)
            End If
        Catch ex As Exception
            ' Depending on which step threw, the program folder may still be intact or already
            ' emptied; the backup folder keeps whatever was copied.
            SaveSetting("JUMASXP", "AlreTixUpdate", "D429_Error_Install_StartAlreTixKundenUpdateAll_Temp", Now.ToString)
            If m_Attended Then
                MsgBox("Fehler bei der Installation von AlreTix Net Start Programm")
            End If
            TheErrorTextBuilder.AppendLine(Now.ToString & " - " & "Probleme  bei Install_StartAlreTixKundenUpdateAll: ")
            TheErrorTextBuilder.AppendLine(ex.ToString)
            TheErrorTextBuilder.AppendLine("End Sub  ")
            Return False
        End Try

        Try


            SaveSetting("JUMASXP", "AlreTixUpdate", "D431_Start_Install_StartAlreTixKundenUpdateAll", Now.ToString)
            ' The list is fetched and split as in the other installers.
            m_EMU_WebConnection.Read_ClientFile_Compcrypt_FromWeb(m_EMU_WebConnection.P_CCON_StartAlreTixKundenUpdateAllListe_FPN, m_EMU_NetConnection.P_VCOF_NET_StartAlreTixKundenUpdateAllListe_FPN)
            Dim allLines As String = My.Computer.FileSystem.ReadAllText(m_EMU_NetConnection.P_VCOF_NET_StartAlreTixKundenUpdateAllListe_FPN, System.Text.Encoding.Default)

            Dim allLinesArray() As String = allLines.Split(vbCrLf.ToArray, StringSplitOptions.RemoveEmptyEntries)
            For Each oneLine As String In allLinesArray
                oneLine = oneLine.Trim
                ' This loop calls neither TryDeleteFile nor CreateDirsToFile before each download,
                ' unlike the other two installers.
                If oneLine <> "" AndAlso IsInsideFolder(m_EMU_NetConnection.P_VCOF_NET_AppDirStartAlreTixKundenUpdateAll, m_EMU_NetConnection.P_VCOF_NET_AppDirStartAlreTixKundenUpdateAll & "\" & oneLine) Then
                    m_EMU_WebConnection.Read_ClientFile_Compcrypt_FromWeb(m_EMU_WebConnection.P_CCON_StartAlreTixKundenUpdateAll_FP & "/" & oneLine & ".compcrypt", m_EMU_NetConnection.P_VCOF_NET_AppDirStartAlreTixKundenUpdateAll & "\" & oneLine)
                End If
            Next

            ' AlreTixStarter eintragen

            SetStartAlreTixKundenUpdateAllAppNameAndVersionToReg()


            ' The end key follows the registry update, so D439 is written only when path and
            ' version were stored.
            SaveSetting("JUMASXP", "AlreTixUpdate", "D439_Ende_Install_StartAlreTixKundenUpdateAll", Now.ToString)

            ' m_Attended is still True when this method is called on an instance on which
            ' TestIfInstallStartAlreTixUpdateAll has not run, and then a completion box appears.
            If m_Attended Then
                MsgBox("Installation von AlreTix Net Start Programm beendet")
            End If
            TheActionTextBuilder.Append("Ende Install_StartAlreTixKundenUpdateAll : ")
            TheActionTextBuilder.AppendLine(Now.ToString)
            Return True

        Catch ex As Exception

            ' A failed list download, file download or registry update lands here; the emptied
            ' folder may be partly filled while the backup stays in the temp folder.
            SaveSetting("JUMASXP", "AlreTixUpdate", "D38_Error_Install_StartAlreTixKundenUpdateAll", Now.ToString)
            If m_Attended Then
                MsgBox("Fehler bei der Installation von AlreTix Net Start Programm")
            End If
            TheErrorTextBuilder.AppendLine(Now.ToString & " - " & "Probleme  bei Install_StartAlreTixKundenUpdateAll: ")
            TheErrorTextBuilder.AppendLine(ex.ToString)
            TheErrorTextBuilder.AppendLine("End Sub  ")
            Return False

        End Try

    End Function

    ''' <summary>
    ''' Installiert AlreTixKundenUpdateAll dazugehoerigen Dateien
    ''' </summary>
    ''' <returns>true_wenn OK, false_bei Fehlern </returns>
    ''' <remarks></remarks>
    Public Function InstallFromWorkstation_StartAlreTixKundenUpdateAll(ByVal TheProg_FP As String, ByVal TheListe_FPN As String) As Boolean


        ' This follows the same backup-then-download sequence, but into TheProg_FP, with the list
        ' saved to TheListe_FPN. Files still come from the StartAlreTixKundenUpdateAll server
        ' folder. TheProg_FP must not end in a separator. No registry path or version entries are
        ' written here.
        Try
            ' It logs under the same D4xx keys as Install_StartAlreTixKundenUpdateAll, so the
            ' registry does not show which of the two ran.
            SaveSetting("JUMASXP", "AlreTixUpdate", "D421_Start_Install_StartAlreTixKundenUpdateAll_Temp", Now.ToString)
            If Directory.Exists(TheProg_FP & "temp") Then
                Directory.Delete(TheProg_FP & "temp", True)
                Threading.Thread.Sleep(1000)
            End If
            Directory.CreateDirectory(TheProg_FP & "temp")
            If Directory.Exists(TheProg_FP) Then
                Dim dateiArray() As String = Directory.GetFiles(TheProg_FP, "*", SearchOption.AllDirectories)
                Dim temppath As String
                For Each Datei As String In dateiArray
                    ' Example: TheProg_FP C:\Tools\Start and file C:\Tools\Start\x.dll give
                    ' C:\Tools\Starttemp\x.dll.
                    temppath = Datei.Replace(TheProg_FP, TheProg_FP & "temp")
                    Directory.CreateDirectory(Path.GetDirectoryName(temppath))
                    File.Copy(Datei, temppath)
                Next
                Directory.Delete(TheProg_FP, True)
                Directory.CreateDirectory(TheProg_FP)
            End If
        Catch ex As Exception
            SaveSetting("JUMASXP", "AlreTixUpdate", "D429_Error_Install_StartAlreTixKundenUpdateAll_Temp", Now.ToString)
            Return False
        End Try

        Try


            SaveSetting("JUMASXP", "AlreTixUpdate", "D431_Start_Install_StartAlreTixKundenUpdateAll", Now.ToString)
            Dim TheAllListeArray() As String
            m_EMU_WebConnection.Read_ClientFile_Compcrypt_FromWeb(m_EMU_WebConnection.P_CCON_StartAlreTixKundenUpdateAllListe_FPN, TheListe_FPN)

            Dim allLines As String = My.Computer.FileSystem.ReadAllText(TheListe_FPN, System.Text.Encoding.Default)
            TheAllListeArray = allLines.Split(vbCrLf.ToArray, StringSplitOptions.RemoveEmptyEntries)
            For Each oneLine As String In TheAllListeArray
                oneLine = oneLine.Trim
                ' Entries are screened against TheProg_FP, and each target's parent folder is
                ' created with Directory.CreateDirectory before the download.
                If oneLine <> "" AndAlso IsInsideFolder(TheProg_FP, TheProg_FP & "\" & oneLine) Then
                    Directory.CreateDirectory(Path.GetDirectoryName(TheProg_FP & "\" & oneLine))
                    m_EMU_WebConnection.Read_ClientFile_Compcrypt_FromWeb(m_EMU_WebConnection.P_CCON_StartAlreTixKundenUpdateAll_FP & "/" & oneLine & ".compcrypt", TheProg_FP & "\" & oneLine)
                End If
            Next


            SaveSetting("JUMASXP", "AlreTixUpdate", "D439_Ende_Install_StartAlreTixKundenUpdateAll", Now.ToString)

            Return True

        Catch ex As Exception

            SaveSetting("JUMASXP", "AlreTixUpdate", "D38_Error_Install_StartAlreTixKundenUpdateAll", Now.ToString)
            Return False

        End Try

    End Function

    ''' <summary>
    '''  VALUE, Global  ' Update   Start_AppFPN 
    '''  VALUE, Global  ' Update   Start_AppName 
    '''  VALUE, Global  ' Update   Start_AppVersion 
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub SetStartAlreTixKundenUpdateAllAppNameAndVersionToReg()

        Try
            Dim sStartBasicExe As String = m_EMU_NetConnection.P_VCOF_NET_AppExeStartAlreTixKundenUpdateAll
            Dim sAppPathName As String = m_EMU_FileSystem.GetUNCPath(sStartBasicExe)
            Dim sVersion As String = FileVersionInfo.GetVersionInfo(sAppPathName).FileVersion.ToString
            ' Writes the StartGlobalUpdate path and version value names; exceptions rethrow to
            ' Install_StartAlreTixKundenUpdateAll, whose second Catch returns False.
            SaveSetting(m_EMU_System.P_CCOF_JUMASXP, m_EMU_System.P_CCOF_AlreTixUpdate, m_EMU_System.P_CCOF_StartGlobalUpdatePathName, sAppPathName)
            SaveSetting(m_EMU_System.P_CCOF_JUMASXP, m_EMU_System.P_CCOF_AlreTixUpdate, m_EMU_System.P_CCOF_StartGlobalUpdateVersion, sVersion)

        Catch ex As Exception
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Resolves both paths with Path.GetFullPath, which collapses . and .. segments, then checks
    ''' that the file path begins with the base folder plus a separator, ignoring case. With base
    ''' C:\Apps\STP, sub\a.dll resolves to C:\Apps\STP\sub\a.dll and passes, and ..\a.dll resolves
    ''' to C:\Apps\a.dll and fails. The separator also keeps C:\Apps\STP2\a.dll from passing.
    ''' GetFullPath throws on invalid path characters, and the callers' Catch blocks then end the
    ''' install.
    ''' </summary>
    Private Function IsInsideFolder(ByVal TheBaseDir As String, ByVal TheFile_FPN As String) As Boolean
        Dim baseFull As String = Path.GetFullPath(TheBaseDir & "\")
        ' The separator is added only when the resolved base lacks one, so the prefix test never
        ' matches a sibling folder whose name merely starts the same way.
        If Not baseFull.EndsWith(Path.DirectorySeparatorChar.ToString) Then
            baseFull &= Path.DirectorySeparatorChar
        End If
        Dim fileFull As String = Path.GetFullPath(TheFile_FPN)
        Return fileFull.StartsWith(baseFull, StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' ProcessName carries no ".exe" and is compared with TheName ignoring case. Every match is
    ''' killed, and True is returned when there was one. Exceptions from Kill, such as access
    ''' denied or a process that has already exited, are not caught here.
    ''' </summary>
    Public Function KillProcessRunning(TheName As String) As Boolean

        Dim ProcesslistStr As String
        Dim Processlist() As System.Diagnostics.Process
        Dim Process As System.Diagnostics.Process
        Dim Killed As Boolean = False

        ' GetProcesses lists every process on the local machine, so matching processes in other
        ' sessions are included.
        Processlist = System.Diagnostics.Process.GetProcesses()
        For Each Process In Processlist

            ProcesslistStr = Process.ProcessName
            ProcesslistStr = ProcesslistStr.ToLower
            ' With Option Compare Text in effect for this file, = already ignores case, so
            ' lowering both sides does not change the result.
            If ProcesslistStr = TheName.ToLower Then
                ' Kill does not wait for the process to exit; the callers sleep ten seconds after
                ' a True result for that reason.
                Process.Kill()
                Killed = True
            End If

        Next
        Return Killed
    End Function

End Class
