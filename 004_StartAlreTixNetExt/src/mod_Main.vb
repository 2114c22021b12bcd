' Keeps the program's shared settings as module-level globals: an application data folder, the
' install and update file-list paths built from it, and string settings that stay Nothing until
' other code sets them.
Imports System.Reflection

Module mod_Main
    ''' <summary>
    ''' Per-user roaming application data folder plus JuMaSXP, with no trailing backslash, so the
    ''' paths below add exactly one separator.
    ''' </summary>
    Public GV_SoftwareApp_FP As String = $"{Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData)}\JuMaSXP"
    Public Const GC_FileListeInstall_FN As String = "FileListeInstall.txt"
    Public Const GC_FileListeUpdate_FN As String = "FileListeAndOrderUpdate.txt"
    ''' <summary>
    ''' Built once at module start, so a later change of GV_SoftwareApp_FP does not reach these
    ''' paths.
    ''' </summary>
    Public GV_FileListeInstall_FPN As String = $"{GV_SoftwareApp_FP}\{GC_FileListeInstall_FN}"
    Public GV_FileListeUpdate_FPN As String = $"{GV_SoftwareApp_FP}\{GC_FileListeUpdate_FN}"
    Public GV_IsTerminalServerConnected As String
    Public GV_IsTerminalServerUpdatePC As String
    Public Const GC_IniDatei_FN As String = "AlreTixKundenUpdateAll.ini"
    Public GV_IniDatei_FPN As String
    Public GV_ProcessesToCloseMessage As String
    Public GV_UpdateActions As String
    Public GV_NameHauptarbeitsplatz As String
    Public GV_NoInstalationAtUpdate As String
    Public GV_ShowTrace As String
    Public GV_ShowTraceP As String
    Public GV_IstUpdateNotwendig As Boolean = False
    Sub Main()
    End Sub

End Module
