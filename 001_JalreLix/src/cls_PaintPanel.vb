' Paints a Panel's background as a vertical gradient and can add a gray drop shadow of two 4-pixel
' labels docked right and bottom. The panel and PaintEventArgs come from one Paint event. Each
' Paint call fills the full panel rectangle before any shadow is added.
Imports System.Drawing
Imports System.Windows.Forms

Public Class cls_PaintPanel

    Private m_Panel As Panel = Nothing
    Private m_PaintEventArgs As PaintEventArgs = Nothing

    Public Sub New()
    End Sub

    Public Sub New(ThePanel As Panel, ThePaintEventArgs As PaintEventArgs)

        m_Panel = ThePanel
        m_PaintEventArgs = ThePaintEventArgs

    End Sub

    Public Function Paint(TheColor1 As Color, TheColor2 As Color, TheWithShadow As Boolean) As Integer

        Dim rec As Rectangle = New Rectangle(0, 0, m_Panel.Width, m_Panel.Height)
        Dim brush As Brush = New System.Drawing.Drawing2D.LinearGradientBrush(rec, TheColor1, TheColor2, System.Drawing.Drawing2D.LinearGradientMode.Vertical)
        m_PaintEventArgs.Graphics.FillRectangle(brush, rec)
        brush.Dispose()
        If TheWithShadow Then
            ShadowToPanel()
        End If

        Return (0)
    End Function

    Public Function Paint(TheWithShadow As Boolean) As Integer

        Dim TheColor1, TheColor2 As Color

        TheColor2 = Color.FromArgb(71, 183, 254)
        TheColor1 = Color.FromArgb(227, 243, 253)

        Return Paint(TheColor1, TheColor2, TheWithShadow)

    End Function

    Public Sub ShadowToPanel()

        ' Added labels stay in the panel's Controls, so checking the right shadow's name keeps
        ' repeated paints from stacking new strips. The down label is only ever added together
        ' with it.
        If m_Panel.Controls.ContainsKey(m_Panel.Name & "RightShadow") Then
            Exit Sub
        End If

        Dim newRightLabel As New Label()
        newRightLabel.Name = m_Panel.Name & "RightShadow"
        newRightLabel.Width = 4
        newRightLabel.BackColor = System.Drawing.Color.Gray
        m_Panel.Controls.Add(newRightLabel)
        newRightLabel.Dock = DockStyle.Right
        newRightLabel.BringToFront()

        Dim newDownLabel As New Label()
        newDownLabel.Name = m_Panel.Name & "DownShadow"
        newDownLabel.Height = 4
        newDownLabel.BackColor = System.Drawing.Color.Gray
        m_Panel.Controls.Add(newDownLabel)
        newDownLabel.Dock = DockStyle.Bottom
        newDownLabel.BringToFront()

    End Sub

End Class
