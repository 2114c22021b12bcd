Imports Microsoft.Win32

''' <summary>
''' The uninstall of the previous "Start AlreTix Net" after the start window, run through
''' ModuleMain.Main with the update server away.
''' </summary>
Public Class UninstallTests

    Private Const c_Uninstall As String = "SOFTWARE\Microsoft\Windows\CurrentVersion\Uninstall"

    Private Shared Sub RunMain()
        ' The True argument makes GetType throw if ModuleMain cannot be loaded from the "Start
        ' AlreTix" assembly.
        Dim TheMain = Type.GetType("Start_AlreTix.ModuleMain, Start AlreTix", True).GetMethod("Main")
        Dim TheRun As New MainFormRun
        ' Main is shared and takes no arguments, so it is invoked with Nothing for both the target
        ' and the arguments.
        TheRun.Run(Sub() TheMain.Invoke(Nothing, Nothing))
    End Sub

    Private Shared Sub WriteUninstallEntry(ByVal TheKey As String, ByVal TheShortcut As String)
        Using TheEntry = Registry.CurrentUser.CreateSubKey(c_Uninstall & "\" & TheKey)
            TheEntry.SetValue("ShortcutFileName", TheShortcut)
            ' The uninstall command is rundll32 with dfshim.dll and the entry's key plus
            ' ".application".
            TheEntry.SetValue("UninstallString", "rundll32.exe dfshim.dll,ShArpMaintain " & TheKey & ".application")
        End Using
    End Sub

    Public Sub New()
        ' Each test starts with no uninstall entries under the current user; False keeps the call
        ' from throwing when the key is absent.
        Registry.CurrentUser.DeleteSubKeyTree(c_Uninstall, False)
    End Sub

    <Fact>
    Public Sub ThePreviousVersionIsUninstalledThroughRundll32()
        Dim TheStation As New Workstation()
        TheStation.WriteServer()
        WriteUninstallEntry("Other", "Something else")
        ' Of the two entries, only the one whose shortcut is "Start AlreTix Net" must be
        ' uninstalled.
        WriteUninstallEntry("OldStart", "Start AlreTix Net")
        RunMain()
        ' The rundll32 log holds only the arguments after the program, so the expected text starts
        ' at dfshim.dll.
        Assert.Equal("dfshim.dll,ShArpMaintain OldStart.application", TheStation.WaitForLog("rundll32.log").Trim)
        Assert.Equal("True", GetSetting("JUMASXP", "Settings", "IsStartAlretixInstalled"))
        Assert.Equal("", GetSetting("JUMASXP", "Settings", "IsPreviousStartAlretixInstalled"))
    End Sub

    <Fact>
    Public Sub WithoutAPreviousVersionTheNextStartSkipsTheSearch()
        Dim TheStation As New Workstation()
        TheStation.WriteServer()
        WriteUninstallEntry("Other", "Something else")
        RunMain()
        ' The first run finds no previous version and saves "False", which the next start reads
        ' instead of searching again.
        Assert.Equal("False", GetSetting("JUMASXP", "Settings", "IsPreviousStartAlretixInstalled"))
        WriteUninstallEntry("OldStart", "Start AlreTix Net")
        RunMain()
        ' Log does not wait, so the pause gives any rundll32 started by the second run time to
        ' write before the log is checked as empty.
        Threading.Thread.Sleep(1000)
        Assert.Equal("", TheStation.Log("rundll32.log"))
    End Sub
End Class
