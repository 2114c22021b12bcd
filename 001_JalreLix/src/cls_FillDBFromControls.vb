' Saves the value of one form control through a stored procedure. The control's Tag steers
' everything: it is a semicolon-separated list in which the single-letter markers W, V, L and D
' are each followed by their data. SaveToDB sends the value, with frame, sub-function, row ID and
' final flag, to a fixed procedure. It then writes any value the procedure returns back into the
' control and colours the linked label. DB_Fill instead calls a procedure named after the table
' and returns its first result cell. The Tag is copied once, in the constructor, so later Tag
' changes need a new instance.
Imports System.Drawing
Imports System.Windows.Forms
Public Class cls_FillDBFromControls

    Private m_ClassName As String = "cls_FillDBFromControls"
    ''' <summary>
    ''' Fixed procedure used by SaveToDB. DB_Fill overwrites it with a table-specific name.
    ''' </summary>
    Private m_StoredProc As String = "SP_KA50_P1_SAVE14"
    Private m_Control As Control
    Private m_ControlTag As String
    ''' <summary>
    ''' ID of the record being edited, sent as IDOfAnyTable by SaveToDB and as ID by DB_Fill.
    ''' </summary>
    Private m_RowID As Integer
    Private m_FrameName As String
    Private m_SubFunctionName As String
    Private m_ConnectionDef() As Integer
    Private m_IsFinal As Integer

    Sub New(TheControl As Control, TheRowID As Integer, TheConnectionDef() As Integer, TheFrameName As String,
            TheSubFunctionName As String, TheIsFinal As Integer)

        m_Control = TheControl
        m_ControlTag = m_Control.Tag
        m_RowID = TheRowID
        m_ConnectionDef = TheConnectionDef
        m_SubFunctionName = TheSubFunctionName
        m_FrameName = TheFrameName
        m_IsFinal = TheIsFinal

    End Sub

    Sub New(TheControl As Control, TheRowID As Integer, TheConnectionDef As Integer, TheFrameName As String,
            TheSubFunctionName As String, TheIsFinal As Integer)
        m_Control = TheControl
        m_ControlTag = m_Control.Tag
        m_RowID = TheRowID
        ' The single-number constructor wraps its value in a one-element array, so both
        ' constructors give the field the same type.
        m_ConnectionDef = {TheConnectionDef}
        m_SubFunctionName = TheSubFunctionName
        m_FrameName = TheFrameName
        m_IsFinal = TheIsFinal

    End Sub

    ''' <summary>
    ''' Always returns 0. The real outcome is the colour string passed back through TheLabelColor,
    ''' plus any value the procedure writes into the control. Example Tag
    ''' "W;TX;Orders;Amount;INT;L;lblAmount": INDEXW is 0, so TableName is Orders, ColName is Amount
    ''' and TypeName is INT. The code TX selects the TextBox branch, and label lblAmount gets the
    ''' returned colour.
    ''' </summary>
    Function SaveToDB(ByRef TheLabelColor As String) As Integer

        Dim INDEXW, INDEXV As Integer
        Dim ArrayTag() As String
        Dim RetDataTable As DataTable
        Dim RowData As Object

        ' Wir haben einen gueltigen DBfeldnamen, also abspeichern
        If Not m_ControlTag Is Nothing Then

            Try

                ' Markers match whole tokens only, and the first occurrence wins. The fields after
                ' W are read at fixed offsets, so a Tag with fewer than four tokens after W throws
                ' and ends in the catch.
                ArrayTag = m_ControlTag.Split(";")
                INDEXW = GetIndexOf("W", ArrayTag)
                INDEXV = GetIndexOf("V", ArrayTag)

                If INDEXW > -1 Then

                    Dim ParameterDictionary As New cls_DBDictionary(8)
                    ParameterDictionary.Add("FrameName", m_FrameName)
                    ParameterDictionary.Add("SubFuncName", m_SubFunctionName)
                    ParameterDictionary.Add("IDOfAnyTable", m_RowID)
                    ParameterDictionary.Add("TableName", ArrayTag(INDEXW + 2))
                    ParameterDictionary.Add("ColName", ArrayTag(INDEXW + 3))
                    ParameterDictionary.Add("TypeName", ArrayTag(INDEXW + 4))
                    ParameterDictionary.Add("IsFinal", m_IsFinal)

                    ' Each branch either adds the Value parameter or returns 0 without calling the
                    ' procedure.
                    Select Case ArrayTag(INDEXW + 1)

                        Case "RB"
                            ' Only the checked button of a group saves, sending the token after V
                            ' as the value. Without a V marker no Value parameter is added, and
                            ' the procedure is still called.
                            If INDEXV > -1 Then
                                If CType(m_Control, RadioButton).Checked Then
                                    ParameterDictionary.Add("Value", ArrayTag(INDEXV + 1))
                                Else
                                    Return 0
                                End If
                            End If

                        Case "TX"
                            ParameterDictionary.Add("Value", CType(m_Control, TextBox).Text)

                        Case "CHECK"
                            ParameterDictionary.Add("Value", CType(m_Control, CheckBox).Checked)

                        Case "DTP"
                            ' An unchecked DateTimePicker is saved as DBNull. Otherwise the date
                            ' is sent as text from Value.ToString, so its form follows the current
                            ' culture.
                            If CType(m_Control, DateTimePicker).Checked = False Then
                                ParameterDictionary.Add("Value", DBNull.Value)
                            Else
                                ParameterDictionary.Add("Value", CType(m_Control, DateTimePicker).Value.ToString)
                            End If

                        Case "CB"
                            ParameterDictionary.Add("Value", CType(m_Control, ComboBox).SelectedValue)
                            ' An empty ComboBox selection stops the save before the procedure is
                            ' called, even though Value was already added.
                            If CType(m_Control, ComboBox).SelectedValue Is Nothing Then
                                Return (0)
                            End If

                        Case Else
                            Return (0)

                    End Select

                    RetDataTable = New cls_DbGetByStoredProc(ParameterDictionary, m_StoredProc, m_ConnectionDef).StoredProcRead
                    ' The first result row is read by position: column 0 is a status, 1 a message,
                    ' 2 a value to put back into the control and 3 the label colour.
                    RowData = RetDataTable.Rows(0).Item(0)
                    TheLabelColor = RetDataTable.Rows(0).Item(3)
                    ' FEHLERFARBE SETZEN
                    SetLabelColor(m_Control, ArrayTag, TheLabelColor)

                    ' Status 0 accepts the save and may overwrite the control with the stored
                    ' value. Any other status shows the message from column 1 and leaves the
                    ' control unchanged.
                    Select Case RowData

                        Case 0

                            If Not RetDataTable.Rows(0).Item(2) Is DBNull.Value Then

                                Select Case ArrayTag(INDEXW + 1)

                                    Case "RB"
                                        CType(m_Control, RadioButton).Checked = RetDataTable.Rows(0).Item(2)

                                    Case "TX"
                                        CType(m_Control, TextBox).Text = RetDataTable.Rows(0).Item(2)

                                    Case "CHECK"
                                        CType(m_Control, CheckBox).Checked = RetDataTable.Rows(0).Item(2)

                                    Case "DTP"
                                        ' DBNull is already filtered out above, so this check only
                                        ' catches Nothing.
                                        If RetDataTable.Rows(0).Item(2) Is Nothing Then
                                            CType(m_Control, DateTimePicker).Checked = False
                                        Else
                                            CType(m_Control, DateTimePicker).Value = RetDataTable.Rows(0).Item(2)
                                        End If

                                    Case "CB"
                                        CType(m_Control, ComboBox).SelectedValue = RetDataTable.Rows(0).Item(2)

                                    Case Else
                                End Select

                            End If

                        Case Else
                            MsgBox(RetDataTable.Rows(0).Item(1))

                    End Select

                    Return (0)

                Else
                    Return (0)
                End If

            Catch ex As Exception
                Dim ClsError As New cls_Error(m_ClassName, "SaveToDB", ex)
                ClsError.PresentFrameErrors()
                Return 0

            End Try
        Else
            Return (0)
        End If

    End Function

    ''' <summary>
    ''' Scans for the first token equal to TheChar and returns its position, or -1 if it is absent.
    ''' For example, "L" in "W;TX;L" gives 2.
    ''' </summary>
    Private Function GetIndexOf(TheChar As String, TheString() As String) As Integer

        Dim Index As Short
        For Index = 0 To TheString.GetUpperBound(0)
            If TheString(Index) = TheChar Then
                Return Index
            End If
        Next

        Return -1

    End Function

    ''' <summary>
    ''' Looks for the control named by the token after the L marker among the siblings of
    ''' TheControl, that is in its parent's Controls. Returns Nothing when there is no L marker or
    ''' no sibling has that name.
    ''' </summary>
    Private Function FindControl(TheControl As Control, TheString() As String) As Control

        Dim TestControl As Control
        Dim INDEXL As Integer

        TestControl = Nothing
        INDEXL = GetIndexOf("L", TheString)

        If INDEXL > -1 Then
            For Each TestControl In TheControl.Parent.Controls()
                If TestControl.Name = TheString(INDEXL + 1) Then
                    Return TestControl
                End If
            Next
        End If

        Return (Nothing)

    End Function

    ''' <summary>
    ''' Only the exact string "RED" turns the label red; every other value, including an empty one,
    ''' sets it to black. The found control must be a Label, or the cast throws.
    ''' </summary>
    Private Sub SetLabelColor(TheControl As Control, TheString() As String, TheColor As String)

        ' Finde das Label
        Dim TestControl As Control

        TestControl = FindControl(TheControl, TheString)
        If Not TestControl Is Nothing Then

            If TheColor = "RED" Then
                CType(TestControl, Label).ForeColor = Color.Red
            Else
                CType(TestControl, Label).ForeColor = Color.Black
            End If
        End If

    End Sub

    ''' <summary>
    ''' Saves a RadioButton or TextBox through a procedure named from the table field, for table
    ''' Orders "SP_Orders_SAVE14", and returns column 0 of the first result row. Both the W and V
    ''' markers are required, even for a TextBox; without them 0 is returned and nothing is called.
    ''' </summary>
    Public Function DB_Fill() As Integer

        Dim ArrayTag() As String
        Dim INDEXD, INDEXW, INDEXV As Integer
        Dim DbResultTable As DataTable
        Dim ParameterDictionary As cls_DBDictionary

        ' Wert holen und Datenbankfeldbezeichnung ermitteln
        ArrayTag = m_ControlTag.Split(";")
        INDEXD = GetIndexOf("D", ArrayTag)
        INDEXW = GetIndexOf("W", ArrayTag)
        INDEXV = GetIndexOf("V", ArrayTag)

        ' Wert aus feld lesen und in geeignetes Transferfeld schreiben
        If INDEXW > -1 And INDEXV > -1 Then

            m_StoredProc = "SP_" & ArrayTag(INDEXW + 2) & "_SAVE14"

            ParameterDictionary = New cls_DBDictionary(10)
            ParameterDictionary.Add("ID", m_RowID)
            ParameterDictionary.Add("ColName", ArrayTag(INDEXW + 3))
            ParameterDictionary.Add("TypeName", ArrayTag(INDEXW + 4))

            Select Case ArrayTag(INDEXW + 1)

                ' A checked button is sent only once. After saving, "D;1;" is put in front of the
                ' Tag, and GetIndexOf finds the first D. A later instance reading this Tag
                ' therefore sees D followed by 1 and returns 0. A Tag starting with "D;0" is still
                ' saved.
                Case "RB"
                    If CType(m_Control, RadioButton).Checked Then
                        If INDEXD > -1 Then

                            If ArrayTag(INDEXD + 1) = "0" Then
                                ParameterDictionary.Add("Value", ArrayTag(INDEXV + 1))
                                m_Control.Tag = "D;1;" + m_Control.Tag
                            Else
                                Return (0)
                            End If

                        Else

                            ParameterDictionary.Add("Value", ArrayTag(INDEXV + 1))
                            m_Control.Tag = "D;1;" + m_Control.Tag

                        End If
                    Else
                        Return (0)
                    End If

                Case "TX"
                    ParameterDictionary.Add("Value", CType(m_Control, TextBox).Text)

                Case Else
                    Return (0)

            End Select

            DbResultTable = New cls_DbGetByStoredProc(ParameterDictionary, m_StoredProc, m_ConnectionDef).StoredProcRead
            ' The first cell is converted to the Integer result. An empty result table throws out
            ' of this method, which has no Try block.
            Return (DbResultTable.Rows(0).Item(0))

        Else
            Return 0

        End If

    End Function

End Class
