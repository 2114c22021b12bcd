' Owner-draws one ListBox item from a DataTable. The text comes from the row at the item's index,
' in the column named by the present-value string given to the constructor. Create an instance
' with all four arguments for each DrawItem event, then call Draw. The parameterless constructor
' leaves the table empty, so Draw then draws nothing.
Imports System.Drawing
Imports System.Windows.Forms

Public Class cls_DrawListbox

    Private m_Listbox As ListBox = Nothing
    Private m_DrawItemEventArgs As DrawItemEventArgs = Nothing
    Private m_DataTable As DataTable
    Private m_PresentValue As String = ""

    Public Sub New()

    End Sub

    Public Sub New(TheListbox As ListBox, TheDrawItemEventArgs As DrawItemEventArgs, TheDataTable As DataTable, ThePresentValue As String)

        m_Listbox = TheListbox
        m_DrawItemEventArgs = TheDrawItemEventArgs
        m_DataTable = TheDataTable
        m_PresentValue = ThePresentValue

    End Sub

    Public Function Draw() As Integer

        Try

            If Not m_DataTable Is Nothing Then
                If m_DataTable.Rows.Count > 0 Then

                    ' Rows are matched to list items by position only, so the table's row order
                    ' must equal the listbox's item order.
                    Dim TheText As String = m_DataTable.Rows(m_DrawItemEventArgs.Index).Item(m_PresentValue)
                    Dim TheFont As Font = m_Listbox.Font

                    m_DrawItemEventArgs.DrawBackground()
                    ' Selected items keep the highlight from DrawBackground. Unselected items with
                    ' an even index (0, 2, 4) get an AliceBlue stripe.
                    If (m_DrawItemEventArgs.State And DrawItemState.Selected) = 0 Then
                        If m_DrawItemEventArgs.Index Mod 2 = 0 Then
                            m_DrawItemEventArgs.Graphics.FillRectangle(Brushes.AliceBlue, m_DrawItemEventArgs.Bounds)
                        End If
                    End If

                    Using TheBrush As New System.Drawing.SolidBrush(m_DrawItemEventArgs.ForeColor)
                        m_DrawItemEventArgs.Graphics.DrawString(TheText, TheFont, TheBrush, m_DrawItemEventArgs.Bounds.X, m_DrawItemEventArgs.Bounds.Y)
                    End Using

                End If
            End If

        Catch ex As Exception

            Dim ClsError As New cls_Error("cls_DrawListbox", "Draw", ex)
            ClsError.PresentFrameErrors()

        End Try

        Return (0)

    End Function

End Class
