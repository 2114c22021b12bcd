Imports System.IO.Compression
Imports System.Net
Imports System.Reflection

''' <summary>
''' The self-update of ModuleMain (GetOnlineversionInfos, then CheckMyUpdate, as Main calls them;
''' Main ends the process when CheckMyUpdate gives True) against the web server stand-in.
''' </summary>
Public Class SelfUpdateTests

    ''' <summary>
    ''' ModuleMain is reached only through reflection. Passing True makes a missing type in the
    ''' "Start AlreTix" assembly throw at once.
    ''' </summary>
    Private Shared ReadOnly ModuleMain As Type = Type.GetType("Start_AlreTix.ModuleMain, Start AlreTix", True)
    Private ReadOnly m_Station As New Workstation()
    ''' <summary>
    ''' FullName has no trailing separator, so appending "Temp" below names the sibling folder
    ''' "ProgTemp", where the download is expected.
    ''' </summary>
    Private ReadOnly m_AppFolder As String = Directory.CreateDirectory(Path.Combine(m_Station.Root, "Prog")).FullName

    ''' <summary>
    ''' Sets the module's shared fields that Main would otherwise fill. It then calls
    ''' GetOnlineversionInfos and CheckMyUpdate in Main's order on MainFormRun's STA thread, so
    ''' their message boxes get answered. Returns CheckMyUpdate's result.
    ''' </summary>
    Private Function CheckMyUpdate(ByVal TheRun As MainFormRun) As Boolean
        Dim TheResult As Boolean
        ModuleMain.GetField("MyApplicationPath").SetValue(Nothing, New DirectoryInfo(m_AppFolder))
        ModuleMain.GetField("m_client").SetValue(Nothing, New WebClient)
        ' The shared fields keep their values across tests in the same process, so this one is
        ' reset for each run.
        ModuleMain.GetField("localAlreTixXpPath").SetValue(Nothing, Nothing)
        TheRun.Run(Sub()
                       ModuleMain.GetMethod("GetOnlineversionInfos", BindingFlags.Static Or BindingFlags.NonPublic).Invoke(Nothing, Nothing)
                       ' Invoke wraps an exception from the called method in
                       ' TargetInvocationException, which Run wraps again as "frm_Main failed".
                       TheResult = CBool(ModuleMain.GetMethod("CheckMyUpdate", BindingFlags.Static Or BindingFlags.NonPublic).Invoke(Nothing, Nothing))
                   End Sub)
        Return TheResult
    End Function

    Private Shared Sub WriteZip(ByVal TheZip As String, ByVal TheName As String, ByVal TheContent() As Byte)
        Using TheArchive = ZipFile.Open(TheZip, ZipArchiveMode.Create)
            Using TheEntry = TheArchive.CreateEntry(TheName).Open()
                TheEntry.Write(TheContent, 0, TheContent.Length)
            End Using
        End Using
    End Sub

    Private Sub WriteUpdater(ByVal TheFolder As String)
        ' Packs the StartAlretixUpdater.exe built next to the tests into the zip offered from the
        ' server folder.
        WriteZip(Path.Combine(TheFolder, "StartAlretixUpdater.zip"), "StartAlretixUpdater.exe", File.ReadAllBytes(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "StartAlretixUpdater.exe")))
    End Sub

    ''' <summary>
    ''' Two hundred "x" bytes; the tests compare the extracted exe with exactly these bytes.
    ''' </summary>
    Private Shared ReadOnly NewProgram() As Byte = Text.Encoding.ASCII.GetBytes(New String("x"c, 200))

    <Fact>
    Public Sub ANewerVersionIsDownloadedAnnouncedAndHandedToTheUpdater()
        Using TheServers As New StandInServers
            Dim TheFolder = Directory.CreateDirectory(Path.Combine(TheServers.Server, "StartAlretix")).FullName
            File.WriteAllText(Path.Combine(TheFolder, "VersionInfo.txt"), "StartAlretix:9.0.0.0" & vbLf)
            WriteUpdater(TheFolder)
            WriteZip(Path.Combine(TheFolder, "StartAlretix9.0.0.0.zip"), "Start AlreTix.exe", NewProgram)
            Dim TheRun As New MainFormRun
            Assert.True(CheckMyUpdate(TheRun))
            Assert.Equal({"Es gibt eine neue Version des AlreTix Net Start und Update Programms"}, TheRun.Messages)
        End Using
        Assert.Equal(NewProgram, File.ReadAllBytes(Path.Combine(m_AppFolder & "Temp", "Start AlreTix.exe")))
        ' The updater's log must hold exactly the app folder it was handed; Trim drops the line
        ' end.
        Assert.Equal(m_AppFolder, m_Station.WaitForLog("StartAlretixUpdater.log").Trim)
    End Sub

    <Fact>
    Public Sub TheSameVersionGoesOnToTheStartWindow()
        Using TheServers As New StandInServers
            Dim TheFolder = Directory.CreateDirectory(Path.Combine(TheServers.Server, "StartAlretix")).FullName
            File.WriteAllText(Path.Combine(TheFolder, "VersionInfo.txt"), "StartAlretix:1.0.0.0" & vbLf)
            WriteUpdater(TheFolder)
            Dim TheRun As New MainFormRun
            Assert.False(CheckMyUpdate(TheRun))
            Assert.Empty(TheRun.Messages)
        End Using
        ' An empty updater log shows the updater was never started.
        Assert.Equal("", m_Station.Log("StartAlretixUpdater.log"))
    End Sub

    <Fact>
    Public Sub WithTheServerDownTheLocalVersionInfoIsReadAndWithoutUpdaterTheStartGoesOn()
        Directory.CreateDirectory(m_Station.SoftwareApp)
        File.WriteAllText(Path.Combine(m_Station.SoftwareApp, "VersionInfo.txt"), "StartAlretix:9.0.0.0" & vbLf)
        Dim TheRun As New MainFormRun
        Assert.False(CheckMyUpdate(TheRun))
        Assert.Equal("9.0.0.0", CType(ModuleMain.GetField("OnlineVersionInfos").GetValue(Nothing), Dictionary(Of String, String))("StartAlretix"))
        Assert.Empty(TheRun.Messages)
    End Sub

    <Fact>
    Public Sub AMissingVersionZipIsTakenFromTheSoftwareAppFolder()
        Directory.CreateDirectory(m_Station.SoftwareApp)
        ' The server offers VersionInfo and the updater but no "StartAlretix9.0.0.0.zip". The
        ' program zip therefore comes from this unversioned local file.
        WriteZip(Path.Combine(m_Station.SoftwareApp, "StartAlretix.zip"), "Start AlreTix.exe", NewProgram)
        Using TheServers As New StandInServers
            Dim TheFolder = Directory.CreateDirectory(Path.Combine(TheServers.Server, "StartAlretix")).FullName
            File.WriteAllText(Path.Combine(TheFolder, "VersionInfo.txt"), "StartAlretix:9.0.0.0" & vbLf)
            WriteUpdater(TheFolder)
            Assert.True(CheckMyUpdate(New MainFormRun))
        End Using
        Assert.Equal(NewProgram, File.ReadAllBytes(Path.Combine(m_AppFolder & "Temp", "Start AlreTix.exe")))
    End Sub
End Class
