''' <summary>
''' Shown while the uninstall of the previous "Start AlreTix Net" runs; OK closes it.
''' </summary>
Public Class FormDeinstall
    Inherits Form

    Public Sub New()
        Dim TheLabel As New Label
        Dim TheButtonOK As New Button
        Text = "Start AlreTix"
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterScreen
        ClientSize = New Size(420, 120)
        ' vbNewLine splits the message into two lines, and the label height of 60 leaves room for
        ' both.
        TheLabel.Text = "Die vorherige Version ""Start AlreTix Net"" wird deinstalliert." & vbNewLine &
                        "Bitte bestätigen Sie die Deinstallation und drücken Sie danach OK."
        TheLabel.SetBounds(12, 12, 396, 60)
        TheButtonOK.Text = "OK"
        ' With DialogResult OK set, the button closes the form and returns OK when the form is
        ' shown with ShowDialog.
        TheButtonOK.DialogResult = DialogResult.OK
        TheButtonOK.SetBounds(320, 80, 88, 28)
        Controls.Add(TheLabel)
        Controls.Add(TheButtonOK)
        ' AcceptButton lets Enter act like clicking OK.
        AcceptButton = TheButtonOK
    End Sub
End Class
