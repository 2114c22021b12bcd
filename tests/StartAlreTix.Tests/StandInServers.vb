Imports System.Diagnostics

''' <summary>
''' The SFTP, FTP, web and mail server stand-ins (stubs/) on one new folder: Server is what SFTP,
''' FTP and the web server serve, Mails where the mail server stores. The FTP login's folder
''' VendorData/JuMaSXP/UpdateAll is the SFTP login's root (a link). Dispose stops them.
''' </summary>
Public Class StandInServers
    Implements IDisposable

    Public ReadOnly Root As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "alretix-servers-" & Guid.NewGuid.ToString("N"))).FullName
    Public ReadOnly Server As String = Directory.CreateDirectory(Path.Combine(Root, "Server")).FullName
    Public ReadOnly Mails As String = Directory.CreateDirectory(Path.Combine(Root, "Mails")).FullName
    Private ReadOnly m_Servers As New List(Of Process)

    Public Sub New()
        Me.New(True)
    End Sub

    ''' <summary>TheWithSftp False: the SFTP server stays down.</summary>
    Friend Sub New(ByVal TheWithSftp As Boolean)
        Directory.CreateDirectory(Path.Combine(Server, "VendorData", "JuMaSXP"))
        Process.Start("ln", "-s """ & Server & """ """ & Path.Combine(Server, "VendorData", "JuMaSXP", "UpdateAll") & """").WaitForExit()
        If TheWithSftp Then m_Servers.Add(Start("sftp-server", """" & Server & """ 22"))
        m_Servers.Add(Start("ftp-server", """" & Server & """ 21"))
        m_Servers.Add(Start("update-server", """" & Server & """ 443 80"))
        m_Servers.Add(Start("smtp-server", """" & Mails & """ 25"))
    End Sub

    ''' <summary>Starts stubs/TheStandIn/server.js with TheArguments and waits until it listens.</summary>
    Friend Shared Function Start(ByVal TheStandIn As String, ByVal TheArguments As String) As Process
        Dim TheScript = Path.Combine(Checkout(), "stubs", TheStandIn, "server.js")
        Dim TheServer = Process.Start(New ProcessStartInfo("node", """" & TheScript & """ " & TheArguments) With {.UseShellExecute = False, .RedirectStandardOutput = True})
        Assert.Contains(" server on ", TheServer.StandardOutput.ReadLine())
        Return TheServer
    End Function

    ''' <summary>The checkout's folder (the one with AlreTix.slnx) above the tests' build folder.</summary>
    Friend Shared Function Checkout() As String
        Dim TheRepo = New DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory)
        While Not File.Exists(Path.Combine(TheRepo.FullName, "AlreTix.slnx"))
            TheRepo = TheRepo.Parent
        End While
        Return TheRepo.FullName
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        IxteVex.cls_EMU_WebConnection.KillSftpClient()
        For Each TheServer In m_Servers
            TheServer.Kill()
            TheServer.WaitForExit()
        Next
    End Sub
End Class
