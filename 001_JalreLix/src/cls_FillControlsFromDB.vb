' Fills Windows Forms controls from the first row of a DataTable, driven by each control's Tag. A
' Tag is a semicolon-separated list in which an "R" entry is followed by a property name (or
' "NIX"), a column name, a format ("String" or a .NET format), a null or flag rule and,
' optionally, "COLOR". There are two separate paths. FillTheContainer loads the table (or takes
' one) and passes it to FillAllContainer, which walks Panels, GroupBoxes and ToolStrips
' recursively and copies values directly through FillAllControls and FillAllToolstripItems.
' Controls_Fill loads the table, stores a font in fields and lets Controls_Fill_2 create data
' bindings through one BindingSource. The first path reports each failure through cls_Error and
' carries on, while the second rethrows and stops; Option Strict Off allows the late-bound
' containers and tags and the implicit conversion of cells to String, Boolean and Date.
Option Strict Off

Public Class cls_FillControlsFromDB
    ''' <summary>
    ''' Class name passed to cls_Error, so that every reported failure names this class as its
    ''' origin.
    ''' </summary>
    Dim m_ClassName As String = "cls_FillControlsFromDB"
    Dim m_StoredProc As String
    Dim m_IDKeyWordStoredProc As String
    Dim m_RowID As Integer
    Dim m_ConnectionDef() As Integer
    Dim m_TimerMerker As Long
    Dim m_InLoad As Boolean
    Dim m_Schrift As String
    Dim m_SchriftGrösse As Double
    Dim m_DataTable As DataTable
    ''' <summary>
    ''' Stores what FillTheContainer(Object) and Controls_Fill need to load their table: the stored
    ''' procedure, the keyword and row ID passed to cls_DBDictionary, and the connection definitions
    ''' passed to cls_DbGetByStoredProc.
    ''' </summary>
    Public Sub New(ByVal TheID As Integer, ByVal TheStoredProc As String, ByVal TheIDKeyWordStoredProc As String, ByVal TheConnectionDef() As Integer)
        m_RowID = TheID
        m_StoredProc = TheStoredProc
        m_IDKeyWordStoredProc = TheIDKeyWordStoredProc
        m_ConnectionDef = TheConnectionDef
    End Sub
    Public Sub New(ByVal TheID As Integer, ByVal TheStoredProc As String, ByVal TheIDKeyWordStoredProc As String, ByVal TheConnectionDef As Integer)
        m_RowID = TheID
        m_StoredProc = TheStoredProc
        m_IDKeyWordStoredProc = TheIDKeyWordStoredProc
        ' The connection definition is always held as an array; this overload wraps its single
        ' value in a one-element array so both constructors reach cls_DbGetByStoredProc the same
        ' way.
        m_ConnectionDef = {TheConnectionDef}
    End Sub
    ''' <summary>
    ''' Leaves the stored-procedure fields unset, so only the overloads that receive a ready
    ''' DataTable have data to work with.
    ''' </summary>
    Public Sub New()
    End Sub

    Public Sub FillTheContainer(ByRef TheContainer As Object, ByVal TheDataTable As DataTable)
        ' --------------------------------------------------------------------
        'AUFGABE: Holen der Daten aus Datenbank, soll alle Controls mit ihren
        '         Namen, die in einem Feld der Datenbank stehen füllen, wo immer
        '         es geht soll man die Daten mit Databinding binden
        ' --------------------------------------------------------------------
        FillAllContainer(TheContainer, TheDataTable)
    End Sub
    ''' <summary>
    ''' Loads the table with the constructor's stored procedure, keyword and row ID, then fills
    ''' exactly as the DataTable overload does.
    ''' </summary>
    Public Sub FillTheContainer(ByRef TheContainer As Object)
        Dim ADic As New cls_DBDictionary(m_IDKeyWordStoredProc, m_RowID)
        Dim TheDataTable As DataTable = New cls_DbGetByStoredProc(ADic, m_StoredProc, m_ConnectionDef).StoredProcLoad()
        FillAllContainer(TheContainer, TheDataTable)
    End Sub
    ''' <summary>
    ''' Walks the direct children of TheContainer, which is late-bound and only needs a Controls
    ''' collection. Panels and GroupBoxes are filled recursively first; then their own Tag decides
    ''' visibility. Each child has its own Try, so an error, for example Rows(0) on an empty table
    ''' while a container tag is read, is reported and the next child is still processed.
    ''' </summary>
    Public Sub FillAllContainer(ByRef TheContainer As Object, ByVal TheDataTable As DataTable)
        Dim ACont As Control
        Dim ATagArray() As String
        Dim AIndexRead As Integer = 0
        For Each ACont In TheContainer.Controls
            Try
                If TypeOf ACont Is Panel Or TypeOf ACont Is GroupBox Then
                    FillAllContainer(ACont, TheDataTable)
                    If ACont.Tag IsNot Nothing Then
                        ' Example: tag "R;NIX;Col1;String;NULLV" gives AIndexRead 0, column Col1
                        ' at index 2 and rule NULLV at index 4, so a null Col1 hides the panel. A
                        ' tag too short for index 4 only throws when the cell is null, and that
                        ' error is reported for this child.
                        ATagArray = ACont.Tag.Split(";")
                        AIndexRead = GetIndexOf("R", ATagArray)
                        If AIndexRead > -1 Then
                            If TheDataTable.Columns.IndexOf(ATagArray(AIndexRead + 2)) > -1 Then
                                ' Visible and Enabled are reset to True on every fill, so a
                                ' container hidden or disabled by an earlier fill comes back once
                                ' its column holds a value again.
                                ACont.Visible = True
                                ACont.Enabled = True
                                If TheDataTable.Rows(0)(ATagArray(AIndexRead + 2)) Is DBNull.Value Then
                                    If ATagArray(AIndexRead + 4) = "NULLV" Then
                                        ACont.Visible = False
                                    ElseIf ATagArray(AIndexRead + 4) = "NULLE" Then
                                        ACont.Enabled = False
                                    End If
                                End If
                            End If
                        End If
                    End If
                ElseIf TypeOf ACont Is ToolStrip Then
                    ' The strip's items are filled before the strip's own tag is evaluated; the
                    ' strip then follows the same NULLV/NULLE rule as Panels and GroupBoxes.
                    FillAllToolstripItems(ACont, TheDataTable)
                    If ACont.Tag IsNot Nothing Then
                        ATagArray = ACont.Tag.Split(";")
                        AIndexRead = GetIndexOf("R", ATagArray)
                        If AIndexRead > -1 Then
                            If TheDataTable.Columns.IndexOf(ATagArray(AIndexRead + 2)) > -1 Then
                                ACont.Visible = True
                                ACont.Enabled = True
                                If TheDataTable.Rows(0)(ATagArray(AIndexRead + 2)) Is DBNull.Value Then
                                    If ATagArray(AIndexRead + 4) = "NULLV" Then
                                        ACont.Visible = False
                                    ElseIf ATagArray(AIndexRead + 4) = "NULLE" Then
                                        ACont.Enabled = False
                                    End If
                                End If
                            End If
                        End If
                    End If
                Else
                    FillAllControls(ACont, TheDataTable)
                End If
            Catch ex As Exception
                Dim Fehler As New cls_Error(m_ClassName, "FillAllContainer", ex)
                Fehler.PresentFrameErrors()
            End Try
        Next
    End Sub
    ''' <summary>
    ''' Copies the row-0 value named in the tag into one control, choosing the target property by
    ''' control type. Controls with no tag, an empty tag or no R entry are left alone. Any
    ''' exception, including a failed implicit conversion of the cell, is reported through cls_Error
    ''' and ends the work on this control only.
    ''' </summary>
    Public Sub FillAllControls(ByRef TheControl As Object, ByVal TheDataTable As DataTable)
        ' --------------------------------------------------------------------
        'AUFGABE: Holen der Daten aus Datenbank, soll alle Controls mit ihren
        '         Namen, die in einem Feld der Datenbank stehen füllen, wo immer
        '         es geht soll man die Daten mit Databinding binden
        ' --------------------------------------------------------------------
        Dim ArrayTag() As String
        Dim INDEXR As Integer = 0
        Try
            If TheControl.Tag IsNot Nothing And Not TheControl.Tag = "" Then
                ArrayTag = TheControl.Tag.Split(";")

                INDEXR = GetIndexOf("R", ArrayTag)

                ' FEV rule: a companion column named column plus "_F" carries a flag. FD disables
                ' the control, FE enables it, FV shows it and FI hides it, while any other flag
                ' leaves it unchanged. The upper-bound check makes sure index INDEXR+4 exists;
                ' with R at 0, the tag needs at least five entries.
                If TypeOf TheControl Is TextBox Or TypeOf TheControl Is Label Or TypeOf TheControl Is CheckBox Then
                    If INDEXR > -1 Then
                        If Not ArrayTag.GetUpperBound(0) < INDEXR + 4 Then
                            If ArrayTag(INDEXR + 4) = "FEV" Then
                                If TheDataTable.Columns.IndexOf(ArrayTag(INDEXR + 2) & "_F") > -1 Then
                                    If TheDataTable.Rows(0)(ArrayTag(INDEXR + 2) & "_F") = "FD" Then
                                        TheControl.Enabled = False
                                    ElseIf TheDataTable.Rows(0)(ArrayTag(INDEXR + 2) & "_F") = "FE" Then
                                        TheControl.Enabled = True
                                    ElseIf TheDataTable.Rows(0)(ArrayTag(INDEXR + 2) & "_F") = "FV" Then
                                        TheControl.Visible = True
                                    ElseIf TheDataTable.Rows(0)(ArrayTag(INDEXR + 2) & "_F") = "FI" Then
                                        TheControl.Visible = False
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If

                ' COLOR rule at INDEXR+5: the companion column named column plus "_L" holds a
                ' colour code, and SetLabelColor recolours the label named after the tag's L
                ' entry. This runs even when the main column is missing.
                If TypeOf TheControl Is TextBox Or TypeOf TheControl Is Label Then
                    If INDEXR > -1 Then
                        If Not ArrayTag.GetUpperBound(0) < INDEXR + 5 Then
                            If ArrayTag(INDEXR + 5) = "COLOR" Then
                                If TheDataTable.Columns.IndexOf(ArrayTag(INDEXR + 2) & "_L") > -1 Then
                                    SetLabelColor(TheControl, ArrayTag, TheDataTable.Rows(0)(ArrayTag(INDEXR + 2) & "_L").ToString)
                                End If
                            End If
                        End If
                        ' Text is only written when the main column exists; a missing column keeps
                        ' the design-time text.
                        If TheDataTable.Columns.IndexOf(ArrayTag(INDEXR + 2)) > -1 Then
                            If TypeOf TheControl Is TextBox Then
                                Try
                                    ' For a TextBox, NIX in the property position skips the value,
                                    ' but the FEV and COLOR rules above have already been applied.
                                    If ArrayTag(INDEXR + 1) = "NIX" Then
                                    ElseIf ArrayTag(INDEXR + 3) = "String" Then
                                        CType(TheControl, TextBox).Text = TheDataTable.Rows(0)(ArrayTag(INDEXR + 2))
                                        ' MaxLength follows the column's MaxLength when the schema
                                        ' reports a positive one; otherwise, such as the default
                                        ' -1, the box falls back to 16 characters.
                                        If TheDataTable.Columns(ArrayTag(INDEXR + 2)).MaxLength > 0 Then
                                            CType(TheControl, TextBox).MaxLength = TheDataTable.Columns(ArrayTag(INDEXR + 2)).MaxLength
                                        Else
                                            CType(TheControl, TextBox).MaxLength = 16
                                        End If
                                    Else
                                        ' A non-String format is wrapped as a composite item: "N2"
                                        ' becomes "{0:N2}", so a cell holding 1234.5 shows as
                                        ' 1,234.50 under an English culture, and a null cell
                                        ' formats to an empty string.
                                        CType(TheControl, TextBox).Text = String.Format("{0:" & ArrayTag(INDEXR + 3) & "}", TheDataTable.Rows(0)(ArrayTag(INDEXR + 2)))
                                    End If
                                Catch ex As Exception
                                    ' Rethrown so that the outer Catch of this method reports it.
                                    Throw
                                End Try
                            ElseIf TypeOf TheControl Is Label Then
                                If ArrayTag(INDEXR + 3) = "String" Then
                                    CType(TheControl, Label).Text = TheDataTable.Rows(0)(ArrayTag(INDEXR + 2))
                                Else
                                    CType(TheControl, Label).Text = String.Format("{0:" & ArrayTag(INDEXR + 3) & "}", TheDataTable.Rows(0)(ArrayTag(INDEXR + 2)))
                                End If
                            Else
                                If Environment.UserInteractive Then MsgBox("Fehler in FillAllControls")
                            End If
                        End If
                    End If
                ElseIf TypeOf TheControl Is RadioButton Then
                    If INDEXR > -1 Then
                        If TheDataTable.Columns.IndexOf(ArrayTag(INDEXR + 2)) > -1 Then
                            ' The cell is converted implicitly to Boolean; a null cell cannot be
                            ' converted, and the error is reported by the outer Catch.
                            CType(TheControl, RadioButton).Checked = TheDataTable.Rows(0)(ArrayTag(INDEXR + 2))
                        End If
                    End If
                ElseIf TypeOf TheControl Is CheckBox Then
                    If INDEXR > -1 Then
                        If TheDataTable.Columns.IndexOf(ArrayTag(INDEXR + 2)) > -1 Then
                            CType(TheControl, CheckBox).Checked = TheDataTable.Rows(0)(ArrayTag(INDEXR + 2))
                        End If
                    End If
                ElseIf TypeOf TheControl Is DateTimePicker Then
                    If INDEXR > -1 Then
                        If TheDataTable.Columns.IndexOf(ArrayTag(INDEXR + 2)) > -1 Then
                            ' A null date unchecks the picker instead of assigning a value, so
                            ' Value keeps its previous date.
                            If TheDataTable.Rows(0)(ArrayTag(INDEXR + 2)) Is DBNull.Value Then
                                CType(TheControl, DateTimePicker).Checked = False
                            Else
                                CType(TheControl, DateTimePicker).Value = TheDataTable.Rows(0)(ArrayTag(INDEXR + 2))
                            End If
                        End If

                        ' COLOR is evaluated here even when the date column itself is missing.
                        If Not ArrayTag.GetUpperBound(0) < INDEXR + 5 Then
                            If ArrayTag(INDEXR + 5) = "COLOR" Then
                                If TheDataTable.Columns.IndexOf(ArrayTag(INDEXR + 2) & "_L") > -1 Then
                                    SetLabelColor(TheControl, ArrayTag, TheDataTable.Rows(0)(ArrayTag(INDEXR + 2) & "_L").ToString)
                                End If
                            End If
                        End If
                    End If
                ElseIf TypeOf TheControl Is ListBox Then
                ElseIf TypeOf TheControl Is Button Then
                    ' Buttons are shown whenever their column exists. A null cell hides the button
                    ' for NULLV and blanks its text otherwise. A tag too short for the rule
                    ' position throws inside the silent Catch, which leaves the button visible
                    ' with its text unchanged.
                    If INDEXR > -1 AndAlso TheDataTable.Columns.IndexOf(ArrayTag(INDEXR + 2)) > -1 Then
                        CType(TheControl, Button).Visible = True
                        If TheDataTable.Rows(0)(ArrayTag(INDEXR + 2)) Is DBNull.Value Then
                            Try
                                Select Case ArrayTag(INDEXR + 4)
                                    Case "NULLV" : TheControl.Visible = False
                                    Case "NULLN" : TheControl.Text = ""
                                    Case Else : TheControl.Text = ""
                                End Select
                            Catch ex As Exception
                            End Try
                        Else
                            If ArrayTag(INDEXR + 3) = "String" Then
                                CType(TheControl, Button).Text = TheDataTable.Rows(0)(ArrayTag(INDEXR + 2))
                            Else
                                ' Unlike the TextBox and Label branches, the format is used here
                                ' as a whole composite string, so the tag must carry "{0:N2}"
                                ' rather than "N2"; a plain "N2" would be shown literally.
                                CType(TheControl, Button).Text = String.Format(ArrayTag(INDEXR + 3), TheDataTable.Rows(0)(ArrayTag(INDEXR + 2)))
                            End If
                        End If
                    End If
                ElseIf TypeOf TheControl Is ComboBox Then
                    If INDEXR > -1 Then
                        If TheDataTable.Columns.IndexOf(ArrayTag(INDEXR + 2)) > -1 Then
                            ' The raw cell object is assigned to SelectedValue without any
                            ' formatting.
                            CType(TheControl, ComboBox).SelectedValue = TheDataTable.Rows(0)(ArrayTag(INDEXR + 2))
                        End If
                    End If
                ElseIf TypeOf TheControl Is DataGridView Then
                End If
            End If
        Catch ex As Exception
            Dim Fehler As New cls_Error(m_ClassName, "FillAllControls", ex)
            Fehler.PresentFrameErrors()
        End Try
    End Sub
    ''' <summary>
    ''' Applies the same tag layout to the items of a ToolStrip and writes Text according to item
    ''' type; ToolStripLabel also covers its derived status labels. Only ToolStripButton has null
    ''' handling, while the other types take the cell as it is, and an item tag without R leaves the
    ''' item untouched.
    ''' </summary>
    Public Sub FillAllToolstripItems(ByVal TheContainer As ToolStrip, ByVal TheDataTable As DataTable)
        Dim FR As ToolStripItem = Nothing
        Dim ArrayTag() As String
        Dim INDEXR As Integer = 0

        ' Only top-level items are visited; items inside drop-downs are not filled. An error is
        ' reported per item, and the items after it are still filled.
        For Each FR In TheContainer.Items
            Try
                If Not FR.Tag Is Nothing Then
                    ArrayTag = FR.Tag.Split(";")
                    INDEXR = GetIndexOf("R", ArrayTag)
                    If TypeOf FR Is ToolStripLabel Then
                        If INDEXR > -1 Then
                            If TheDataTable.Columns.IndexOf(ArrayTag(INDEXR + 2)) > -1 Then
                                If ArrayTag(INDEXR + 3) = "String" Then
                                    CType(FR, ToolStripLabel).Text = TheDataTable.Rows(0)(ArrayTag(INDEXR + 2))
                                Else
                                    ' As with Button, the format is a full composite string such
                                    ' as "{0:N2}".
                                    CType(FR, ToolStripLabel).Text = String.Format(ArrayTag(INDEXR + 3), TheDataTable.Rows(0)(ArrayTag(INDEXR + 2)))
                                End If
                            End If
                        End If
                    ElseIf TypeOf FR Is ToolStripButton Then
                        If INDEXR > -1 Then
                            If TheDataTable.Columns.IndexOf(ArrayTag(INDEXR + 2)) > -1 Then
                                CType(FR, ToolStripButton).Visible = True
                                ' Same null rule as for Buttons: NULLV hides the item, and any
                                ' other rule blanks its text.
                                If TheDataTable.Rows(0)(ArrayTag(INDEXR + 2)) Is DBNull.Value Then
                                    Try
                                        Select Case ArrayTag(INDEXR + 4)
                                            Case "NULLV" : FR.Visible = False
                                            Case "NULLN" : FR.Text = ""
                                            Case Else : FR.Text = ""
                                        End Select
                                    Catch ex As Exception
                                    End Try
                                Else
                                    If ArrayTag(INDEXR + 3) = "String" Then
                                        CType(FR, ToolStripButton).Text = TheDataTable.Rows(0)(ArrayTag(INDEXR + 2))
                                    Else
                                        CType(FR, ToolStripButton).Text = String.Format(ArrayTag(INDEXR + 3), TheDataTable.Rows(0)(ArrayTag(INDEXR + 2)))
                                    End If
                                End If
                            End If
                        End If
                    ElseIf TypeOf FR Is ToolStripSplitButton Then
                        If INDEXR > -1 Then
                            If TheDataTable.Columns.IndexOf(ArrayTag(INDEXR + 2)) > -1 Then
                                If ArrayTag(INDEXR + 3) = "String" Then
                                    CType(FR, ToolStripSplitButton).Text = TheDataTable.Rows(0)(ArrayTag(INDEXR + 2))
                                Else
                                    CType(FR, ToolStripSplitButton).Text = String.Format(ArrayTag(INDEXR + 3), TheDataTable.Rows(0)(ArrayTag(INDEXR + 2)))
                                End If
                            End If
                        End If
                    ElseIf TypeOf FR Is ToolStripDropDownButton Then
                        If INDEXR > -1 Then
                            If TheDataTable.Columns.IndexOf(ArrayTag(INDEXR + 2)) > -1 Then
                                If ArrayTag(INDEXR + 3) = "String" Then
                                    CType(FR, ToolStripDropDownButton).Text = TheDataTable.Rows(0)(ArrayTag(INDEXR + 2))
                                Else
                                    CType(FR, ToolStripDropDownButton).Text = String.Format(ArrayTag(INDEXR + 3), TheDataTable.Rows(0)(ArrayTag(INDEXR + 2)))
                                End If
                            End If
                        End If
                    ElseIf TypeOf FR Is ToolStripComboBox Then
                    ElseIf TypeOf FR Is ToolStripTextBox Then
                        If INDEXR > -1 Then
                            If TheDataTable.Columns.IndexOf(ArrayTag(INDEXR + 2)) > -1 Then
                                If ArrayTag(INDEXR + 3) = "String" Then
                                    CType(FR, ToolStripTextBox).Text = TheDataTable.Rows(0)(ArrayTag(INDEXR + 2))
                                Else
                                    CType(FR, ToolStripTextBox).Text = String.Format(ArrayTag(INDEXR + 3), TheDataTable.Rows(0)(ArrayTag(INDEXR + 2)))
                                End If
                            End If
                        End If
                    ElseIf TypeOf FR Is ToolStripProgressBar Then
                    End If
                End If
            Catch ex As Exception
                Dim Fehler As New cls_Error(m_ClassName, "FillAllToolstripItems", ex)
                Fehler.PresentFrameErrors()
            End Try
        Next
    End Sub
    ''' <summary>
    ''' Returns the position of the first entry equal to TheChar, or -1 if there is none; only whole
    ''' entries match. For "L;lblA;R;Text;Col1;String;NULLN;COLOR" it returns 2 for R and 0 for L,
    ''' which puts the COLOR rule at index 7.
    ''' </summary>
    Private Function GetIndexOf(ByVal TheChar As String, ByVal TheString() As String) As Integer
        Dim i As Int16
        For i = 0 To UBound(TheString)
            If TheString(i) = TheChar Then
                GetIndexOf = i
                Exit Function
            End If
        Next
        GetIndexOf = -1
    End Function
    ''' <summary>
    ''' Looks for the control named in the entry after L, searching only among TheControl's siblings
    ''' in Parent.Controls, so labels in other containers are not found. It returns Nothing when
    ''' there is no L entry or no match.
    ''' </summary>
    Private Function FindControl(ByVal TheControl As Control, ByVal TheString() As String) As Control
        Dim ControlToReturn As Control = Nothing
        Dim i As Integer
        i = GetIndexOf("L", TheString)

        If i > -1 Then
            For Each ControlToReturn In TheControl.Parent.Controls
                If ControlToReturn.Name = TheString(i + 1) Then
                    FindControl = ControlToReturn
                    Exit Function
                End If
            Next
        End If
        FindControl = Nothing
    End Function

    ''' <summary>
    ''' Only the code RED gives red; every other value, including an empty or null cell whose
    ''' ToString is empty, resets the label to black. The found control is cast to Label, so a
    ''' sibling of another type throws and the caller reports the error.
    ''' </summary>
    Private Sub SetLabelColor(ByVal TheControl As Control, ByVal TheString() As String, ByVal TheColor As String)
        Dim MyControl As Control = FindControl(TheControl, TheString)
        If MyControl IsNot Nothing Then
            If TheColor = "RED" Then
                CType(MyControl, Label).ForeColor = Color.Red
            Else
                CType(MyControl, Label).ForeColor = Color.Black
            End If
        End If
    End Sub

    ''' <summary>
    ''' Binding path: loads the table, remembers the font for Controls_Fill_2 and wraps the table in
    ''' a BindingSource. Each call creates a new BindingSource for the bindings it adds.
    ''' </summary>
    Public Sub Controls_Fill(TheContainer As Object, TheSchrift As String, TheSchriftGrösse As Double)
        Try

            Dim ADic As New cls_DBDictionary(m_IDKeyWordStoredProc, m_RowID)
            Dim TheDataTable As DataTable = New cls_DbGetByStoredProc(ADic, m_StoredProc, m_ConnectionDef).StoredProcLoad()

            Dim TheBindingSource As New BindingSource

            ' Must be stored before Controls_Fill_2 runs, because that method reads the font only
            ' from these fields.
            m_Schrift = TheSchrift
            m_SchriftGrösse = TheSchriftGrösse

            TheBindingSource.DataSource = TheDataTable

            Controls_Fill_2(TheBindingSource, TheContainer, TheDataTable)

        Catch ex As Exception
            ' Errors go to the caller unchanged; nothing is reported here.
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Walks the children of TheContainer recursively and binds tagged controls to
    ''' TheBindingSource; TheDataTable is only read for row-0 null checks and W values. Any
    ''' exception is rethrown at once, so the first failing control aborts the rest of the walk,
    ''' unlike in FillAllContainer.
    ''' </summary>
    Public Sub Controls_Fill_2(TheBindingSource As BindingSource, TheContainer As Object, ByRef TheDataTable As DataTable)
        Dim Control As Control
        Dim ArrayTag() As String
        Dim INDEXR As Integer = 0
        Dim INDEXW As Integer = 0
        For Each Control In TheContainer.Controls
            Try
                If TypeOf Control Is Panel Or TypeOf Control Is GroupBox Then
                    Try
                        Controls_Fill_2(TheBindingSource, Control, TheDataTable)
                        If Control.Tag IsNot Nothing Then
                            ArrayTag = Control.Tag.Split(";")
                            INDEXR = GetIndexOf("R", ArrayTag)
                            If INDEXR > -1 Then
                                ' For containers, NIX marks a hide-on-null rule: the Panel or
                                ' GroupBox is hidden when its column in row 0 is null, and nothing
                                ' here makes it visible again.
                                If ArrayTag(INDEXR + 1) = "NIX" Then
                                    If TheDataTable.Rows(0)(ArrayTag(INDEXR + 2)) Is DBNull.Value Then
                                        Control.Visible = False
                                    End If
                                End If
                            End If
                        End If
                    Catch ex As Exception
                        Throw
                    End Try
                ElseIf TypeOf Control Is GroupBox Then
                    Try
                        If CType(Control, GroupBox).Tag IsNot Nothing Then
                            ArrayTag = CType(Control, GroupBox).Tag.Split(";")
                            INDEXR = GetIndexOf("R", ArrayTag)
                            If INDEXR > -1 Then
                                If ArrayTag(INDEXR + 1) = "NIX" Then
                                    If TheDataTable.Rows(0)(ArrayTag(INDEXR + 2)) Is DBNull.Value Then
                                        Control.Visible = False
                                    End If
                                End If
                            End If
                        End If
                    Catch ex As Exception
                        Throw
                    End Try
                ElseIf TypeOf Control Is ToolStrip Then
                    Try
                        Dim TSE As ToolStrip = CType(Control, ToolStrip)
                        ' ToolStrip items are not bound. Their text is copied once from row 0 and
                        ' the stored font is applied. NULLV hides an item and any other rule
                        ' blanks its text, while a silent Catch covers a tag too short for the
                        ' rule position.
                        For Each TTS As ToolStripItem In TSE.Items
                            If TTS.Tag IsNot Nothing Then
                                ArrayTag = CType(TTS.Tag, String).Split(";")
                                INDEXR = GetIndexOf("R", ArrayTag)
                                If INDEXR > -1 Then
                                    If TheDataTable.Rows(0)(ArrayTag(INDEXR + 2)).Equals(DBNull.Value) Then
                                        Try
                                            Select Case ArrayTag(INDEXR + 4)
                                                Case "NULLV" : TTS.Visible = False
                                                Case "NULLN" : TTS.Text = ""
                                                Case Else : TTS.Text = ""
                                            End Select
                                        Catch ex As Exception
                                        End Try
                                    Else
                                        ' Only items with a non-null value get the stored font.
                                        TTS.Text = TheDataTable.Rows(0)(ArrayTag(INDEXR + 2))
                                        TTS.Font = New System.Drawing.Font(m_Schrift, m_SchriftGrösse)
                                    End If
                                End If
                            End If
                        Next
                    Catch ex As Exception
                        Throw
                    End Try
                Else
                    If Control.Tag IsNot Nothing Then
                        ' Every tagged control gets the stored font, even when its tag has no R
                        ' entry.
                        Control.Font = New System.Drawing.Font(m_Schrift, m_SchriftGrösse)
                        ArrayTag = CType(Control.Tag, String).Split(";")
                        INDEXR = GetIndexOf("R", ArrayTag)
                        INDEXW = GetIndexOf("W", ArrayTag)
                        If INDEXR > -1 Then
                            Try
                                ' Binds the property named at INDEXR+1 to the column at INDEXR+2
                                ' with formatting enabled. For example, "R;Text;Col1;N2;NULL0"
                                ' binds Text to Col1, shows it with format N2 and shows a null as
                                ' 0.
                                Dim TheBinding As New Binding(ArrayTag(INDEXR + 1), TheBindingSource, ArrayTag(INDEXR + 2), True)
                                If ArrayTag(INDEXR + 3) <> "String" Then TheBinding.FormatString = ArrayTag(INDEXR + 3)
                                Control.DataBindings.Add(TheBinding)
                                ' With a W entry, the row-0 value at bind time is stored in front
                                ' of the tag as "D;value;", empty for null. For instance, tag
                                ' "W;R;Text;Col1;String" with value 5 becomes
                                ' "D;5;W;R;Text;Col1;String", which shifts the R and W positions
                                ' by two for later readers.
                                If INDEXW > -1 Then Control.Tag = ("D;" & CStr(If(TheDataTable.Rows(0)(ArrayTag(INDEXR + 2)) Is DBNull.Value, "", TheDataTable.Rows(0)(ArrayTag(INDEXR + 2)))) & ";") + Control.Tag
                                ' NullValue is what the binding shows for a null cell. NULLV uses
                                ' the text Invisible as a marker, NULL0 shows 0 and NULLN an empty
                                ' string, while other rules keep the binding default.
                                Select Case ArrayTag(INDEXR + 4)
                                    Case "NULLV" : TheBinding.NullValue = "Invisible"
                                    Case "NULL0" : TheBinding.NullValue = 0
                                    Case "NULLN" : TheBinding.NullValue = ""
                                    Case Else
                                End Select
                                ' A control whose Text carries the Invisible marker is hidden;
                                ' other controls keep their current visibility.
                                If Control.Text = "Invisible" Then Control.Visible = False
                            Catch EX As Exception
                                Throw
                            End Try
                        End If
                    End If
                End If
            Catch ex As Exception
                Throw
            End Try
        Next
    End Sub
End Class
