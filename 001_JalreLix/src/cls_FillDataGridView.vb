Imports System.Drawing
Imports System.Windows.Forms

Public Class cls_FillDataGridView

    Private m_ClassName As String = "cls_FillDataGridView"
    Private m_StoredProc As String = ""
    Private m_ConnectionDef() As Integer
    ''' <summary>
    ''' Parameters handed unchanged to the stored procedure call.
    ''' </summary>
    Private m_cls_DBDictionary As cls_DBDictionary
    Private m_DataGridView As DataGridView
    Private m_Control As Control
    Private m_ControlTag As String
    Private m_RowID As Integer
    Private m_FrameName As String
    Private m_SubFunctionName As String
    Private m_IsFinal As Integer

    Public Sub New(ByVal TheDictionary As cls_DBDictionary, ByVal TheStoredProc As String,
                   ByVal TheConnectionDef() As Integer, ByVal TheDataGridView As DataGridView)
        m_cls_DBDictionary = TheDictionary
        m_ConnectionDef = TheConnectionDef
        m_StoredProc = TheStoredProc
        m_DataGridView = TheDataGridView
    End Sub

    Public Sub New(ByVal TheDictionary As cls_DBDictionary, ByVal TheStoredProc As String,
                   ByVal TheConnectionDef As Integer, ByVal TheDataGridView As DataGridView)

        m_cls_DBDictionary = TheDictionary
        m_ConnectionDef = {TheConnectionDef}
        m_StoredProc = TheStoredProc
        m_DataGridView = TheDataGridView
    End Sub

    ''' <summary>
    ''' Always returns 0. The data reaches the caller through TheBindingSource, whose DataSource is
    ''' replaced, and through the grid itself.
    ''' </summary>
    Public Function FillGridView(ByRef TheBindingSource As BindingSource, ByRef TheInWidthSetting As Boolean) As Long

        TheBindingSource.DataSource = New cls_DbGetByStoredProc(m_cls_DBDictionary, m_StoredProc, m_ConnectionDef).StoredProcRead
        m_DataGridView.AutoGenerateColumns = True
        m_DataGridView.DataSource = TheBindingSource
        FormatDataGridViews(m_DataGridView, TheInWidthSetting)
        ''
        Return 0

    End Function

    Public Sub FormatDataGridViews(ByRef TheDataGridview As DataGridView, ByRef TheInWidthSetting As Boolean)

        Dim Index, [Until] As UShort
        Dim TestString As String
        Try
            ' BEI AENDERUNGEN ebenfalls in mdlEmFunctions Wirdlistaktualisieren
            [Until] = TheDataGridview.Columns.Count - 1
            Index = 0

            Do While Index <= [Until]
                ' A column name shorter than four characters is taken whole and has no prefix.
                TestString = Left(TheDataGridview.Columns(Index).Name, 4)
                ' The four-character prefix selects format and alignment and is removed from the
                ' header. For example, a column CUR_Amount is headed Amount and shows 1234.5 as
                ' 1,234.50 under comma grouping. INT_ uses "#", which shows zero as empty. Unknown
                ' prefixes keep their full name as header.
                Select Case TestString
                    Case "CUR_"
                        TheDataGridview.Columns(Index).DefaultCellStyle.Format = "#,##0.00"
                        TheDataGridview.Columns(Index).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
                        TheDataGridview.Columns(Index).HeaderText = TheDataGridview.Columns(Index).Name.Substring(4)
                    Case "INT_"
                        TheDataGridview.Columns(Index).DefaultCellStyle.Format = "#"
                        TheDataGridview.Columns(Index).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
                        TheDataGridview.Columns(Index).HeaderText = TheDataGridview.Columns(Index).Name.Substring(4)
                    Case "PRZ_"
                        TheDataGridview.Columns(Index).DefaultCellStyle.Format = "#0.00"
                        TheDataGridview.Columns(Index).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
                        TheDataGridview.Columns(Index).HeaderText = TheDataGridview.Columns(Index).Name.Substring(4)
                    Case "DAT_"
                        TheDataGridview.Columns(Index).DefaultCellStyle.Format = "dd.MM.yyyy"
                        TheDataGridview.Columns(Index).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
                        TheDataGridview.Columns(Index).HeaderText = TheDataGridview.Columns(Index).Name.Substring(4)
                    Case "STR_"
                        TheDataGridview.Columns(Index).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
                        TheDataGridview.Columns(Index).HeaderText = TheDataGridview.Columns(Index).Name.Substring(4)
                End Select
                ' Every column, prefixed or not, shows DBNull as empty text and is read-only.
                TheDataGridview.Columns(Index).DefaultCellStyle.NullValue = ""
                TheDataGridview.Columns(Index).ReadOnly = True
                ' The flag is True only while the stored width is assigned. Because it is passed
                ' by reference, the caller's variable can mark width changes made here.
                TheInWidthSetting = True
                ' Width is read with GetSetting under the application name given here, section
                ' frm_Main_ plus grid and column name, key Width. It defaults to 100 when nothing
                ' was saved.
                TheDataGridview.Columns(Index).Width = GetSetting("BusinessPagePlus", "frm_Main_" & TheDataGridview.Name & "_" & TheDataGridview.Columns(Index).Name, "Width", 100)
                TheInWidthSetting = False

                Index += 1
            Loop

            ' ROWS SELECTED
            If m_DataGridView.Rows.Count > 0 Then
                [Until] = TheDataGridview.Rows.Count - 1
                Index = 0
                ' Stepping by 2 from row 0 colours the even rows. With 5 rows Until is 4, so rows
                ' 0, 2 and 4 turn AliceBlue.
                Do While Index <= [Until]
                    TheDataGridview.Rows(Index).DefaultCellStyle.BackColor = Color.AliceBlue
                    Index += 2
                Loop
            End If
        Catch ex As Exception
            Dim ClsError As New cls_Error(TheDataGridview.Name, "FormatDataGridViews", ex)
            ClsError.PresentFrameErrors()
        End Try
    End Sub

End Class
