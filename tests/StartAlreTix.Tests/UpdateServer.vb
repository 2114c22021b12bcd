Imports System.Diagnostics

''' <summary>
''' The update server stand-in (stubs/update-server, node) on 127.0.0.1:443 for update.example,
''' serving a new folder; Dispose stops it.
''' </summary>
Friend Class UpdateServer
    Implements IDisposable

    Public ReadOnly Folder As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "alretix-update-" & Guid.NewGuid.ToString("N"), "StartAlretix")).FullName
    Private ReadOnly m_Server As Process

    Public Sub New()
        Dim TheRoot = New DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory)
        While Not File.Exists(Path.Combine(TheRoot.FullName, "AlreTix.slnx"))
            TheRoot = TheRoot.Parent
        End While
        m_Server = Process.Start(New ProcessStartInfo("node", """" & Path.Combine(TheRoot.FullName, "stubs", "update-server", "server.js") & """ """ & Path.GetDirectoryName(Folder) & """") With {.UseShellExecute = False, .RedirectStandardOutput = True})
        Assert.StartsWith("update server on", m_Server.StandardOutput.ReadLine())
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        m_Server.Kill()
        m_Server.WaitForExit()
    End Sub
End Class
