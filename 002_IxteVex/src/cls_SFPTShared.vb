''' <summary>
''' The one SFTP connection that the transfer code opens and keeps for all its uploads and
''' downloads (cls_EMU_WebConnection.KillSftpClient closes it).
''' </summary>
Public Class cls_SFPTShared
    Public Shared SFTP_Client As Renci.SshNet.SftpClient
End Class
