' Paints a GroupBox's background as a vertical gradient over its whole size. It can also add a
' drop shadow made of two 4-pixel black labels docked to the box's right and bottom edges. An
' instance holds the box and the PaintEventArgs of one Paint event, so it draws into that event's
' Graphics.
Imports System.Drawing
Imports System.Windows.Forms

Public Class cls_PaintGroupBox

    Private m_Groupbox As GroupBox = Nothing
    Private m_PaintEventArgs As PaintEventArgs = Nothing

    Public Sub New()
    End Sub

    Public Sub New(TheGroupBox As GroupBox, ThePaintEventArgs As PaintEventArgs)

        m_Groupbox = TheGroupBox
        m_PaintEventArgs = ThePaintEventArgs

    End Sub

    Public Function Paint(TheColor1 As Color, TheColor2 As Color, TheWithShadow As Boolean) As Integer

        Dim rec As Rectangle = New Rectangle(0, 0, m_Groupbox.Width, m_Groupbox.Height)
        Dim brush As Brush = New System.Drawing.Drawing2D.LinearGradientBrush(rec, TheColor1, TheColor2, System.Drawing.Drawing2D.LinearGradientMode.Vertical)
        m_PaintEventArgs.Graphics.FillRectangle(brush, rec)
        brush.Dispose()
        If TheWithShadow Then
            ShadowToGroupBox()
        End If

        Return (0)
    End Function

    ''' <summary>
    ''' Uses a fixed colour pair: the pale colour is at the top and the stronger blue at the bottom,
    ''' since LinearGradientMode.Vertical starts with the first colour at the top.
    ''' </summary>
    Public Function Paint(TheWithShadow As Boolean) As Integer

        Dim TheColor1, TheColor2 As Color

        TheColor2 = Color.FromArgb(71, 183, 254)
        TheColor1 = Color.FromArgb(227, 243, 253)

        Return Paint(TheColor1, TheColor2, TheWithShadow)

    End Function

    Public Sub ShadowToGroupBox()

        ' The shadow labels become child controls that outlast repaints. Only the right label's
        ' name is checked, so the pair is added once per box.
        If m_Groupbox.Controls.ContainsKey(m_Groupbox.Name & "RightShadow") Then
            Exit Sub
        End If

        Dim newRightLabel As New Label()
        newRightLabel.Name = m_Groupbox.Name & "RightShadow"
        newRightLabel.Width = 4
        newRightLabel.BackColor = System.Drawing.Color.Black
        m_Groupbox.Controls.Add(newRightLabel)
        newRightLabel.Dock = DockStyle.Right
        newRightLabel.BringToFront()

        Dim newDownLabel As New Label()
        newDownLabel.Name = m_Groupbox.Name & "DownShadow"
        newDownLabel.Height = 4
        newDownLabel.BackColor = System.Drawing.Color.Black
        m_Groupbox.Controls.Add(newDownLabel)
        newDownLabel.Dock = DockStyle.Bottom
        newDownLabel.BringToFront()

    End Sub


End Class
