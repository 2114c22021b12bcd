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
        Dim TheRepo = New DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory)
        While Not File.Exists(Path.Combine(TheRepo.FullName, "AlreTix.slnx"))
            TheRepo = TheRepo.Parent
        End While
        Directory.CreateDirectory(Path.Combine(Server, "VendorData", "JuMaSXP"))
        Process.Start("ln", "-s """ & Server & """ """ & Path.Combine(Server, "VendorData", "JuMaSXP", "UpdateAll") & """").WaitForExit()
        If TheWithSftp Then Start(Path.Combine(TheRepo.FullName, "stubs", "sftp-server", "server.js"), Server, "22")
        Start(Path.Combine(TheRepo.FullName, "stubs", "ftp-server", "server.js"), Server, "21")
        Start(Path.Combine(TheRepo.FullName, "stubs", "update-server", "server.js"), Server, "443 80")
        Start(Path.Combine(TheRepo.FullName, "stubs", "smtp-server", "server.js"), Mails, "587")
    End Sub

    Private Sub Start(ByVal TheScript As String, ByVal TheFolder As String, ByVal ThePorts As String)
        Dim TheServer = Process.Start(New ProcessStartInfo("node", """" & TheScript & """ """ & TheFolder & """ " & ThePorts) With {.UseShellExecute = False, .RedirectStandardOutput = True})
        m_Servers.Add(TheServer)
        Assert.Contains(" server on ", TheServer.StandardOutput.ReadLine())
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        IxteVex.cls_EMU_WebConnection.KillSftpClient()
        For Each TheServer In m_Servers
            TheServer.Kill()
            TheServer.WaitForExit()
        Next
    End Sub
End Class
