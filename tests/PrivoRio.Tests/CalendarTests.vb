Imports System.Windows.Forms
Imports PrivoRio
Imports Olk = Microsoft.Office.Interop.Outlook

''' <summary>
''' The calendar jobs: the calendar explorer form lists the appointments of its range that
''' carry an action token and opens the action; the appointment inspector form imports the open
''' appointment into an action through frmCalendarManage. The add-in module is connected to an
''' Outlook stand-in store; modal dialogs are driven by a timer inside their own message loop.
''' </summary>
Public MustInherit Class CalendarTestBase
    Implements IDisposable

    ''' <summary>
    ''' A new folder under the temp path for each test instance, named with a GUID in "N" format (32
    ''' hex digits, no hyphens). It holds the Outlook store and the CRM log, and Dispose deletes it.
    ''' </summary>
    Protected ReadOnly Dir As String = Path.Combine(Path.GetTempPath(), "PrivoRioCal" & Guid.NewGuid().ToString("N"))
    Protected ReadOnly App As Olk.Application
    Protected ReadOnly Addin As AddinModule
    ''' <summary>
    ''' Texts of the message boxes the constructor's timer answers, in the order answered. Tests
    ''' assert it empty where no box may appear and count it where one is expected.
    ''' </summary>
    Protected ReadOnly MessageTexts As New List(Of String)
    ''' <summary>
    ''' Every timer started by the constructor or by WhenShown, kept so Dispose can stop them before
    ''' the forms they poll are disposed.
    ''' </summary>
    Private ReadOnly m_Timers As New List(Of Timer)

    ''' <summary>
    ''' The s_ settings are shared fields, so every test instance sets them again after connecting
    ''' its own module rather than relying on values an earlier test left.
    ''' </summary>
    Protected Sub New()
        Directory.CreateDirectory(Dir)
        App = New Olk.Application(Path.Combine(Dir, "store"), "Eve Lee", "eve@firm.example")
        Addin = New AddinModule()
        Addin.ConnectToHost(App, "Calendar" & Guid.NewGuid().ToString("N"))
        AddinModule.s_TokenName = "JX16ID"
        ' The shared and the instance watcher names both point at the test folder, each with a
        ' trailing "/" appended.
        AddinModule.s_FolderWatcherName = Dir & "/"
        Addin.FolderWatcherName = Dir & "/"
        ' Each test starts from "0"; the template test sets the same value again to act as a
        ' restart.
        AddinModule.s_CalendarDefaultActionTemplateID = "0"
        ' LoadExplorer's form reads the current folder, so the calendar is made current here, once
        ' per test.
        App.ActiveExplorer().CurrentFolder = Calendar
        ' Message boxes are answered OK and their text kept.
        Dim boxes As New Timer With {.Interval = 50}
        ' OpenForms is copied with ToList first, because setting DialogResult closes a modal form
        ' and would change the collection in the middle of the loop.
        AddHandler boxes.Tick, Sub()
                                   For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                                       ' Boxes are matched by type name and only while modal, so
                                       ' ordinary forms the tests open are left alone.
                                       If f.Modal AndAlso f.GetType().Name = "MessageBoxForm" Then
                                           ' The text sits in a non-public field read by
                                           ' reflection. When that field is absent an empty string
                                           ' is stored, so the box is still counted.
                                           Dim fld = f.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
                                           MessageTexts.Add(If(fld Is Nothing, "", CStr(fld.GetValue(f))))
                                           f.DialogResult = DialogResult.OK
                                       End If
                                   Next
                               End Sub
        ' A Windows Forms timer ticks only while messages are pumped, which a modal dialog's own
        ' loop does, so boxes raised deep inside an import are answered too.
        boxes.Start()
        m_Timers.Add(boxes)
    End Sub

    Protected ReadOnly Property Calendar As Olk.MAPIFolder
        Get
            Return App.Session.GetDefaultFolder(Olk.OlDefaultFolders.olFolderCalendar)
        End Get
    End Property

    ''' <summary>
    ''' A token above 0 links the appointment to that action through a numeric user property; the
    ''' default 0 leaves it unlinked. The item is saved before it is returned.
    ''' </summary>
    Protected Function NewAppointment(subject As String, start As Date, Optional ixreniaToken As Long = 0) As Olk.AppointmentItem
        Dim appt As Olk.AppointmentItem = Calendar.Items.Add(Olk.OlItemType.olAppointmentItem)
        appt.Subject = subject
        appt.Start = start
        If ixreniaToken > 0 Then appt.UserProperties.Add(AddinModule.s_TokenName, Olk.OlUserPropertyType.olNumber, True).Value = ixreniaToken
        appt.Save()
        Return appt
    End Function

    ''' <summary>The calendar explorer form over the given range, loaded from the current folder.</summary>
    Protected Function LoadExplorer(first As Date, last As Date) As ADXOlfrmCalendarExplorer
        ' Shown before the dates are set so its controls exist; LoadGrid is then called explicitly
        ' with the range already in place.
        Dim form As New ADXOlfrmCalendarExplorer
        form.Show()
        form.dtStart.Value = first
        form.dtEnd.Value = last
        form.LoadGrid(Nothing)
        Return form
    End Function

    ''' <summary>Opens the appointment in an inspector and shows the add-in's inspector forms there, as
    ''' the host does; returns the calendar item form.</summary>
    Protected Function OpenInInspector(appt As Olk.AppointmentItem) As ADXOlfrmCalendarItem
        ' The host form's filled panel is passed as both areas ShowForms takes. The first calendar
        ' item form instance is returned, and the cast throws if it is of another type.
        Dim host As New Form
        Dim area As New Panel With {.Dock = DockStyle.Fill}
        host.Controls.Add(area)
        host.Show()
        Addin.AdxOlFormsManager1.ShowForms(appt.GetInspector, True, Olk.OlItemType.olAppointmentItem, area, area)
        Return CType(Addin.AdxOlFormsCollectionItem4.FormInstances(0), ADXOlfrmCalendarItem)
    End Function

    ''' <summary>Runs act on the first shown form of type T (a modal dialog in its own loop).</summary>
    Protected Sub WhenShown(Of T As Form)(act As Action(Of T))
        ' Must be called before the step that opens the dialog, since that step blocks until the
        ' dialog closes; the 50 ms timer then fires inside the dialog's loop.
        Dim timer As New Timer With {.Interval = 50}
        AddHandler timer.Tick, Sub()
                                   Dim f = Application.OpenForms.OfType(Of T)().FirstOrDefault()
                                   If f IsNot Nothing AndAlso f.Visible Then
                                       ' Stopped before act runs, so a click inside act that pumps
                                       ' messages cannot start act a second time.
                                       timer.Stop()
                                       act(f)
                                   End If
                               End Sub
        timer.Start()
        m_Timers.Add(timer)
    End Sub

    ''' <summary>
    ''' Nothing when the appointment has no token property, otherwise the property's stored value.
    ''' </summary>
    Protected Shared Function Token(appt As Olk.AppointmentItem) As Object
        Dim p = appt.UserProperties.Item(AddinModule.s_TokenName)
        Return If(p Is Nothing, Nothing, p.Value)
    End Function

    ''' <summary>
    ''' Timers go first so no tick touches a disposed form. Forms are disposed from a snapshot of
    ''' OpenForms, and a failed folder delete is ignored.
    ''' </summary>
    Public Overridable Sub Dispose() Implements IDisposable.Dispose
        For Each t In m_Timers
            t.Dispose()
        Next
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
            f.Dispose()
        Next
        Addin.DisconnectFromHost()
        Try
            Directory.Delete(Dir, True)
        Catch
        End Try
    End Sub
End Class

''' <summary>
''' xUnit gives every class in the "CrmDatabase" collection the same CrmDatabaseFixture and runs
''' that collection's classes one after another.
''' </summary>
<Collection("CrmDatabase")>
Public Class CalendarTests
    Inherits CalendarTestBase

    Private ReadOnly Db As CrmDatabaseFixture
    Private ReadOnly EmpID As Long
    Private ReadOnly ClientID As Long
    Private ReadOnly CrmLog As String

    ''' <summary>
    ''' Each instance adds its own employee and client to the shared database. The client's last
    ''' name ends with the EmpID (for EmpID 42, a name ending in "42"); that is the text the
    ''' new-action test searches for.
    ''' </summary>
    Public Sub New(db As CrmDatabaseFixture)
        Me.Db = db
        EmpID = db.Insert("INSERT INTO tblEmployees (FirstName, LastName, EmailAddress) VALUES ('Eve', 'Lee', 'eve@firm.example')")
        ClientID = db.Insert("INSERT INTO tblClients (EmpID, FirstName, LastName) VALUES (@EmpID, 'Cal', @Last)", "@EmpID", EmpID, "@Last", "Calder" & EmpID)
        CrmLog = Path.Combine(Dir, "crm-args.log")
        ' Set on this process, so programs it starts inherit the log path that
        ' AssertTheCrmProgramOpened reads.
        Environment.SetEnvironmentVariable("PRIVORIO_CRM_LOG", CrmLog)
        AddinModule.s_ConnectionString = db.ConnectionString
        AddinModule.s_EmpID = EmpID
        AddinModule.s_IxreniaPath = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "CrmProgram.exe")
        AddinModule.s_IOutlookDataProvider = New IxreniaDataProvider()
    End Sub

    ''' <summary>
    ''' Adds an action for this test's client and employee with the given note and returns its new
    ''' ClientActionID.
    ''' </summary>
    Private Function NewAction(note As String) As Long
        Return Db.Insert("INSERT INTO tblClientActions (ClientID, EmpID, Subject, Note) VALUES (@ClientID, @EmpID, 'Review', @Note)",
                         "@ClientID", ClientID, "@EmpID", EmpID, "@Note", note)
    End Function

    <Fact>
    Public Sub ExplorerListsTheRangesLinkedAppointmentsAndOpensTheActionInTheCrmProgram()
        Dim action = NewAction("")
        Dim day = Today.AddDays(3)
        NewAppointment("linked", day.AddHours(10), action)
        NewAppointment("not linked", day.AddHours(11))
        NewAppointment("linked, later", day.AddDays(20), action)
        NewAppointment("linked, last day", day.AddDays(2).AddHours(23.5), action)

        ' The range runs from midnight, day to day+2. It leaves out "linked, later" at day+20 and
        ' the token-less "not linked", but keeps "linked, last day" at day+2 23:30, so the end
        ' date counts in full.
        Dim form = LoadExplorer(day, day.AddDays(2))
        Assert.Equal(2, form.ugAppts.Rows.Count)
        ' Subjects are sorted before comparing, so the grid's row order does not matter. Both rows
        ' carry the same action, so checking row 0's ActionID is enough.
        Assert.Equal({"linked", "linked, last day"}, form.ugAppts.Rows.Cast(Of Infragistics.Win.UltraWinGrid.UltraGridRow).Select(Function(r) r.Cells("Subject").Text).OrderBy(Function(s) s).ToArray())
        Assert.Equal(action, CLng(form.ugAppts.Rows(0).Cells("ActionID").Value))

        ClickViewButton(form.ugAppts, 0)
        AssertTheCrmProgramOpened(action)
    End Sub

    ' The task pane the module registers by ControlProgID, made as the host makes it.
    <Fact>
    Public Sub TaskPaneRefreshListsTheLinkedAppointmentsAndViewOpensTheAction()
        Dim action = NewAction("")
        NewAppointment("pane linked", Today.AddDays(1).AddHours(10), action)
        NewAppointment("pane not linked", Today.AddDays(1).AddHours(11))
        ' The cast throws if the control made is not a ucCalendarExplorer.
        Dim pane = CType(Addin.AdxTaskPane1.GetControl(GetType(AddinModule).Assembly), ucCalendarExplorer)
        Dim host As New Form
        host.Controls.Add(pane)
        host.Show()
        ' Init runs once the pane sits on a shown form. After Refresh, Single requires exactly one
        ' row: the linked appointment.
        pane.Init()
        pane.cmdRefresh.PerformClick()
        Assert.Equal("pane linked", pane.ugAppts.Rows.Cast(Of Infragistics.Win.UltraWinGrid.UltraGridRow).Single().Cells("Subject").Text)

        ClickViewButton(pane.ugAppts, 0)
        AssertTheCrmProgramOpened(action)
    End Sub

    ''' <summary>Waits for the CRM program stand-in to be started and checks it was asked for the action.</summary>
    Private Sub AssertTheCrmProgramOpened(action As Long)
        ' Polls every 100 ms for up to 20 s until the log mentions ActionID. The trimmed last line
        ' must then read "ActionID" plus the number, e.g. "ActionID17" for action 17; if the file
        ' never appears, ReadAllLines throws.
        Dim watch = Stopwatch.StartNew()
        While Not (File.Exists(CrmLog) AndAlso File.ReadAllText(CrmLog).Contains("ActionID")) AndAlso watch.ElapsedMilliseconds < 20000
            Threading.Thread.Sleep(100)
        End While
        Assert.Equal("ActionID" & action, File.ReadAllLines(CrmLog).Last().Trim())
    End Sub

    ''' <summary>A person's click on the row's View button: the grid's cell content click.</summary>
    Friend Shared Sub ClickViewButton(grid As Infragistics.Win.UltraWinGrid.UltraGrid, row As Integer)
        ' After the row is activated, the click is raised on the DataGridView among the grid's
        ' child controls by invoking its protected OnCellContentClick through reflection. The
        ' event args carry the View column's index and the same row index.
        grid.Rows(row).Activate()
        Dim view = grid.Controls.OfType(Of DataGridView)().First()
        Dim click = GetType(DataGridView).GetMethod("OnCellContentClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        click.Invoke(view, New Object() {New DataGridViewCellEventArgs(view.Columns("View").Index, row)})
    End Sub

    <Fact>
    Public Sub InspectorFormImportsTheAppointmentIntoAnExistingActionAndTokensIt()
        Dim action = NewAction("Call back")
        Dim appt = NewAppointment("Review meeting", Today.AddDays(1).AddHours(9))
        Dim form = OpenInInspector(appt)
        Assert.Equal("Not linked to an action", form.lblStatus.Text)

        ' Registered before cmdImport is clicked, because the click shows the dialog modally and
        ' returns only after it closes.
        WhenShown(Of frmCalendarManage)(Sub(f)
                                            f.rbAddToExisting.Checked = True
                                            f.txtActionID.Text = action.ToString
                                            f.cmdOK.PerformClick()
                                        End Sub)
        form.cmdImport.PerformClick()

        Dim link = Db.Sql("SELECT FolderName FROM tblClientActionsOutlookCalendar WHERE ClientActionID = @ID AND EntryId = @EntryID", "@ID", action, "@EntryID", appt.EntryID)
        Assert.Equal(1, link.Rows.Count)
        ' The old note, a blank line and a fixed text, expected both in the action's note and as
        ' the appointment's body.
        Dim note = "Call back" & vbNewLine & vbNewLine & "Appointment made in Outlook"
        Assert.Equal(note, Db.Sql("SELECT Note FROM tblClientActions WHERE ClientActionID = @ID", "@ID", action).Rows(0)(0))
        Assert.Equal(action, CLng(Token(appt)))
        Assert.Equal(note, appt.Body)
        Assert.Equal("Linked to action " & action, form.lblStatus.Text)
        Assert.Empty(MessageTexts)
    End Sub

    <Fact>
    Public Sub ImportIntoANewActionMakesTheClientsActionAndTheExplorerListsIt()
        ' The search text is the last name of the client the constructor made.
        Dim appt = NewAppointment("Planning", Today.AddDays(2).AddHours(14))
        Dim form = OpenInInspector(appt)
        WhenShown(Of frmCalendarManage)(Sub(f)
                                            f.rbToNew.Checked = True
                                            f.txtSearch.Text = "Calder" & EmpID
                                            f.ugClients.Rows(0).Activate()
                                            f.cmdOK.PerformClick()
                                        End Sub)
        form.cmdImport.PerformClick()

        ' The client started with no actions, so one row means the import made exactly one.
        Dim actions = Db.Sql("SELECT ClientActionID FROM tblClientActions WHERE ClientID = @ClientID", "@ClientID", ClientID)
        Assert.Equal(1, actions.Rows.Count)
        Dim action = CLng(actions.Rows(0)(0))
        Assert.Equal(action, CLng(Token(appt)))
        ' The store folder is new for each test, so this appointment is the explorer's row 0.
        Assert.Equal(action, CLng(LoadExplorer(Today, Today.AddDays(5)).ugAppts.Rows(0).Cells("ActionID").Value))
    End Sub

    <Fact>
    Public Sub ImportIntoAMissingActionIsRefusedAndLeavesTheAppointmentUnlinked()
        ' Action 987654 is expected to exist nowhere in the database. The import must show one box
        ' and change nothing.
        Dim appt = NewAppointment("Lost", Today.AddHours(15))
        Dim form = OpenInInspector(appt)
        WhenShown(Of frmCalendarManage)(Sub(f)
                                            f.rbAddToExisting.Checked = True
                                            f.txtActionID.Text = "987654"
                                            f.cmdOK.PerformClick()
                                        End Sub)
        form.cmdImport.PerformClick()

        Assert.Null(Token(appt))
        Assert.Equal(0, Db.Sql("SELECT * FROM tblClientActionsOutlookCalendar WHERE EntryId = @EntryID", "@EntryID", appt.EntryID).Rows.Count)
        Assert.Equal(1, MessageTexts.Count)
        Assert.Equal("Not linked to an action", form.lblStatus.Text)
    End Sub

    <Fact>
    Public Sub SavedDefaultTemplateIsCheckedWhenTheImportFormNextOpens()
        ' The template's name ends with the EmpID, so its menu item belongs to this test alone.
        Dim template = Db.Insert("INSERT INTO tblQuickTypes (QuickTypeCategory, QuickTypeName) VALUES ('Calendar', @Name)", "@Name", "Meeting" & EmpID)
        Using f As New frmCalendarManage
            f.Show()
            ' Searches the drop-down's items and their direct submenu items; First throws when
            ' none has the name.
            Dim item = f.cmdActionTemplate.DropDownItems.OfType(Of ToolStripMenuItem)().SelectMany(Function(m) {m}.Concat(m.DropDownItems.OfType(Of ToolStripMenuItem)())).First(Function(m) m.Text = "Meeting" & EmpID)
            item.PerformClick()
            f.ToolStripButton1.PerformClick()
        End Using
        AddinModule.s_CalendarDefaultActionTemplateID = "0" ' as after a restart: only the file is left
        Using f As New frmCalendarManage
            f.Show()
            Assert.Equal("Meeting" & EmpID, f.cmdActionTemplate.Text)
            ' Both sides are compared as text, since the shared field and the inserted ID may
            ' differ in type.
            Assert.Equal(template.ToString, AddinModule.s_CalendarDefaultActionTemplateID.ToString)
        End Using
    End Sub
End Class
