''' <summary>
''' The one SFTP connection that the transfer code opens and keeps for all its uploads and
''' downloads (cls_EMU_WebConnection.KillSftpClient closes it).
''' </summary>
Public Class cls_SFTPShared
    Public Shared SFTP_Client As Renci.SshNet.SftpClient

    ''' <summary>
    ''' Trusts the server only with the host key kept in the setting SftpHostKey (JUMASXP,
    ''' AlreTixUpdate). The key of the first connection is kept there; any other key refuses the
    ''' connection.
    ''' </summary>
    Public Shared Sub CheckHostKey(ByVal sender As Object, ByVal e As Renci.SshNet.Common.HostKeyEventArgs)
        Dim TheHostKey As String = Convert.ToBase64String(e.HostKey)
        Dim TheKnownHostKey As String = GetSetting("JUMASXP", "AlreTixUpdate", "SftpHostKey", "")
        If TheKnownHostKey = String.Empty Then
            SaveSetting("JUMASXP", "AlreTixUpdate", "SftpHostKey", TheHostKey)
            TheKnownHostKey = TheHostKey
        End If
        e.CanTrust = (TheHostKey = TheKnownHostKey)
    End Sub
End Class
