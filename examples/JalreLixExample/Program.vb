''' <summary>
''' JalreLix's form jobs on one window, against the SQL Server stand-in (started by
''' .ci/example-jalrelix.sh) with a database made here: the controls filled from a stored
''' procedure, from a given table and through bindings, a changed TextBox and checked
''' RadioButtons saved, a grid, painted panels, an owner-drawn list, dates, the Outlook mail and,
''' at the end, cls_Error's message. Each step prints what it gave; the window ends itself.
''' JalreLixExample [SECONDS]   (how long the window stays, default 8)
''' </summary>
Module Program

    ''' <summary>
    ''' Name of the database that PrepareDatabase drops and creates on each run.
    ''' </summary>
    Friend Const c_Db As String = "JalreLixBeispiel"
    ''' <summary>
    ''' Ends with "Initial Catalog=", so appending "master" or c_Db completes the connection string.
    ''' </summary>
    Friend Const c_Server As String = "Data Source=ServerHost01;User ID=sa;Password=Beispiel;Initial Catalog="

    <STAThread>
    Sub Main(ByVal TheArgs() As String)
        ' The database must exist before the connection string is registered and the form reads
        ' from it.
        PrepareDatabase()
        ' Registers the connection under the reference 1 that the JalreLix calls in the form pass.
        Call New cls_Connection().TakeConnectionString(c_Server & c_Db, 1)
        ' The optional argument sets how many seconds the window stays, default 8. A non-numeric
        ' value makes CInt throw.
        Application.Run(New frm_Beispiel(If(TheArgs.Length > 0, CInt(TheArgs(0)), 8)))
    End Sub

    Friend Sub ShowStep(ByVal TheText As String)
        Console.WriteLine("== " & TheText)
    End Sub

    ''' <summary>
    ''' The order table, its procedures (PostgreSQL functions): one order, the save of one field
    ''' (status 1 and red for an empty value; the value to show back, none for a choice), the save
    ''' by table name, and the order list; the files' table with its two procedures.
    ''' </summary>
    Private Sub PrepareDatabase()
        ' Connects to master to drop and recreate the database, so each run starts from the two
        ' rows below.
        Using TheConnection As New SqlClient.SqlConnection(c_Server & "master")
            TheConnection.Open()
            Call New SqlClient.SqlCommand("drop database if exists " & c_Db, TheConnection).ExecuteNonQuery()
            Call New SqlClient.SqlCommand("create database " & c_Db, TheConnection).ExecuteNonQuery()
        End Using
        Using TheConnection As New SqlClient.SqlConnection(c_Server & c_Db)
            TheConnection.Open()
            ' Row 1 has a null Notiz, 'RED' in Kunde_L and a Bemerkung. Row 2 has a null
            ' Bemerkung. In the list, PRZ_Anteil is each Betrag's share of the total: 1234.5 of
            ' 1334.4 gives about 92.51, and 99.9 gives about 7.49.
            Call New SqlClient.SqlCommand("
create table Auftrag (ID serial primary key, Kunde varchar(40), Kunde_F varchar(2), Kunde_L varchar(10), Betrag numeric(10,2),
  Eilig boolean, Normal boolean, Bezahlt boolean, Datum timestamp, Notiz varchar(200), Bemerkung varchar(200), Status varchar(20));
insert into Auftrag (Kunde, Kunde_F, Kunde_L, Betrag, Eilig, Normal, Bezahlt, Datum, Notiz, Bemerkung, Status) values
  ('Kanzlei Berg', 'FE', 'RED', 1234.5, true, false, true, '2026-03-01 10:30', null, 'Rückruf', 'offen'),
  ('Kanzlei Tal', 'FE', '', 99.9, false, true, false, '2026-04-02 09:00', 'ok', null, 'offen');
create function SP_Auftrag_LD(ID int) returns table (""ID"" int, ""Kunde"" varchar, ""Kunde_F"" varchar, ""Kunde_L"" varchar,
  ""Betrag"" numeric, ""Eilig"" boolean, ""Normal"" boolean, ""Bezahlt"" boolean, ""Datum"" timestamp, ""Notiz"" varchar,
  ""Bemerkung"" varchar, ""Status"" varchar) language sql as $$ select * from Auftrag a where a.ID = SP_Auftrag_LD.ID $$;
create function SP_KA50_P1_SAVE14(FrameName varchar, SubFuncName varchar, IDOfAnyTable int, TableName varchar, ColName varchar,
  TypeName varchar, IsFinal int, Value varchar) returns table (""Status"" int, ""Meldung"" varchar, ""Wert"" varchar, ""Farbe"" varchar)
  language plpgsql as $$ begin
  if coalesce(Value, '') = '' then
    return query select 1, ('Das Feld ' || ColName || ' darf nicht leer sein')::varchar, null::varchar, 'RED'::varchar; return;
  end if;
  execute format('update %I set %I = %L where ID = %s', lower(TableName), lower(ColName), Value, IDOfAnyTable);
  return query select 0, ''::varchar, case when TypeName = 'Auswahl' then null else Value end, 'BLACK'::varchar; end $$;
create function SP_Auftrag_SAVE14(ID int, ColName varchar, TypeName varchar, Value varchar) returns table (""Status"" int)
  language plpgsql as $$ begin
  execute format('update Auftrag set %I = %L where ID = %s', lower(ColName), Value, SP_Auftrag_SAVE14.ID); return query select 0; end $$;
create function SP_Auftraege_Liste(Bis timestamp) returns table (""STR_Kunde"" varchar, ""CUR_Betrag"" numeric, ""INT_Anzahl"" int,
  ""PRZ_Anteil"" numeric, ""DAT_Datum"" timestamp) language sql as $$
  select Kunde, Betrag, 0, Betrag * 100 / sum(Betrag) over (), Datum from Auftrag where Datum <= Bis order by ID $$;
create table Dateien (ID serial primary key, KA50_P1_Kunden_FID int, KA50_P1_Auftraege_FID int, TypDerDatei int, NameDerDatei varchar(260),
  TextDerDatei bytea);
create function SP_KA50_P1_Dateien_GET_IDByName14(IDKunde int, DateiName varchar) returns table (""ID"" int) language sql as $$
  select ID from Dateien where KA50_P1_Kunden_FID = IDKunde and NameDerDatei = DateiName $$;
create function SP_KA50_P1_Dateien_LD_Down_1Datei14(ID int) returns table (""KA50_P1_Kunden_FID"" int, ""KA50_P1_Auftraege_FID"" int,
  ""TypDerDatei"" int, ""NameDerDatei"" varchar, ""TextDerDatei"" bytea) language sql as $$
  select KA50_P1_Kunden_FID, KA50_P1_Auftraege_FID, TypDerDatei, NameDerDatei, TextDerDatei from Dateien d
  where d.ID = SP_KA50_P1_Dateien_LD_Down_1Datei14.ID $$", TheConnection).ExecuteNonQuery()
        End Using
    End Sub
End Module

''' <summary>The example's window; its controls carry the tags that JalreLix reads.</summary>
Public Class frm_Beispiel
    Inherits Form

    ''' <summary>
    ''' Lifetime of the window in seconds, used for the closing timer in the Shown handler.
    ''' </summary>
    Private ReadOnly m_Seconds As Integer
    Private WithEvents pnlKopf As New Panel With {.Name = "pnlKopf", .Dock = DockStyle.Top, .Height = 40}
    Private WithEvents grpAuftrag As New GroupBox With {.Name = "grpAuftrag", .Text = "Auftrag 1", .Bounds = New Rectangle(8, 70, 380, 250)}
    Private ReadOnly lblKunde As New Label With {.Name = "lblKunde", .Text = "Kunde", .Bounds = New Rectangle(10, 22, 80, 20)}
    ''' <summary>
    ''' The tag names lblKunde, whose ForeColor the first step prints to show whether it turned red.
    ''' </summary>
    Private ReadOnly txtKunde As New TextBox With {.Name = "txtKunde", .Bounds = New Rectangle(100, 20, 260, 20),
        .Tag = "R;Text;Kunde;String;FEV;COLOR;L;lblKunde;W;TX;Auftrag;Kunde;String;V;-"}
    Private ReadOnly lblBetrag As New Label With {.Name = "lblBetrag", .Bounds = New Rectangle(100, 48, 120, 20), .Tag = "R;Text;Betrag;N2"}
    Private ReadOnly chkBezahlt As New CheckBox With {.Name = "chkBezahlt", .Text = "bezahlt", .Bounds = New Rectangle(230, 46, 130, 22), .Tag = "R;Checked;Bezahlt"}
    ''' <summary>
    ''' Both radio buttons save into Status with type Auswahl, which the save procedure answers with
    ''' no Wert.
    ''' </summary>
    Private ReadOnly rbEilig As New RadioButton With {.Name = "rbEilig", .Text = "eilig", .Bounds = New Rectangle(100, 74, 80, 22),
        .Tag = "R;Checked;Eilig;String;NULLN;W;RB;Auftrag;Status;Auswahl;V;eilig"}
    Private ReadOnly rbNormal As New RadioButton With {.Name = "rbNormal", .Text = "normal", .Bounds = New Rectangle(190, 74, 80, 22),
        .Tag = "R;Checked;Normal;String;NULLN;W;RB;Auftrag;Status;Auswahl;V;normal"}
    Private ReadOnly dtpDatum As New DateTimePicker With {.Name = "dtpDatum", .ShowCheckBox = True, .Bounds = New Rectangle(100, 102, 200, 22), .Tag = "R;Value;Datum"}
    Private ReadOnly btnBemerkung As New Button With {.Name = "btnBemerkung", .Bounds = New Rectangle(100, 132, 200, 26), .Tag = "R;Text;Bemerkung;String;NULLV"}
    Private ReadOnly cboStatus As New ComboBox With {.Name = "cboStatus", .Bounds = New Rectangle(100, 164, 200, 22), .Tag = "R;SelectedValue;Status"}
    ''' <summary>
    ''' Row 1's Notiz is null, and the first step prints whether this panel is enabled.
    ''' </summary>
    Private ReadOnly pnlNotiz As New Panel With {.Name = "pnlNotiz", .Bounds = New Rectangle(100, 194, 260, 40), .BorderStyle = BorderStyle.FixedSingle, .Tag = "R;NIX;Notiz;String;NULLE"}
    Private ReadOnly txtNotiz As New TextBox With {.Name = "txtNotiz", .Text = "(keine Notiz)", .Bounds = New Rectangle(4, 8, 240, 20)}
    Private ReadOnly tsLeiste As New ToolStrip With {.Name = "tsLeiste", .Dock = DockStyle.Bottom}
    Private ReadOnly tslKunde As New ToolStripLabel With {.Name = "tslKunde", .Tag = "R;Text;Kunde;String"}
    Private ReadOnly tsbBemerkung As New ToolStripButton With {.Name = "tsbBemerkung", .Text = "Bemerkung", .Tag = "R;Text;Bemerkung;String;NULLV"}
    Private ReadOnly grpTabelle As New GroupBox With {.Name = "grpTabelle", .Text = "Aus einer Tabelle", .Bounds = New Rectangle(396, 70, 380, 80)}
    Private ReadOnly lblTabelle As New Label With {.Name = "lblTabelle", .Bounds = New Rectangle(10, 24, 360, 20), .Tag = "R;Text;Hinweis;String"}
    Private ReadOnly pnlBindung As New Panel With {.Name = "pnlBindung", .Bounds = New Rectangle(396, 160, 380, 70), .BorderStyle = BorderStyle.FixedSingle}
    ''' <summary>
    ''' The fourth tag field, the format, is left empty here, while lblBindung passes a currency
    ''' format and NULL0.
    ''' </summary>
    Private ReadOnly txtBindung As New TextBox With {.Name = "txtBindung", .Bounds = New Rectangle(8, 8, 250, 20), .Tag = "R;Text;Kunde;;NULLN"}
    Private ReadOnly lblBindung As New Label With {.Name = "lblBindung", .Bounds = New Rectangle(8, 38, 250, 20), .Tag = "R;Text;Betrag;#,##0.00 €;NULL0"}
    Private WithEvents lstKunden As New ListBox With {.Name = "lstKunden", .DrawMode = DrawMode.OwnerDrawFixed, .Bounds = New Rectangle(396, 240, 380, 80)}
    Private ReadOnly grdAuftraege As New DataGridView With {.Name = "grdAuftraege", .Bounds = New Rectangle(8, 330, 768, 110)}
    ''' <summary>
    ''' Binding source handed to FillGridView for the order list.
    ''' </summary>
    Private ReadOnly m_Grid As New BindingSource
    ''' <summary>
    ''' Kept as a field because the DrawItem handler reads the customer names from it on each
    ''' repaint.
    ''' </summary>
    Private m_Kunden As DataTable

    Public Sub New(ByVal TheSeconds As Integer)
        m_Seconds = TheSeconds
        Name = "frm_Beispiel"
        Text = "JalreLix Beispiel"
        ClientSize = New Size(784, 480)
        StartPosition = FormStartPosition.Manual
        Location = New Point(0, 0)
        pnlNotiz.Controls.Add(txtNotiz)
        grpAuftrag.Controls.AddRange({lblKunde, txtKunde, lblBetrag, chkBezahlt, rbEilig, rbNormal, dtpDatum, btnBemerkung, cboStatus, pnlNotiz})
        grpTabelle.Controls.Add(lblTabelle)
        pnlBindung.Controls.AddRange({txtBindung, lblBindung})
        tsLeiste.Items.AddRange({tslKunde, tsbBemerkung})
        Controls.AddRange({pnlKopf, grpAuftrag, grpTabelle, pnlBindung, lstKunden, grdAuftraege, tsLeiste})
        ' DisplayMember and ValueMember are set before DataSource, so the binding picks up both
        ' columns at once.
        cboStatus.DisplayMember = "Text"
        cboStatus.ValueMember = "Wert"
        ' The table starts empty. Its rows are added in the Shown handler, before the first fill.
        Dim TheStatus As New DataTable
        TheStatus.Columns.Add("Wert")
        TheStatus.Columns.Add("Text")
        cboStatus.DataSource = TheStatus
    End Sub

    Private Sub frm_Beispiel_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        ' Ends the process after m_Seconds, whatever step is running. A SECONDS of 0 or less makes
        ' Interval throw.
        Dim TheEnd As New Timer With {.Interval = m_Seconds * 1000}
        AddHandler TheEnd.Tick, Sub() Environment.Exit(0)
        TheEnd.Start()
        ' The status rows must exist before the fill so that SelectedValue "offen" from row 1 can
        ' be found.
        Dim TheStatus = CType(cboStatus.DataSource, DataTable)
        TheStatus.Rows.Add("offen", "Status: offen")
        TheStatus.Rows.Add("erledigt", "Status: erledigt")

        ShowStep("cls_FillControlsFromDB.FillTheContainer (SP_Auftrag_LD, ID 1)")
        ' Fills every tagged control on the form from SP_Auftrag_LD for order ID 1.
        Call New cls_FillControlsFromDB(1, "SP_Auftrag_LD", "ID", 1).FillTheContainer(Me)
        Console.WriteLine("  txtKunde={0} (Enabled {1}), lblKunde rot: {2}, lblBetrag={3}, bezahlt={4}, eilig={5}, normal={6}",
                          txtKunde.Text, txtKunde.Enabled, lblKunde.ForeColor = Color.Red, lblBetrag.Text, chkBezahlt.Checked, rbEilig.Checked, rbNormal.Checked)
        Console.WriteLine("  dtpDatum={0:dd.MM.yyyy HH:mm}, btnBemerkung={1}, cboStatus={2}, pnlNotiz Enabled={3} (Notiz NULL), Leiste: {4} / {5}",
                          dtpDatum.Value, btnBemerkung.Text, cboStatus.Text, pnlNotiz.Enabled, tslKunde.Text, tsbBemerkung.Text)

        ShowStep("FillTheContainer aus einer gegebenen Tabelle, Controls_Fill mit Bindungen (SP_Auftrag_LD, ID 2)")
        ' The single column is named Hinweis to match lblTabelle's tag, so no stored procedure is
        ' needed for this fill.
        Dim TheTable As New DataTable
        TheTable.Columns.Add("Hinweis")
        TheTable.Rows.Add("Hinweis aus einer Tabelle des Programms")
        Call New cls_FillControlsFromDB().FillTheContainer(grpTabelle, TheTable)
        ' Order 2 fills the controls in pnlBindung through bindings, with the given font name and
        ' size.
        Call New cls_FillControlsFromDB(2, "SP_Auftrag_LD", "ID", 1).Controls_Fill(pnlBindung, "Arial", 9)
        Console.WriteLine("  lblTabelle={0}; gebunden: txtBindung={1}, lblBindung={2}", lblTabelle.Text, txtBindung.Text, lblBindung.Text)

        ShowStep("cls_FillDBFromControls.SaveToDB (TextBox, RadioButton) und DB_Fill")
        ' Receives the colour that the save returns, which is printed after the save.
        Dim TheColor As String = ""
        txtKunde.Text = "Kanzlei Berg & Partner"
        ' The non-empty text is saved, so the lines below show the colour and lblKunde's state
        ' after a normal save.
        Call New cls_FillDBFromControls(txtKunde, 1, 1, Name, "Beispiel", 0).SaveToDB(TheColor)
        Console.WriteLine("  TextBox gespeichert, Farbe {0}, lblKunde rot: {1}", TheColor, lblKunde.ForeColor = Color.Red)
        ' Checking rbNormal unchecks rbEilig in the same group box before the save reads the
        ' controls.
        rbNormal.Checked = True
        Call New cls_FillDBFromControls(rbNormal, 1, 1, Name, "Beispiel", 0).SaveToDB(TheColor)
        Console.WriteLine("  RadioButton normal gespeichert: Status = {0}", ReadBack("Status"))
        ' rbEilig is checked but saved with DB_Fill instead of SaveToDB, and Status is read back
        ' to compare.
        rbEilig.Checked = True
        Console.WriteLine("  DB_Fill (RadioButton eilig) = {0}: Status = {1}", New cls_FillDBFromControls(rbEilig, 1, 1, Name, "Beispiel", 0).DB_Fill(), ReadBack("Status"))
        Console.WriteLine("  aus der Datenbank: Kunde = {0}", ReadBack("Kunde"))

        ShowStep("Dateien: FileToDataBase, InsertUpdateText, StoredProcRead1, FileFromDBDateienByName")
        Dim TheFolder = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "JalreLixBeispiel")).FullName
        File.WriteAllText(Path.Combine(TheFolder, "Info.txt"), "Information zu Auftrag 1")
        ' Stores the file's content in Dateien, leaving the name and foreign keys unset.
        Call New cls_FileFromToDataBase(Path.Combine(TheFolder, "Info.txt"), "dbo.Dateien", "TextDerDatei", c_Server & c_Db).FileToDataBase()
        ' Gives the rows that still have no name customer 1 and the name Info.txt, so the lookups
        ' below can find them.
        Call New cls_DbGetByStoredProc().InsertUpdateText("update Dateien set KA50_P1_Kunden_FID = 1, NameDerDatei = 'Info.txt' where NameDerDatei is null", 1)
        Dim TheSuche As New cls_DBDictionary(2)
        ' Keys are the function's parameter names without "@". Rows(0) below throws if no row
        ' matched.
        TheSuche.Add("IDKunde", 1)
        TheSuche.Add("DateiName", "Info.txt")
        Console.WriteLine("  StoredProcRead1 (SP_KA50_P1_Dateien_GET_IDByName14): ID {0}", New cls_DbGetByStoredProc().StoredProcRead1(TheSuche, "SP_KA50_P1_Dateien_GET_IDByName14", {1}).Rows(0)("ID"))
        ' Writes the stored file into a new subfolder and returns its path, which is read back and
        ' printed.
        Dim TheDatei = New cls_FilesFromDB(1, 1, Directory.CreateDirectory(Path.Combine(TheFolder, "aus der Datenbank")).FullName).FileFromDBDateienByName("Info.txt", True)
        Console.WriteLine("  {0}: {1}", TheDatei, File.ReadAllText(TheDatei))

        ShowStep("cls_FillDataGridView (SP_Auftraege_Liste)")
        ' The end date lies after both orders' Datum, so both rows appear and Rows(1) below
        ' exists.
        Call New cls_FillDataGridView(New cls_DBDictionary("Bis", New Date(2026, 12, 31)), "SP_Auftraege_Liste", 1, grdAuftraege).FillGridView(m_Grid, False)
        For Each TheColumn As DataGridViewColumn In grdAuftraege.Columns
            Console.WriteLine("  Spalte {0}: Kopf {1}, Format ""{2}"", {3}", TheColumn.Name, TheColumn.HeaderText, TheColumn.DefaultCellStyle.Format, TheColumn.DefaultCellStyle.Alignment)
        Next
        ' Prints row 1's back colour by name, and whether row 2 has a back colour at all.
        Console.WriteLine("  Zeile 1 {0}, Zeile 2 {1}", grdAuftraege.Rows(0).DefaultCellStyle.BackColor.Name, If(grdAuftraege.Rows(1).DefaultCellStyle.BackColor.IsEmpty, "ohne Farbe", "farbig"))

        ShowStep("cls_DrawListbox (Kunden), cls_PaintPanel, cls_PaintGroupBox")
        ' The table is kept in m_Kunden before the items are added, because adding items triggers
        ' DrawItem, which reads it.
        m_Kunden = New cls_DbGetTextSelect("select Kunde from Auftrag order by ID", 1).TextSelectRead()
        For Each TheRow As DataRow In m_Kunden.Rows
            lstKunden.Items.Add(TheRow("Kunde"))
        Next
        Console.WriteLine("  {0} Kunden in der Liste", lstKunden.Items.Count)

        ShowStep("cls_Datum.TrySetDatum")
        Dim TheDatum As New cls_Datum
        ' The same three dates go in once as strings and once as numbers. The output labels the
        ' third as unchanged.
        Console.WriteLine("  ""31"", ""2"", ""2016"" -> {0:dd.MM.yyyy}; 31, 2, 2016 -> {1:dd.MM.yyyy}; ""1"", ""13"", ""2016"" -> {2:dd.MM.yyyy} (unverändert)",
                          TheDatum.TrySetDatum(#1/1/2015#, "31", "2", "2016"), TheDatum.TrySetDatum(#1/1/2015#, 31, 2, 2016), TheDatum.TrySetDatum(#1/1/2015#, "1", "13", "2016"))

        ShowStep("cls_SendMailOutlook.SendMail (mit Anlage)")
        Dim TheAnhang = Path.Combine(Path.GetTempPath(), "Auftrag1.txt")
        ' The attachment contains the customer name as saved, read back from the database.
        File.WriteAllText(TheAnhang, "Auftrag 1: " & ReadBack("Kunde"))
        Call New cls_SendMailOutlook().SendMail("Auftrag 1", "kanzlei@example.org", "Guten Tag," & vbCrLf & "anbei der Auftrag.", TheAnhang)

        ' Waits 1.5 seconds after the Shown handler so cls_Error's window opens once the form is
        ' visible, well before the default 8-second end.
        Dim TheError As New Timer With {.Interval = 1500}
        AddHandler TheError.Tick, Sub()
                                      ' Stopping the timer first makes the error window appear
                                      ' only once, even though it is modal.
                                      TheError.Stop()
                                      ShowStep("cls_Error.PresentFrameErrors (Meldungsfenster)")
                                      Call New cls_Error(Name, "Beispiel", New InvalidOperationException("Beispielfehler: Auftrag 3 fehlt")).PresentFrameErrors()
                                  End Sub
        TheError.Start()
    End Sub

    Private Function ReadBack(ByVal TheColumn As String) As String
        ' Always reads order ID 1. CStr throws InvalidCastException if the column is NULL there.
        Return CStr(New cls_DbGetTextSelect("select " & TheColumn & " from Auftrag where ID = 1", 1).TextSelectRead().Rows(0)(0))
    End Function

    Private Sub pnlKopf_Paint(sender As Object, e As PaintEventArgs) Handles pnlKopf.Paint
        ' The panel is painted through cls_PaintPanel each time the panel repaints.
        Call New cls_PaintPanel(pnlKopf, e).Paint(True)
    End Sub

    Private Sub grpAuftrag_Paint(sender As Object, e As PaintEventArgs) Handles grpAuftrag.Paint
        Call New cls_PaintGroupBox(grpAuftrag, e).Paint(True)
    End Sub

    Private Sub lstKunden_DrawItem(sender As Object, e As DrawItemEventArgs) Handles lstKunden.DrawItem
        ' DrawItem can be raised with Index -1 for an empty list, so only real items are drawn.
        If e.Index >= 0 Then Call New cls_DrawListbox(lstKunden, e, m_Kunden, "Kunde").Draw()
    End Sub
End Class
