''' <summary>
''' The notice shown between connection retries: the text and the attempt number. With a wait
''' time it closes by itself after that many milliseconds; with 0 it waits for OK.
''' </summary>
Public Class frm_TextMitWait
    Inherits Form

    Private WithEvents m_Timer As New Timer
    Private WithEvents m_ButtonOK As New Button

    Public Sub New(ByVal TheMilliseconds As Integer, ByVal TheAttempt As Integer, ByVal TheText As String)
        Dim TheLabel As New Label
        Text = "Versuch " & TheAttempt.ToString
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterScreen
        ClientSize = New Size(420, 140)
        TheLabel.Text = TheText
        TheLabel.SetBounds(12, 12, 396, 80)
        m_ButtonOK.Text = "OK"
        m_ButtonOK.DialogResult = DialogResult.OK
        m_ButtonOK.SetBounds(320, 100, 88, 28)
        Controls.Add(TheLabel)
        Controls.Add(m_ButtonOK)
        AcceptButton = m_ButtonOK
        If TheMilliseconds > 0 Then
            m_Timer.Interval = TheMilliseconds
            m_Timer.Start()
        End If
    End Sub

    Private Sub m_Timer_Tick(sender As Object, e As EventArgs) Handles m_Timer.Tick
        m_Timer.Stop()
        Close()
    End Sub
End Class
