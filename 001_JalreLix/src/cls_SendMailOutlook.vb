''' <summary>
''' Opens a new mail in desktop Outlook, starting the program first if no outlook process is
''' running. It fills the recipient, subject, body and an optional attachment through late-bound COM
''' calls. The mail is displayed rather than sent, and any failure is shown in a message box.
''' </summary>
Public Class cls_SendMailOutlook

    Public Sub SendMail(ByVal TheBetreff As String, ByVal TheEmpfaenger As String, ByVal TheBodytext As String,
                        Optional ByVal TheAnhang As String = "")

        Try

            If Not System.Diagnostics.Process.GetProcessesByName("outlook").Count > 0 Then
                System.Diagnostics.Process.Start("outlook")
            End If

            Dim Outlook As Object
            Outlook = CreateObject("Outlook.Application")
            Dim Mail As Object
            Mail = Outlook.CreateItem(0)
            Mail.Recipients.Add(TheEmpfaenger).type = 1
            Mail.Subject = TheBetreff
            Mail.Body = TheBodytext
            If TheAnhang <> "" Then
                Mail.Attachments.add(TheAnhang)
            End If
            Mail.Display()
            Mail = Nothing
            Outlook = Nothing
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Sub

End Class
