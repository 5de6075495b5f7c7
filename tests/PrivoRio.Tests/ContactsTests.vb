Imports System.Threading
Imports System.Windows.Forms
Imports PrivoRio
Imports Outlook = Microsoft.Office.Interop.Outlook

' Contact sync both ways (jobs 28 and 29) with the SQL Server provider, against the CRM database
' stand-in and an Outlook store of the Outlook stand-in: the synced folder's listener
' (OutlookItemsEventsContacts) sends Outlook's changes to the CRM, and the Progress form writes the
' CRM's queued rows into the folder, as HandleIPCCommand "SyncContacts" starts it.
<Collection("CrmDatabase")>
Public Class ContactsTests
    Private Const EmpID As Long = 31
    Private ReadOnly Db As CrmDatabaseFixture
    Private ReadOnly Folder As String
    Private ReadOnly App As Outlook.Application
    Private ReadOnly Contacts As Outlook.MAPIFolder
    Private Shared ReadOnly AddinHost As AddinModule = MakeHost()

    Private Shared Function MakeHost() As AddinModule
        Return New AddinModule
    End Function

    Public Sub New(db As CrmDatabaseFixture)
        Me.Db = db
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
        Dim found = Contacts.Items.Restrict("[ID] = '" & id & "'")
        Return If(found.Count = 0, Nothing, CType(found.Item(1), Outlook.ContactItem))
    End Function

    ''' <summary>Runs the Progress form on a UI thread of its own until it closes itself.</summary>
    Private Sub RunProgress(start As Action(Of Progress))
        Dim failure As Exception = Nothing
        Dim ui As New Thread(Sub()
                                 Try
                                     Dim frm As New Progress
                                     frm.SetInitSync("")
                                     frm.SetFolder(Contacts)
                                     frm.SetOlApp(App)
                                     start(frm)
                                     If Not frm.IsDisposed Then Application.Run(frm)
                                 Catch ex As Exception
                                     failure = ex
                                 End Try
                             End Sub)
        ui.SetApartmentState(ApartmentState.STA)
        ui.Start()
        Assert.True(ui.Join(TimeSpan.FromSeconds(60)), "the Progress form did not close")
        If failure IsNot Nothing Then Throw failure
    End Sub

    <Fact>
    Public Sub AContactAddedInTheSyncedFolderBecomesACrmClientAndCarriesItsID()
        Dim listener As New OutlookItemsEventsContacts(AddinHost)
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

        Dim rows = Db.Sql("SELECT ClientID, EmpID, FirstName, Email1Address, SelectedMailingAddress, Classification FROM tblClients WHERE LastName = 'Okafor-Sync'")
        Assert.Equal(1, rows.Rows.Count)
        Dim r = rows.Rows(0)
        Assert.Equal(EmpID, CLng(r("EmpID")))
        Assert.Equal("nia@okafor.example", r("Email1Address"))
        Assert.Equal("Home", r("SelectedMailingAddress"))
        Assert.Equal("Board, Vip", r("Classification"))
        ' the new ClientID comes back as the procedure's return value and is stamped on the contact
        Assert.Equal(CStr(r("ClientID")), CStr(c.UserProperties.Item("ID").Value))
        Assert.Equal("0", CStr(c.UserProperties.Item("restricted").Value))
        ' the change stamp names the contact, so the next queue read starts after it
        Assert.EndsWith("," & Contacts.EntryID & "," & c.EntryID, File.ReadAllLines(Folder & "ContactQue.csv")(0))
    End Sub

    <Fact>
    Public Sub SyncContactsWritesTheCrmsQueuedRowsIntoTheFolderAndAcknowledgesThem()
        Dim kept = NewContact("Old", "Kept-Sync", "9101")
        NewContact("Gone", "Deleted-Sync", "9102")
        Db.Sql("INSERT INTO tblOutlookContactsSync (ClientID, EmpID, Mode, FirstName, LastName, CompanyName, Email1Address, SelectedMailingAddress, TS) VALUES " &
               "(9101, 31, 'U', 'New', 'Kept-Sync', 'Kept Ltd', 'new@kept.example', 'Business', 5), " &
               "(9102, 31, 'D', 'Gone', 'Deleted-Sync', NULL, NULL, NULL, 6), " &
               "(9103, 31, 'I', 'Fresh', 'Added-Sync', NULL, 'fresh@added.example', NULL, 7)")

        RunProgress(Sub(frm)
                        Assert.Equal(3, CInt(frm.CheckDbForContacts()))
                        frm.SetMode("Default")
                        frm.Show()
                        frm.GooseImport()
                    End Sub)

        Dim updated = FindByID(9101)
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
        Assert.False(CBool(New HandleContacts().HandleContactJX(c, False)))
        Assert.Equal(0, Db.Sql("SELECT ClientID FROM tblClients WHERE LastName = 'Private-Sync'").Rows.Count)
        Assert.Null(c.UserProperties.Item("ID"))
    End Sub

    <Fact>
    Public Sub AContactWithAPendingCrmRowIsNotSentBack()
        Dim c = NewContact("Edited", "Pending-Sync", "9201")
        Db.Sql("INSERT INTO tblClients (ClientID, EmpID, FirstName, LastName) VALUES (9201, 31, 'Crm', 'Pending-Sync')")
        Db.Sql("INSERT INTO tblOutlookContactsSync (ClientID, EmpID, Mode, FirstName, LastName, TS) VALUES (9201, 31, 'U', 'Crm', 'Pending-Sync', 8)")
        Assert.True(CBool(New HandleContacts().HandleContactJX(c, False)))
        Assert.Equal("Crm", Db.Sql("SELECT FirstName FROM tblClients WHERE ClientID = 9201").Rows(0)(0))
        Db.Sql("DELETE FROM tblOutlookContactsSync WHERE ClientID = 9201")
    End Sub

    <Fact>
    Public Sub WithoutAConnectionStringNothingIsSent()
        Dim c = NewContact("No", "Offline-Sync")
        AddinModule.s_ConnectionString = ""
        Assert.False(CBool(New HandleContacts().HandleContactJX(c, False)))
        Assert.Null(c.UserProperties.Item("ID"))
        Assert.Equal(0, Db.Sql("SELECT ClientID FROM tblClients WHERE LastName = 'Offline-Sync'").Rows.Count)
    End Sub
End Class
