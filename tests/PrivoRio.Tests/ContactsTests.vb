Imports System.Threading
Imports System.Windows.Forms
Imports PrivoRio
Imports Outlook = Microsoft.Office.Interop.Outlook

' Contact sync both ways with the SQL Server provider, against the CRM database
' stand-in and an Outlook store of the Outlook stand-in: the synced folder's listener
' (OutlookItemsEventsContacts) sends Outlook's changes to the CRM, and the Progress form writes the
' CRM's queued rows into the folder, as HandleIPCCommand "SyncContacts" starts it.
<Collection("CrmDatabase")>
Public Class ContactsTests
    Implements IDisposable
    ''' <summary>
    ''' Employee the add-in acts for; the SQL rows inserted below hard-code 31, so a change here has
    ''' to be made there too.
    ''' </summary>
    Private Const EmpID As Long = 31
    Private ReadOnly Db As CrmDatabaseFixture
    Private ReadOnly Folder As String
    Private ReadOnly App As Outlook.Application
    Private ReadOnly Contacts As Outlook.MAPIFolder
    ''' <summary>
    ''' Made once per test class and shared by its tests; only the folder listener is given it.
    ''' </summary>
    Private Shared ReadOnly AddinHost As AddinModule = MakeHost()

    Private Shared Function MakeHost() As AddinModule
        Return New AddinModule
    End Function

    ' the add-in's settings these tests change, given back afterwards
    Private ReadOnly m_Saved As Object() = {AddinModule.s_IOutlookDataProvider, AddinModule.s_ConnectionString, AddinModule.s_EmpID,
                                             AddinModule.s_FolderWatcherName, AddinModule.s_ContactFolderID}

    ''' <summary>
    ''' Each test gets a fresh temp folder and an Outlook store inside it, then points the add-in's
    ''' shared settings at that folder, the database and the store's Contacts folder.
    ''' </summary>
    Public Sub New(db As CrmDatabaseFixture)
        Me.Db = db
        ' The trailing separator matters because later paths are built by plain concatenation,
        ' such as Folder & "ContactQue.csv".
        Folder = Path.Combine(Path.GetTempPath(), "contacts-" & Guid.NewGuid().ToString("N")) & Path.DirectorySeparatorChar
        Directory.CreateDirectory(Folder)
        App = New Outlook.Application(Path.Combine(Folder, "store"))
        Contacts = App.GetNamespace("MAPI").GetDefaultFolder(Outlook.OlDefaultFolders.olFolderContacts)
        AddinModule.s_IOutlookDataProvider = New IxreniaDataProvider
        AddinModule.s_ConnectionString = db.ConnectionString
        AddinModule.s_EmpID = EmpID
        AddinModule.s_FolderWatcherName = Folder
        AddinModule.s_ContactFolderID = Contacts.EntryID
    End Sub

    ''' <summary>
    ''' When an id is given it becomes a text user property "ID" that is also added to the folder's
    ''' fields, which lets FindByID's Restrict filter match it.
    ''' </summary>
    Private Function NewContact(first As String, last As String, Optional id As String = Nothing) As Outlook.ContactItem
        Dim c As Outlook.ContactItem = Contacts.Items.Add(Outlook.OlItemType.olContactItem)
        c.FirstName = first
        c.LastName = last
        If id IsNot Nothing Then
            c.UserProperties.Add("ID", Outlook.OlUserPropertyType.olText, True)
            c.UserProperties.Item("ID").Value = id
        End If
        c.Save()
        Return c
    End Function

    Private Function FindByID(id As Long) As Outlook.ContactItem
        ' The filter quotes the number because the ID property is stored as text; for 9101 the
        ' filter is [ID] = '9101', and the first match or Nothing is returned.
        Dim found = Contacts.Items.Restrict("[ID] = '" & id & "'")
        Return If(found.Count = 0, Nothing, CType(found.Item(1), Outlook.ContactItem))
    End Function

    ''' <summary>Runs the Progress form on the tests' UI thread until it closes itself.</summary>
    Private Sub RunProgress(start As Action(Of Progress))
        ' The start action must lead the form to close itself, otherwise RunForm fails after its
        ' one-minute wait; assertions thrown inside start are rethrown on the test thread.
        TestUiThread.RunForm(Function()
                                 Dim frm As New Progress
                                 frm.SetInitSync("")
                                 frm.SetFolder(Contacts)
                                 frm.SetOlApp(App)
                                 start(frm)
                                 Return frm
                             End Function)
    End Sub

    ''' <summary>
    ''' Restores each setting from the slot the constructor's initializer filled, in the same order.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        AddinModule.s_IOutlookDataProvider = m_Saved(0)
        AddinModule.s_ConnectionString = m_Saved(1)
        AddinModule.s_EmpID = m_Saved(2)
        AddinModule.s_FolderWatcherName = m_Saved(3)
        AddinModule.s_ContactFolderID = m_Saved(4)
    End Sub

    <Fact>
    Public Sub AContactAddedInTheSyncedFolderBecomesACrmClientAndCarriesItsID()
        Dim listener As New OutlookItemsEventsContacts(AddinHost)
        ' The listener is detached in Finally so it never stays hooked to this folder, even when
        ' Save throws.
        listener.ConnectTo(Contacts, True)
        Dim c As Outlook.ContactItem
        Try
            c = Contacts.Items.Add(Outlook.OlItemType.olContactItem)
            c.FirstName = "Nia"
            c.LastName = "Okafor-Sync"
            c.Email1Address = "nia@okafor.example"
            c.SelectedMailingAddress = Outlook.OlMailingAddress.olHome
            c.Categories = "Vip,Board"
            c.Save()
        Finally
            listener.RemoveConnection()
        End Try

        ' The query runs right after Save with no wait, so the test relies on the listener having
        ' written the client row while Save ran.
        Dim rows = Db.Sql("SELECT ClientID, EmpID, FirstName, Email1Address, SelectedMailingAddress, Classification FROM tblClients WHERE LastName = 'Okafor-Sync'")
        Assert.Equal(1, rows.Rows.Count)
        Dim r = rows.Rows(0)
        Assert.Equal(EmpID, CLng(r("EmpID")))
        Assert.Equal("nia@okafor.example", r("Email1Address"))
        Assert.Equal("Home", r("SelectedMailingAddress"))
        ' The categories "Vip,Board" come back sorted and joined with a comma and a space, giving
        ' "Board, Vip".
        Assert.Equal("Board, Vip", r("Classification"))
        ' the new ClientID comes back as the procedure's return value and is stamped on the contact
        Assert.Equal(CStr(r("ClientID")), CStr(c.UserProperties.Item("ID").Value))
        Assert.Equal("0", CStr(c.UserProperties.Item("restricted").Value))
        ' the change stamp names the contact, so the next queue read starts after it
        Assert.EndsWith("," & Contacts.EntryID & "," & c.EntryID, File.ReadAllLines(Folder & "ContactQue.csv")(0))
    End Sub

    <Fact>
    Public Sub SyncContactsWritesTheCrmsQueuedRowsIntoTheFolderAndAcknowledgesThem()
        ' Two existing contacts carry the ids of the queued update and delete rows, so the import
        ' has items to find by ID.
        Dim kept = NewContact("Old", "Kept-Sync", "9101")
        NewContact("Gone", "Deleted-Sync", "9102")
        Db.Sql("INSERT INTO tblOutlookContactsSync (ClientID, EmpID, Mode, FirstName, LastName, CompanyName, Email1Address, SelectedMailingAddress, TS) VALUES " &
               "(9101, 31, 'U', 'New', 'Kept-Sync', 'Kept Ltd', 'new@kept.example', 'Business', 5), " &
               "(9102, 31, 'D', 'Gone', 'Deleted-Sync', NULL, NULL, NULL, 6), " &
               "(9103, 31, 'I', 'Fresh', 'Added-Sync', NULL, 'fresh@added.example', NULL, 7)")

        RunProgress(Sub(frm)
                        ' Three rows are counted, one per queued row for employee 31, so any
                        ' leftover queue row from another test would break this count.
                        Assert.Equal(3, CInt(frm.CheckDbForContacts()))
                        frm.SetMode("Default")
                        frm.Show()
                        ' Set on the UI thread just before GooseImport starts its worker, so the
                        ' completion runs here and can close the form.
                        TestUiThread.PostCompletionsHere()
                        frm.GooseImport()
                    End Sub)

        Dim updated = FindByID(9101)
        ' The same EntryID shows the U row changed the existing item in place instead of deleting
        ' and re-adding it.
        Assert.Equal(kept.EntryID, updated.EntryID)
        Assert.Equal("New", updated.FirstName)
        Assert.Equal("Kept Ltd", updated.CompanyName)
        Assert.Equal(Outlook.OlMailingAddress.olBusiness, updated.SelectedMailingAddress)
        Assert.Null(FindByID(9102))
        Dim added = FindByID(9103)
        Assert.Equal("Added-Sync", added.LastName)
        Assert.Equal("fresh@added.example", added.Email1Address)
        ' the highest TS is acknowledged, so the CRM's queue for this employee is empty
        Assert.Equal(0, CInt(Db.Sql("SELECT Count(*) AS N FROM tblOutlookContactsSync WHERE EmpID = 31").Rows(0)(0)))
        ' the import leaves a change stamp, so the next queue read does not send its contacts back
        Assert.True(File.Exists(Folder & "ContactQue.csv"))
    End Sub

    <Fact>
    Public Sub APrivateContactIsNotSentToTheCrm()
        Dim c As Outlook.ContactItem = Contacts.Items.Add(Outlook.OlItemType.olContactItem)
        c.LastName = "Private-Sync"
        c.Sensitivity = Outlook.OlSensitivity.olPrivate
        c.Save()
        ' A private contact yields False and gets no ID property stamped.
        Assert.False(CBool(New HandleContacts().HandleContactJX(c, False)))
        Assert.Equal(0, Db.Sql("SELECT ClientID FROM tblClients WHERE LastName = 'Private-Sync'").Rows.Count)
        Assert.Null(c.UserProperties.Item("ID"))
    End Sub

    <Fact>
    Public Sub AContactWithAPendingCrmRowIsNotSentBack()
        ' The contact already carries ID 9201, and the CRM holds both the client and a pending U
        ' row for it.
        Dim c = NewContact("Edited", "Pending-Sync", "9201")
        Db.Sql("INSERT INTO tblClients (ClientID, EmpID, FirstName, LastName) VALUES (9201, 31, 'Crm', 'Pending-Sync')")
        Db.Sql("INSERT INTO tblOutlookContactsSync (ClientID, EmpID, Mode, FirstName, LastName, TS) VALUES (9201, 31, 'U', 'Crm', 'Pending-Sync', 8)")
        ' The call reports True, yet the CRM keeps FirstName "Crm": the pending queue row wins
        ' over the Outlook edit.
        Assert.True(CBool(New HandleContacts().HandleContactJX(c, False)))
        Assert.Equal("Crm", Db.Sql("SELECT FirstName FROM tblClients WHERE ClientID = 9201").Rows(0)(0))
        ' Removing the queue row keeps it out of the SyncContacts test, whose count of queued rows
        ' for employee 31 must be 3.
        Db.Sql("DELETE FROM tblOutlookContactsSync WHERE ClientID = 9201")
    End Sub

    <Fact>
    Public Sub WithoutAConnectionStringNothingIsSent()
        Dim c = NewContact("No", "Offline-Sync")
        ' Dispose restores the connection string, so only this test runs without it.
        AddinModule.s_ConnectionString = ""
        Assert.False(CBool(New HandleContacts().HandleContactJX(c, False)))
        Assert.Null(c.UserProperties.Item("ID"))
        Assert.Equal(0, Db.Sql("SELECT ClientID FROM tblClients WHERE LastName = 'Offline-Sync'").Rows.Count)
    End Sub
End Class

' The cloud's push: DuplexSyncProxy subscribes over net.tcp to the cloud service stand-in
' (CloudService.exe, started on free loopback ports over a CRM data file of its own), the service
' answers through EssentialsDuplex.UpdateData into the local cache, and the Progress form's cloud
' import writes the pushed contact into the synced folder. It shares the add-in's settings with the
' tests above, so it runs in their collection, one at a time.
<Collection("CrmDatabase")>
Public Class CloudContactsTests
    Implements IDisposable
    Private ReadOnly Folder As String
    Private ReadOnly CrmFile As String
    Private ReadOnly Service As Process
    ''' <summary>
    ''' The fifth slot is filled in the constructor, once an add-in instance is sure to exist.
    ''' </summary>
    Private ReadOnly m_Saved As Object() = {AddinModule.s_IOutlookDataProvider, AddinModule.s_WCFDuplexEndpoint, AddinModule.s_FolderWatcherName,
                                             AddinModule.s_ContactSyncOption, Nothing}

    Public Sub New()
        Folder = Path.Combine(Path.GetTempPath(), "cloudcontacts-" & Guid.NewGuid().ToString("N")) & Path.DirectorySeparatorChar
        Directory.CreateDirectory(Folder)
        CrmFile = Folder & "crm.db"
        Dim crm As New CrmDatabase.CrmStore(CrmFile)
        crm.RunSql("INSERT INTO tblClients (ClientID, EmpID, FirstName, LastName, Email1Address) VALUES (9301, 41, 'Cleo', 'Cloud-Sync', 'cleo@cloud.example'); " &
                   "INSERT INTO tblOutlookContactsSync (ClientID, EmpID, Mode, FirstName, LastName, Email1Address, TableTS) VALUES (9301, 41, 'I', 'Cleo', 'Cloud-Sync', 'cleo@cloud.example', 3)", New Dictionary(Of String, Object))
        Dim tcpPort = FreePort()
        Dim exe = Path.Combine(RepoRoot(), "stubs", "CloudService", "bin", "Debug", "net48", "CloudService.exe")
        ' The service runs under mono with its data file, two free loopback ports and the employee
        ' id; stdout is redirected so its ready line can be read.
        Dim psi As New ProcessStartInfo("mono", """" & exe & """ --db """ & CrmFile & """ --httpport " & FreePort() & " --tcpport " & tcpPort & " --empid 41")
        psi.UseShellExecute = False
        psi.RedirectStandardOutput = True
        Service = Process.Start(psi)
        ' Blocks until the service prints its first line; its third comma-separated field is the
        ' duplex endpoint used below.
        Dim line = Service.StandardOutput.ReadLine()
        Assert.StartsWith("CloudService ready", line)
        ' an address stamp taken, so the new client's address gets one above the cache's starting stamp (1)
        crm.RunSql("INSERT INTO tblCloudEmailAddresses (ClientID, EmailAddress, IsDeleted, TableTS) VALUES (0, 'old@cloud.example', 1, 1)", New Dictionary(Of String, Object))
        AddinModule.s_WCFDuplexEndpoint = line.Split(","c)(2)
        AddinModule.s_FolderWatcherName = Folder
        AddinModule.s_ContactSyncOption = "ON"
        ' The next lines cast CurrentInstance, so an AddinModule is built when none exists yet,
        ' relying on its construction to fill CurrentInstance.
        If AddinExpress.MSO.ADXAddinModule.CurrentInstance Is Nothing Then Dim host As New AddinModule
        ' The instance's connection is kept in slot 4 before being overwritten, and Dispose writes
        ' it back.
        m_Saved(4) = CType(AddinExpress.MSO.ADXAddinModule.CurrentInstance, AddinModule).EssentialsSDFConnection
        CType(AddinExpress.MSO.ADXAddinModule.CurrentInstance, AddinModule).EssentialsSDFConnection = ""
    End Sub

    ''' <summary>
    ''' Binding to port 0 lets the system choose a free loopback port; the listener is stopped so
    ''' the service can bind that port.
    ''' </summary>
    Private Shared Function FreePort() As Integer
        Dim l As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        l.Start()
        Dim port = CType(l.LocalEndpoint, Net.IPEndPoint).Port
        l.Stop()
        Return port
    End Function

    ''' <summary>
    ''' Walks up from the test binaries' folder to the first ancestor that contains a stubs folder.
    ''' </summary>
    Private Shared Function RepoRoot() As String
        Dim d As New DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory)
        While Not Directory.Exists(Path.Combine(d.FullName, "stubs"))
            d = d.Parent
        End While
        Return d.FullName
    End Function

    <Fact>
    Public Sub TheCloudsPushReachesTheLocalCacheAndTheSyncedFolder()
        ' Subscribes over the duplex channel; the service's push arrives asynchronously
        ' afterwards.
        DuplexSyncProxy.SendSubscribtion()
        Assert.True(DuplexSyncProxy.ChannelIsOpen())
        Dim cache As New SQLCompact
        Dim rows As DataTable = Nothing
        ' Polls the local cache up to 100 times, 100 ms apart, about ten seconds in all, and stops
        ' at the first unprocessed row.
        For i = 1 To 100
            rows = cache.GetDataSet("Select * from tblOutlookContactsSync Where Processed=0", Nothing).Tables(0)
            If rows.Rows.Count > 0 Then Exit For
            Threading.Thread.Sleep(100)
        Next
        Assert.Equal(1, rows.Rows.Count)
        Assert.Equal(9301, CInt(rows.Rows(0)("ClientID")))
        Assert.Equal("Cloud-Sync", rows.Rows(0)("LastName"))
        ' The push also fills the email lookup table with the client's address.
        Assert.Equal("cleo@cloud.example", cache.GetDataSet("Select EmailAddress from tblEmailAddressLookup Where ClientID = 9301", Nothing).Tables(0).Rows(0)(0))

        Dim app As New Outlook.Application(Folder & "store")
        Dim contacts = app.GetNamespace("MAPI").GetDefaultFolder(Outlook.OlDefaultFolders.olFolderContacts)
        AddinModule.s_IOutlookDataProvider = New EssentialsDataProvider
        TestUiThread.RunForm(Function()
                                 Dim frm As New Progress
                                 frm.SetFolder(contacts)
                                 frm.SetOlApp(app)
                                 frm.SetMode("Essentials")
                                 ' Set before GooseImportEssentails so the worker it starts
                                 ' reports its completion to this UI thread.
                                 TestUiThread.PostCompletionsHere()
                                 frm.GooseImportEssentails()
                                 frm.Show()
                                 Return frm
                             End Function)
        ' The imported contact is found by the ID property it was stamped with.
        Dim found = contacts.Items.Restrict("[ID] = '9301'")
        Assert.Equal(1, found.Count)
        Assert.Equal("Cleo", CType(found.Item(1), Outlook.ContactItem).FirstName)
    End Sub

    <Fact>
    Public Sub WithNothingPushedTheImportRunsNothingAndCloses()
        ' Marks every cached queue row processed, including any left by the push test, so the
        ' import has nothing to do.
        Call New SQLCompact().ExecuteSQL("Update tblOutlookContactsSync Set Processed = 1", Nothing)
        Dim app As New Outlook.Application(Folder & "store")
        AddinModule.s_IOutlookDataProvider = New EssentialsDataProvider
        Dim running As Boolean = True
        TestUiThread.RunForm(Function()
                                 Dim frm As New Progress
                                 frm.SetFolder(app.GetNamespace("MAPI").GetDefaultFolder(Outlook.OlDefaultFolders.olFolderContacts))
                                 frm.SetOlApp(app)
                                 frm.SetMode("Essentials")
                                 frm.GooseImportEssentails()
                                 frm.Show()
                                 ' Closing a form still marked running asks whether to abort and stays open.
                                 running = frm.SetImRunning
                                 frm.SetImRunning = False
                                 frm.Close()
                                 Return frm
                             End Function)
        ' False means the import with no rows finished straight away.
        Assert.False(running)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The duplex channel is aborted first, then the service process is ended if still alive,
        ' then the settings are restored.
        DuplexSyncProxy.ForceAbort()
        If Not Service.HasExited Then Service.Kill()
        Service.Dispose()
        AddinModule.s_IOutlookDataProvider = m_Saved(0)
        AddinModule.s_WCFDuplexEndpoint = m_Saved(1)
        AddinModule.s_FolderWatcherName = m_Saved(2)
        AddinModule.s_ContactSyncOption = m_Saved(3)
        CType(AddinExpress.MSO.ADXAddinModule.CurrentInstance, AddinModule).EssentialsSDFConnection = m_Saved(4)
    End Sub
End Class

''' <summary>
''' One UI thread for the forms of these tests, pumping messages for the whole test run. Mono's
''' WinForms posts every BackgroundWorker's completion through one control made on the first thread
''' that used a form (in this process, maybe another test's thread), and reinstalls that context
''' whenever a form is made, so a test sets this thread's own context just before starting a worker.
''' </summary>
Friend Module TestUiThread
    ''' <summary>
    ''' Made on the UI thread; UiContext marshals work onto that thread through its handle.
    ''' </summary>
    Private s_Control As Control

    ''' <summary>
    ''' Post queues the callback on the UI thread without waiting, while Send blocks until it has
    ''' run there.
    ''' </summary>
    Private Class UiContext
        Inherits SynchronizationContext
        Public Overrides Sub Post(d As SendOrPostCallback, state As Object)
            s_Control.BeginInvoke(d, state)
        End Sub
        Public Overrides Sub Send(d As SendOrPostCallback, state As Object)
            s_Control.Invoke(d, state)
        End Sub
    End Class

    ''' <summary>
    ''' Under a lock, starts the single background STA thread on first use and waits until its
    ''' control has a handle; Application.Run with no form then pumps messages for the rest of the
    ''' run.
    ''' </summary>
    Private Function UiControl() As Control
        SyncLock GetType(TestUiThread)
            If s_Control Is Nothing Then
                Dim ready As New ManualResetEvent(False)
                Dim ui As New Thread(Sub()
                                         s_Control = New Control
                                         s_Control.CreateControl()
                                         ready.Set()
                                         Application.Run()
                                     End Sub)
                ui.SetApartmentState(ApartmentState.STA)
                ' As a background thread it does not keep the process alive once the tests finish.
                ui.IsBackground = True
                ui.Start()
                ready.WaitOne()
            End If
            Return s_Control
        End SyncLock
    End Function

    ''' <summary>On the UI thread: BackgroundWorkers started from now on report back to it.</summary>
    Public Sub PostCompletionsHere()
        ' Affects only the calling thread, so it has to be called on the UI thread inside
        ' RunForm's start.
        SynchronizationContext.SetSynchronizationContext(New UiContext)
    End Sub

    ''' <summary>Makes and starts a form on the UI thread and waits (a minute at most) until it closes.</summary>
    Public Sub RunForm(start As Func(Of Form))
        Dim closed As New ManualResetEvent(False)
        Dim failure As Exception = Nothing
        ' Invoke runs start synchronously on the UI thread, so the form exists and its handler is
        ' attached before the wait begins.
        UiControl().Invoke(New Action(Sub()
                                          Try
                                              Dim frm = start()
                                              AddHandler frm.FormClosed, Sub() closed.Set()
                                              ' A form that closed during start has already raised
                                              ' FormClosed, so the event is set here to avoid
                                              ' waiting the full minute.
                                              If frm.IsDisposed Then closed.Set()
                                          Catch ex As Exception
                                              ' The exception is kept and thrown on the test
                                              ' thread after the wait, which makes assertions
                                              ' inside start fail the test.
                                              failure = ex
                                              closed.Set()
                                          End Try
                                      End Sub))
        Assert.True(closed.WaitOne(TimeSpan.FromSeconds(60)), "the form did not close")
        If failure IsNot Nothing Then Throw failure
    End Sub
End Module
