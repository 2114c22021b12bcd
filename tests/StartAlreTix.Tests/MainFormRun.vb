Imports System.Reflection
Imports System.Windows.Forms

''' <summary>
''' Shows frm_Main as ModuleMain does (ShowDialog) on its own STA thread and answers the message
''' boxes and folder dialogs it opens: Answer gets the message and gives the button's text,
''' Folder gets the dialog's description and gives the path (Nothing: Cancel).
''' </summary>
Friend Class MainFormRun
    Public ReadOnly Messages As New List(Of String)
    Public ReadOnly FolderDialogs As New List(Of String)
    ''' <summary>
    ''' Messages starting with that prefix get "No" and every other message gets "OK". Tick throws
    ''' if the chosen text is not on one of the box's buttons.
    ''' </summary>
    Public Answer As Func(Of String, String) = Function(m) If(m.StartsWith("Es muss festgelegt werden, ob"), "No", "OK")
    ''' <summary>
    ''' Returning Nothing makes Tick click Cancel, so by default every folder dialog is cancelled.
    ''' </summary>
    Public Folder As Func(Of String, String) = Function(d) Nothing
    ''' <summary>Runs on the form's thread at each tick while the form is open.</summary>
    Public OnTick As Action(Of StartAlreTixNetExt.frm_Main)
    ''' <summary>
    ''' Holds the forms already handled, so a dialog that is still open on later ticks (150 ms
    ''' apart) is not recorded or clicked twice. Entries are never removed.
    ''' </summary>
    Private ReadOnly m_Answered As New HashSet(Of Form)

    ''' <summary>
    ''' Runs TheStart (default: frm_Main shown as a dialog) on an STA thread, answering the dialogs.
    ''' </summary>
    Public Sub Run(Optional ByVal TheStart As Action = Nothing, Optional ByVal TheSeconds As Integer = 60)
        ' Captures an exception from the worker thread, because it would not otherwise reach the
        ' test's thread; it is rethrown after Join.
        Dim TheError As Exception = Nothing
        ' By default frm_Main is built on the test's base directory, and ShowDialog blocks until
        ' the form closes.
        If TheStart Is Nothing Then TheStart = Sub() Call New StartAlreTixNetExt.frm_Main(AppDomain.CurrentDomain.BaseDirectory).ShowDialog()
        Dim TheThread As New Threading.Thread(
            Sub()
                Try
                    ' A Windows Forms Timer raises Tick on the thread that created it, through
                    ' that thread's message loop. The modal loops of ShowDialog and of each
                    ' message box keep pumping it, so Tick can click dialogs while TheStart is
                    ' blocked.
                    Dim TheTimer As New Timer With {.Interval = 150}
                    AddHandler TheTimer.Tick, Sub() Tick()
                    TheTimer.Start()
                    TheStart()
                    TheTimer.Stop()
                Catch ex As Exception
                    TheError = ex
                End Try
            End Sub)
        ' Windows Forms dialogs need an STA thread, and the apartment must be set before Start.
        TheThread.SetApartmentState(Threading.ApartmentState.STA)
        TheThread.Start()
        ' Waits at most TheSeconds (60 by default). On a timeout the failure lists every message
        ' answered so far.
        Assert.True(TheThread.Join(TimeSpan.FromSeconds(TheSeconds)), "frm_Main did not end; messages: " & String.Join(" | ", Messages))
        If TheError IsNot Nothing Then Throw New Exception("frm_Main failed", TheError)
    End Sub

    Private Sub Tick()
        ' ToList takes a snapshot, because clicking a button can close forms and change OpenForms
        ' while the loop runs.
        For Each TheForm In Application.OpenForms.Cast(Of Form).ToList
            ' Forms owned by another thread report InvokeRequired and cannot be touched directly
            ' from here, so they are skipped along with hidden and already handled forms.
            If m_Answered.Contains(TheForm) OrElse Not TheForm.Visible OrElse TheForm.InvokeRequired Then Continue For
            Select Case TheForm.GetType.Name
                Case "MessageBoxForm"
                    ' Until the buttons are placed, the buttons field may not hold them yet. The
                    ' form is not marked as handled, so the next tick tries it again.
                    If Not CBool(FieldOf(TheForm, "buttons_placed")) Then Continue For
                    m_Answered.Add(TheForm)
                    Dim TheText = CStr(FieldOf(TheForm, "msgbox_text"))
                    Messages.Add(TheText)
                    Dim TheButtonText = Answer(TheText)
                    ' Unused slots of the buttons array are Nothing and are dropped.
                    Dim TheButtons = CType(FieldOf(TheForm, "buttons"), Button()).Where(Function(b) b IsNot Nothing).ToList
                    ' Failing here shows the button texts that were offered, so an Answer that
                    ' does not fit the box is easy to spot.
                    If Not TheButtons.Any(Function(b) b.Text = TheButtonText) Then Throw New Exception("no button " & TheButtonText & " in " & String.Join(",", TheButtons.Select(Function(b) b.Text)) & " for " & TheText)
                    TheButtons.First(Function(b) b.Text = TheButtonText).PerformClick()
                Case "DialogForm"
                    m_Answered.Add(TheForm)
                    ' The folder dialog's form keeps its FolderBrowserDialog in the owner field,
                    ' and the OK and Cancel buttons live on that dialog.
                    Dim TheDialog = CType(FieldOf(TheForm, "owner"), FolderBrowserDialog)
                    FolderDialogs.Add(TheDialog.Description)
                    Dim ThePath = Folder(TheDialog.Description)
                    If ThePath Is Nothing Then
                        CType(FieldOf(TheDialog, "cancelButton"), Button).PerformClick()
                    Else
                        ' SelectedPath is set before OK is clicked, so the dialog hands this path
                        ' back to its caller.
                        TheDialog.SelectedPath = ThePath
                        CType(FieldOf(TheDialog, "okButton"), Button).PerformClick()
                    End If
                Case "frm_UpdateMessage", "FormDeinstall", "frm_TextMitWait"
                    m_Answered.Add(TheForm)
                    Messages.Add(TheForm.Text)
                    ' The form is recorded by its title. Its accept button, or else the control
                    ' named Button1, is clicked through BeginInvoke, so the click runs after this
                    ' Tick returns rather than inside the loop.
                    TheForm.BeginInvoke(New MethodInvoker(AddressOf CType(If(TheForm.AcceptButton, TheForm.Controls("Button1")), Button).PerformClick))
            End Select
        Next
        ' Only a frm_Main on this thread qualifies. OnTick runs on every tick, after that tick's
        ' dialogs are handled.
        Dim TheMain = Application.OpenForms.OfType(Of StartAlreTixNetExt.frm_Main).FirstOrDefault(Function(f) Not f.InvokeRequired)
        If TheMain IsNot Nothing AndAlso OnTick IsNot Nothing Then OnTick(TheMain)
    End Sub

    ''' <summary>
    ''' Walks from the runtime type up through each base type, because GetField with these flags
    ''' does not return private fields declared on a base class. Throws MissingFieldException naming
    ''' the runtime type when no level declares the field.
    ''' </summary>
    Private Shared Function FieldOf(ByVal TheObject As Object, ByVal TheName As String) As Object
        Dim TheType = TheObject.GetType
        While TheType IsNot Nothing
            Dim TheField = TheType.GetField(TheName, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public)
            If TheField IsNot Nothing Then Return TheField.GetValue(TheObject)
            TheType = TheType.BaseType
        End While
        Throw New MissingFieldException(TheObject.GetType.Name, TheName)
    End Function
End Class
