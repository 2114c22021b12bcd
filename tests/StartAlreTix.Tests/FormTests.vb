Imports System.Drawing
Imports System.Windows.Forms
Imports JalreLix

''' <summary>
''' JalreLix's form jobs: filling controls by their tags, saving controls, the grid, painting,
''' dates, the error message and the Outlook mail. Each runs on a window thread whose message
''' boxes are answered and recorded (MainFormRun); the database jobs use the SQL Server stand-in
''' on connection reference 7.
''' </summary>
Public Class FormTests
    Implements IClassFixture(Of SqlServerStandIn)

    ''' <summary>
    ''' Connection reference under which the constructor registers the fixture's connection string;
    ''' every database call in these tests passes it, so they all reach the same database.
    ''' </summary>
    Private Const c_Ref As Integer = 7
    ''' <summary>
    ''' xUnit builds a new class instance for each test, so each test starts with its own
    ''' MainFormRun and an empty Messages list, and assertions on Messages see only that test's
    ''' message boxes.
    ''' </summary>
    Private ReadOnly m_Run As New MainFormRun

    Public Sub New(ByVal TheSql As SqlServerStandIn)
        ' Runs before every test, but the fixture's database is shared by all tests of the class;
        ' the saving tests write to separate Auftrag IDs, 2 and 3, so neither changes a row the
        ' other reads back.
        Call New cls_Connection().TakeConnectionString(TheSql.ConnectionString, c_Ref)
    End Sub

    ''' <summary>Runs TheJob on a shown form holding TheControls.</summary>
    Private Sub OnForm(ByVal TheControls As Control(), ByVal TheJob As Action(Of Form))
        m_Run.Run(Sub()
                      ' The Using disposes the form, and with it the added controls, as soon as
                      ' the job returns, so the tests collect control values inside the job.
                      Using TheForm As New Form
                          TheForm.Controls.AddRange(TheControls)
                          ' Showing the form creates the control handles before the job touches
                          ' them.
                          TheForm.Show()
                          TheJob(TheForm)
                      End Using
                  End Sub)
    End Sub

    Private Shared Function ReadBack(ByVal TheColumn As String, ByVal TheID As Integer) As Object
        ' Builds the select by concatenation from the test's own column and ID and returns the
        ' first cell of the first row, to compare what a save put into Auftrag.
        Return New cls_DbGetTextSelect("select " & TheColumn & " from Auftrag where ID = " & TheID, c_Ref).TextSelectRead().Rows(0)(0)
    End Function

    <Fact>
    Public Sub FillTheContainerFollowsTheTagsFormatsAndNullRules()
        Dim TheTable As New DataTable
        For Each TheColumn In {"Name", "Name_F", "Name_L", "Bemerkung", "Notiz", "Leer", "Ort", "Ort_L"}
            TheTable.Columns.Add(TheColumn)
        Next
        TheTable.Columns.Add("Betrag", GetType(Decimal))
        TheTable.Columns.Add("Bezahlt", GetType(Boolean))
        TheTable.Columns.Add("Datum", GetType(Date))
        ' A single row: Bemerkung, Notiz, Leer, Ort_L and Datum are DBNull, and these nulls drive
        ' the null rules checked below.
        TheTable.Rows.Add("Kanzlei", "FD", "RED", DBNull.Value, DBNull.Value, DBNull.Value, "Bonn", DBNull.Value, 1234.5D, True, DBNull.Value)
        Dim lblName As New Label With {.Name = "lblName"}
        ' txtName is expected to be filled and, with FEV in its tag, to end disabled; lblName is
        ' expected to turn red, the value of Name_L.
        Dim txtName As New TextBox With {.Tag = "R;Text;Name;String;FEV;COLOR;L;lblName"}
        ' The label's name before the R marker; a colour column without a value gives black.
        Dim lblOrt As New Label With {.Name = "lblOrt", .ForeColor = Color.Red}
        Dim txtOrt As New TextBox With {.Tag = "L;lblOrt;R;Text;Ort;String"}
        Dim txtOrtFarbe As New TextBox With {.Tag = "R;Text;Ort;String;-;COLOR;L;lblOrt"}
        ' N2 on 1234.5 is expected to read 1.234,50, so this assertion depends on the window
        ' thread's culture using dot grouping and a comma decimal.
        Dim lblBetrag As New Label With {.Tag = "R;Text;Betrag;N2"}
        Dim chkBezahlt As New CheckBox With {.Tag = "R;Checked;Bezahlt"}
        ' Datum is DBNull, so the picker is expected to end unchecked.
        Dim dtpDatum As New DateTimePicker With {.ShowCheckBox = True, .Checked = True, .Tag = "R;Value;Datum"}
        ' With NULLV a null value hides the control; with NULLN, on btnLeer, it empties the text
        ' instead.
        Dim btnBemerkung As New Button With {.Text = "alt", .Tag = "R;Text;Bemerkung;String;NULLV"}
        Dim btnLeer As New Button With {.Text = "alt", .Tag = "R;Text;Leer;String;NULLN"}
        ' NIX sets no property on the panel, yet its null rule still applies: NULLV hides it.
        Dim pnlNotiz As New Panel With {.Tag = "R;NIX;Notiz;String;NULLV"}
        ' NULLE on a null value disables the group box.
        Dim grpLeer As New GroupBox With {.Tag = "R;NIX;Leer;String;NULLE"}
        Dim tsLeiste As New ToolStrip
        Dim tslNotiz As New ToolStripLabel With {.Tag = "R;Text;Notiz;String"}
        Dim tslName As New ToolStripLabel With {.Tag = "R;Text;Name;String"}
        Dim tsbBemerkung As New ToolStripButton With {.Text = "alt", .Tag = "R;Text;Bemerkung;String;NULLV"}
        tsLeiste.Items.AddRange({tslNotiz, tslName, tsbBemerkung})
        ' This label inside pnlNotiz is still expected to be filled, so filling reaches the
        ' children of a hidden container.
        pnlNotiz.Controls.Add(New Label With {.Tag = "R;Text;Name;String"})
        Dim TheSeen As New List(Of Object)

        OnForm({lblName, txtName, lblOrt, txtOrt, txtOrtFarbe, lblBetrag, chkBezahlt, dtpDatum, btnBemerkung, btnLeer, pnlNotiz, grpLeer, tsLeiste},
               Sub(f)
                   ' FillTheContainer goes through the form's controls and tool strip items and
                   ' applies each R tag against the table's row.
                   Call New cls_FillControlsFromDB().FillTheContainer(f, TheTable)
                   TheSeen.AddRange({txtName.Text, txtName.Enabled, lblName.ForeColor, txtOrt.Text, txtOrtFarbe.Text, lblOrt.ForeColor, lblBetrag.Text, chkBezahlt.Checked, dtpDatum.Checked,
                                     btnBemerkung.Visible, btnLeer.Text, pnlNotiz.Visible, pnlNotiz.Controls(0).Text, grpLeer.Enabled, tslName.Text, tsbBemerkung.Visible})
               End Sub)

        ' The sixteen expected values follow the order of the AddRange above.
        Assert.Equal({"Kanzlei", False, Color.Red, "Bonn", "Bonn", Color.Black, "1.234,50", True, False, False, "", False, "Kanzlei", False, "Kanzlei", False}, TheSeen.ToArray)
        ' Only the tool strip label whose String field is null reports its error; the items after it are filled.
        Assert.Contains("FillAllToolstripItems", Assert.Single(m_Run.Messages))
    End Sub

    ''' <summary>
    ''' Mono's Binding leaves FormatString and NullValue aside (a Windows Forms difference), so
    ''' the bound texts are the values as they are.
    ''' </summary>
    <Fact>
    Public Sub ControlsFillBindsTheProceduresRowAndMarksTheLoadedValue()
        ' The format field is left empty; only tags that end in W gain the D prefix after loading.
        Dim txtKunde As New TextBox With {.Tag = "R;Text;Kunde;;NULLN;W"}
        Dim lblStatus As New Label With {.Tag = "R;Text;Status;;NULLN"}
        Dim txtNotiz As New TextBox With {.Tag = "R;Text;Notiz;;NULLN;W"}
        Dim TheSeen As New List(Of Object)

        OnForm({txtKunde, lblStatus, txtNotiz},
               Sub(f)
                   ' Loads the row of SP_Auftrag_LD for ID 1 from the fixture's database, binds
                   ' the tagged controls to it and sets their font to Arial 9.
                   Call New cls_FillControlsFromDB(1, "SP_Auftrag_LD", "ID", c_Ref).Controls_Fill(f, "Arial", 9)
                   TheSeen.AddRange({txtKunde.Text, txtKunde.Tag, lblStatus.Text, lblStatus.Tag, txtKunde.Font.Size, txtNotiz.Tag})
               End Sub)

        ' Tags ending in W gain a leading D;<loaded value>; so an empty Notiz gives D;; while
        ' lblStatus keeps its tag unchanged.
        Assert.Equal({"Kanzlei Berg", "D;Kanzlei Berg;R;Text;Kunde;;NULLN;W", "offen", "R;Text;Status;;NULLN", 9.0F, "D;;R;Text;Notiz;;NULLN;W"}, TheSeen.ToArray)
        ' One binding on txtKunde shows that the value is bound, not just copied into Text.
        Assert.Equal(1, txtKunde.DataBindings.Count)
    End Sub

    <Fact>
    Public Sub SaveToDBSavesEachKindOfControlAndShowsTheProceduresMessage()
        Dim lblKunde As New Label With {.Name = "lblKunde", .ForeColor = Color.Red}
        ' The L part names lblKunde, whose red is expected to turn black after the save.
        Dim txtKunde As New TextBox With {.Text = "Kanzlei Tal", .Tag = "W;TX;Auftrag;Kunde;String;L;lblKunde"}
        ' Both radio buttons write Status; only the checked one, erledigt, is expected in the
        ' table.
        Dim rbOffen As New RadioButton With {.Tag = "W;RB;Auftrag;Status;Wahl;V;offen"}
        Dim rbErledigt As New RadioButton With {.Checked = True, .Tag = "W;RB;Auftrag;Status;Wahl;V;erledigt"}
        Dim chkBezahlt As New CheckBox With {.Checked = True, .Tag = "W;CHECK;Auftrag;Bezahlt;Wahl"}
        ' cboStatus has no items and is saved after the radio buttons, yet Status still reads back
        ' as erledigt.
        Dim cboStatus As New ComboBox With {.Tag = "W;CB;Auftrag;Status;String"}
        ' The picker is unchecked; its save is expected to show the message leer: Datum and to
        ' hand back RED through TheColor.
        Dim dtpDatum As New DateTimePicker With {.ShowCheckBox = True, .Checked = False, .Tag = "W;DTP;Auftrag;Datum;Datum"}
        ' The procedure gives the value back in capitals: the combo box selects that item.
        Dim TheWerte As New DataTable
        TheWerte.Columns.Add("Wert")
        TheWerte.Rows.Add("offen")
        TheWerte.Rows.Add("OFFEN")
        Dim cboNotiz As New ComboBox With {.DataSource = TheWerte, .ValueMember = "Wert", .DisplayMember = "Wert", .Tag = "W;CB;Auftrag;Notiz;String"}
        ' SaveToDB sets TheColor by reference, so after the loop it holds the result of the last
        ' save, the one for cboNotiz.
        Dim TheColor As String = ""
        Dim TheSeen As New List(Of Object)

        OnForm({lblKunde, txtKunde, rbOffen, rbErledigt, chkBezahlt, cboStatus, cboNotiz, dtpDatum},
               Sub(f)
                   ' The lowercase item is selected before saving.
                   cboNotiz.SelectedIndex = 0
                   ' Each control gets its own saver for Auftrag ID 2; the order matters for
                   ' Status, where the radio buttons come before the empty combo box.
                   For Each TheControl As Control In {txtKunde, rbOffen, rbErledigt, chkBezahlt, cboStatus, cboNotiz}
                       Call New cls_FillDBFromControls(TheControl, 2, c_Ref, "frm_Test", "Speichern", 0).SaveToDB(TheColor)
                   Next
                   ' txtKunde shows the procedure's capitals while the table keeps the typed text,
                   ' as ReadBack checks below.
                   TheSeen.AddRange({txtKunde.Text, lblKunde.ForeColor, TheColor, cboNotiz.SelectedIndex})
                   Call New cls_FillDBFromControls(dtpDatum, 2, c_Ref, "frm_Test", "Speichern", 0).SaveToDB(TheColor)
                   TheSeen.Add(TheColor)
               End Sub)

        Assert.Equal({"KANZLEI TAL", Color.Black, "BLACK", 1, "RED"}, TheSeen.ToArray)
        Assert.Equal({"Kanzlei Tal", "erledigt", True, "offen"}, {ReadBack("Kunde", 2), ReadBack("Status", 2), ReadBack("Bezahlt", 2), ReadBack("Notiz", 2)})
        Assert.Equal({"leer: Datum"}, m_Run.Messages.ToArray)
    End Sub

    <Fact>
    Public Sub DB_FillSavesThroughTheTablesProcedureAndARadioButtonOnlyOnce()
        ' DB_Fill returns a number, expected to be 7 for each of the first two saves.
        Dim txtNotiz As New TextBox With {.Text = "neu", .Tag = "W;TX;Auftrag;Notiz;String;V;-"}
        Dim rbOffen As New RadioButton With {.Checked = True, .Tag = "W;RB;Auftrag;Status;Wahl;V;wieder offen"}
        Dim TheResults As New List(Of Integer)

        OnForm({txtNotiz, rbOffen},
               Sub(f)
                   TheResults.Add(New cls_FillDBFromControls(txtNotiz, 3, c_Ref, "frm_Test", "Speichern", 0).DB_Fill())
                   TheResults.Add(New cls_FillDBFromControls(rbOffen, 3, c_Ref, "frm_Test", "Speichern", 0).DB_Fill())
                   Call New cls_DbGetByStoredProc().InsertUpdateText("update Auftrag set Status = 'offen' where ID = 3", c_Ref)
                   ' After the first save, rbOffen's tag starts with D;1;, and this repeated call
                   ' returns 0 and leaves the directly set Status of offen in place.
                   TheResults.Add(New cls_FillDBFromControls(rbOffen, 3, c_Ref, "frm_Test", "Speichern", 0).DB_Fill())
               End Sub)

        Assert.Equal({7, 7, 0}, TheResults.ToArray)
        Assert.Equal({"neu", "offen"}, {ReadBack("Notiz", 3), ReadBack("Status", 3)})
        Assert.StartsWith("D;1;", CStr(rbOffen.Tag))
    End Sub

    <Fact>
    Public Sub FillGridViewFormatsTheColumnsByTheirPrefixAndStripesTheRows()
        Dim grdListe As New DataGridView With {.Name = "grdListe"}
        Dim TheSeen As New List(Of String)

        OnForm({grdListe},
               Sub(f)
                   ' Fetches SP_Auftraege_Liste with the parameter Anzahl = 3 into the grid
                   ' through a new BindingSource.
                   Call New cls_FillDataGridView(New cls_DBDictionary("Anzahl", 3), "SP_Auftraege_Liste", c_Ref, grdListe).FillGridView(New BindingSource, False)
                   For Each TheColumn As DataGridViewColumn In grdListe.Columns
                       ' Each column is reduced to header, format, alignment and width, so one
                       ' comparison covers them all.
                       TheSeen.Add(TheColumn.HeaderText & "|" & TheColumn.DefaultCellStyle.Format & "|" & TheColumn.DefaultCellStyle.Alignment.ToString & "|" & TheColumn.Width)
                   Next
                   ' Rows 0 and 2 are expected to be AliceBlue, while row 1 keeps Color.Empty,
                   ' whose Name reads 0.
                   TheSeen.AddRange(grdListe.Rows.Cast(Of DataGridViewRow).Take(3).Select(Function(r) r.DefaultCellStyle.BackColor.Name))
               End Sub)

        ' Number and date columns are right aligned with their formats, text is middle left, Nr
        ' has neither, and every column is 100 wide.
        Assert.Equal({"Nr||NotSet|100", "Kunde||MiddleLeft|100", "Betrag|#,##0.00|MiddleRight|100", "Anzahl|#|MiddleRight|100", "Anteil|#0.00|MiddleRight|100",
                      "Datum|dd.MM.yyyy|MiddleRight|100", "AliceBlue", "0", "AliceBlue"}, TheSeen.ToArray)
        Assert.Empty(m_Run.Messages)
    End Sub

    <Fact>
    Public Sub PanelAndGroupBoxGetTheirGradientAndShadowOnceAndTheListItsStripes()
        Dim pnlKopf As New Panel With {.Name = "pnlKopf", .Size = New Size(100, 50)}
        Dim grpDaten As New GroupBox With {.Name = "grpDaten", .Size = New Size(100, 50)}
        Dim lstKunden As New ListBox With {.Font = New Font("Arial", 9)}
        Dim TheTable As New DataTable
        TheTable.Columns.Add("Kunde")
        TheTable.Rows.Add("Berg")
        TheTable.Rows.Add("Tal")
        Dim TheImage As New Bitmap(100, 50)
        Dim TheList As New Bitmap(100, 40)

        ' Painting runs on the test thread and into bitmaps, not on the window thread.
        Using TheGraphics = Graphics.FromImage(TheImage), TheListGraphics = Graphics.FromImage(TheList)
            Dim TheArgs As New PaintEventArgs(TheGraphics, New Rectangle(0, 0, 100, 50))
            ' Each control is painted twice, yet each is expected to end with only two child
            ' controls, so the shadows are added once.
            Call New cls_PaintPanel(pnlKopf, TheArgs).Paint(Color.Red, Color.Blue, True)
            Call New cls_PaintPanel(pnlKopf, TheArgs).Paint(True)
            ' In the middle column the red channel is high in the top row and low in the bottom
            ' one, so the red-to-blue gradient runs from top to bottom.
            Assert.InRange(TheImage.GetPixel(50, 0).R, 220, 227)
            Assert.InRange(TheImage.GetPixel(50, 49).R, 71, 80)
            Call New cls_PaintGroupBox(grpDaten, TheArgs).Paint(Color.Red, Color.Blue, True)
            Call New cls_PaintGroupBox(grpDaten, TheArgs).Paint(True)
            For i = 0 To 1
                ' Item i is drawn into the 20-pixel band that starts at i * 20, one band per table
                ' row.
                Call New cls_DrawListbox(lstKunden, New DrawItemEventArgs(TheListGraphics, lstKunden.Font, New Rectangle(0, i * 20, 100, 20), i, DrawItemState.None), TheTable, "Kunde").Draw()
            Next
            ' An empty table draws nothing and reports no error.
            m_Run.Run(Sub() Call New cls_DrawListbox(lstKunden, New DrawItemEventArgs(TheListGraphics, lstKunden.Font, New Rectangle(0, 0, 100, 20), 0, DrawItemState.None), TheTable.Clone, "Kunde").Draw())
            Assert.Empty(m_Run.Messages)
        End Using

        Assert.Equal({"pnlKopfDownShadow", "pnlKopfRightShadow"}, pnlKopf.Controls.Cast(Of Control).Select(Function(c) c.Name).OrderBy(Function(n) n).ToArray)
        Assert.Equal(2, grpDaten.Controls.Count)
        ' Pixel row 1 lies in item 0's band and row 21 in item 1's, so only the first item is
        ' striped AliceBlue.
        Assert.Equal(Color.AliceBlue.ToArgb, TheList.GetPixel(99, 1).ToArgb)
        Assert.NotEqual(Color.AliceBlue.ToArgb, TheList.GetPixel(99, 21).ToArgb)
    End Sub

    <Fact>
    Public Sub TrySetDatumKeepsTheDateOutsideItsRangesAndTheNumberFormClampsTheDay()
        Dim TheDatum As New cls_Datum
        Dim TheStart = #1/1/2015#

        ' The text overload accepts a real leap day and returns it.
        Assert.Equal(#2/29/2016#, TheDatum.TrySetDatum(TheStart, "29", "2", "2016"))
        ' Text input is not clamped: an impossible day gives back the start date unchanged.
        Assert.Equal(TheStart, TheDatum.TrySetDatum(TheStart, "30", "2", "2016"))
        ' A date in the current year is accepted, while one in the next year is refused.
        Assert.Equal(New Date(Now.Year, 1, 5), TheDatum.TrySetDatum(TheStart, "5", "1", CStr(Now.Year)))
        Assert.Equal(TheStart, TheDatum.TrySetDatum(TheStart, "1", "1", CStr(Now.Year + 1)))
        ' Month 13 and a day that is not a number are refused the same way.
        Assert.Equal(TheStart, TheDatum.TrySetDatum(TheStart, "1", "13", "2016"))
        Assert.Equal(TheStart, TheDatum.TrySetDatum(TheStart, "x", "1", "2016"))
        ' The number overload clamps the day: day 31 of February in a leap year becomes the 29th.
        Assert.Equal(#2/29/2016#, TheDatum.TrySetDatum(TheStart, 31, 2, 2016))
        Assert.Equal(New Date(Now.Year, 1, 5), TheDatum.TrySetDatum(TheStart, 5, 1, Now.Year))
        Assert.Equal(TheStart, TheDatum.TrySetDatum(TheStart, 5, 1, Now.Year + 1))
        ' Day 0 and the year 2010 are refused and return the start date.
        Assert.Equal(TheStart, TheDatum.TrySetDatum(TheStart, 0, 1, 2016))
        Assert.Equal(TheStart, TheDatum.TrySetDatum(TheStart, 1, 1, 2010))
    End Sub

    <Fact>
    Public Sub PresentFrameErrorsShowsFrameFunctionAndMessage()
        ' The error runs inside m_Run so that its message box is answered and recorded.
        m_Run.Run(Sub() Call New cls_Error("frm_Test", "Laden", New InvalidOperationException("kaputt")).PresentFrameErrors())

        ' The form and function names come on the first line and the exception's message on the
        ' next; StartsWith allows anything after it.
        Assert.StartsWith("Fehler in Frame: frm_Test SubFunction: Laden" & vbCrLf & "kaputt", m_Run.Messages.Single())
    End Sub

    <Fact>
    Public Sub SendMailOpensTheFilledMailWithItsAttachmentInOutlook()
        ' A folder unique to this run holds the attachment and everything the mail program writes.
        Dim TheFolder = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "alretix-mail-" & Guid.NewGuid.ToString("N"))).FullName
        Dim TheAnhang = Path.Combine(TheFolder, "Auftrag.pdf")
        File.WriteAllText(TheAnhang, "PDF")
        ' STUB_LOG_DIR names TheFolder as the place where the mail program's outlook-mails folder
        ' and outlook.log are expected.
        Environment.SetEnvironmentVariable("STUB_LOG_DIR", TheFolder)

        m_Run.Run(Sub() Call New cls_SendMailOutlook().SendMail("Auftrag 1", "kanzlei@example.org", "Guten Tag", TheAnhang))

        Assert.Empty(m_Run.Messages)
        ' Both line endings are turned into |, so the blank line between the headers and the body
        ' shows as ||.
        Assert.Equal("To: kanzlei@example.org|Subject: Auftrag 1|Attachment: " & TheAnhang & "||Guten Tag",
                     File.ReadAllText(Directory.GetFiles(Path.Combine(TheFolder, "outlook-mails")).Single()).Replace(vbCrLf, "|").Replace(vbLf, "|"))
        ' outlook.log may appear after SendMail returns, so the test polls up to 50 times at 100
        ' ms, five seconds in all.
        For i = 1 To 50
            If File.Exists(Path.Combine(TheFolder, "outlook.log")) Then Exit For
            Threading.Thread.Sleep(100)
        Next
        Assert.True(File.Exists(Path.Combine(TheFolder, "outlook.log")))
    End Sub
End Class
