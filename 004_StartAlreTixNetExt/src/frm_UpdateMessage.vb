''' <summary>
''' Update message window; clicking Button1 closes it, and no other handler here changes its state.
''' </summary>
Public Class frm_UpdateMessage

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Close()
    End Sub

    Private Sub Label2_Click(sender As Object, e As EventArgs) Handles Label2.Click

    End Sub

    Private Sub RichTextBox1_TextChanged(sender As Object, e As EventArgs)

    End Sub
End Class
