' Stand-in for Microsoft Outlook's automation object "Outlook.Application" (Outlook is a host
' program that can't be had here; CreateObject finds this class by its ProgId). Only the members
' that JalreLix's cls_SendMailOutlook uses. Display writes the mail as a text file (To, Subject,
' Body, the attachments' paths) into the folder "outlook-mails" of $STUB_LOG_DIR (else $HOME),
' where a reader can check it; nothing is sent.
Imports System.IO

Namespace Microsoft.Office.Interop.Outlook

    <System.Runtime.InteropServices.ProgId("Outlook.Application")>
    Public Class Application
        Public Function CreateItem(ByVal TheItemType As Integer) As MailItem
            Return New MailItem
        End Function
    End Class

    Public Class MailItem
        Public Property Subject As String = ""
        Public Property Body As String = ""
        Public ReadOnly Property Recipients As New Recipients
        Public ReadOnly Property Attachments As New Attachments

        Public Sub Display()
            Dim TheFolder = Path.Combine(If(Environment.GetEnvironmentVariable("STUB_LOG_DIR"), Environment.GetEnvironmentVariable("HOME")), "outlook-mails")
            Directory.CreateDirectory(TheFolder)
            Dim TheText As New Text.StringBuilder
            TheText.AppendLine("To: " & String.Join("; ", Recipients.Items.Where(Function(r) r.Type = 1).Select(Function(r) r.Name)))
            TheText.AppendLine("Subject: " & Subject)
            For Each TheAttachment In Attachments.Items
                TheText.AppendLine("Attachment: " & TheAttachment)
            Next
            TheText.AppendLine()
            TheText.Append(Body)
            File.WriteAllText(Path.Combine(TheFolder, DateTime.Now.ToString("yyyyMMddHHmmssfff") & ".txt"), TheText.ToString)
        End Sub
    End Class

    Public Class Recipients
        Public ReadOnly Items As New List(Of Recipient)

        Public Function Add(ByVal TheName As String) As Recipient
            Dim TheRecipient As New Recipient With {.Name = TheName}
            Items.Add(TheRecipient)
            Return TheRecipient
        End Function
    End Class

    Public Class Recipient
        Public Property Name As String
        Public Property Type As Integer = 1
    End Class

    Public Class Attachments
        Public ReadOnly Items As New List(Of String)

        Public Sub Add(ByVal TheSource As String)
            If Not File.Exists(TheSource) Then Throw New FileNotFoundException("Anlage nicht gefunden", TheSource)
            Items.Add(Path.GetFullPath(TheSource))
        End Sub
    End Class
End Namespace
