Imports System.Reflection
Imports Outlook = Microsoft.Office.Interop.Outlook
Imports Olk = Microsoft.Office.Interop.Outlook
Imports PrivoRio

''' <summary>
''' Filing mail through EmailHandler and the mail forms, with the SQL Server provider
''' against a CRM database stand-in of its own (CrmDatabaseFixture, so no other test's rows move)
''' and the Outlook stand-in over a store in a temporary folder.
''' </summary>
<Collection("CrmDatabase")>
Public Class MailTests
    Implements IDisposable

    Private ReadOnly m_Dir As String
    Private ReadOnly m_Db As CrmDatabaseFixture
    Private ReadOnly m_App As Outlook.Application
    Private ReadOnly m_EmpID As Long
    Private ReadOnly m_Ann As Long
    Private ReadOnly m_AnnAddress As String
    Private ReadOnly m_Phone As String
    Private ReadOnly m_CurrentDirectory As String = Directory.GetCurrentDirectory()

    ' The add-in's Shared settings these tests set, given back afterwards (a later test may start the add-in).
    Private Shared ReadOnly s_Settings As String() = {"s_ConnectionString", "s_EmpID", "s_EmailHandling", "s_TokenName", "s_TokenText",
        "s_TokenLookFor", "s_TokenPlainText", "s_FolderWatcherName", "s_FolderLastTS", "s_SaveClientDocPath",
        "s_SaveEmailMessageStorePath", "s_CanDeleteActions", "s_IOutlookDataProvider"}
    Private ReadOnly m_Settings As New Dictionary(Of String, Object)

    Public Sub New()
        Dim db As New CrmDatabaseFixture
        m_Db = db
        For Each name In s_Settings
            m_Settings(name) = GetType(AddinModule).GetField(name).GetValue(Nothing)
        Next
        m_Dir = Path.Combine(Path.GetTempPath(), "PrivoRioMail" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(m_Dir)
        m_EmpID = db.Insert("insert into tblEmployees (FirstName, LastName, EmailAddress) values ('Eve', 'Lee', 'eve@firm.example')")
        m_AnnAddress = "ann" & m_EmpID & "@smith.example"
        m_Phone = (5550000000L + m_EmpID).ToString
        m_Ann = db.Insert("insert into tblClients (EmpID, FirstName, LastName, Email1Address, BusinessTelephoneNumber) values (@EmpID, 'Ann', 'Smith', @Address, @Phone)",
                          "@EmpID", m_EmpID, "@Address", m_AnnAddress, "@Phone", m_Phone)
        m_App = New Outlook.Application(Path.Combine(m_Dir, "store"), "Eve Lee", "eve@firm.example")

        ' What the add-in holds after its start and Configuration.xml (SupportID 42).
        Dim adx As New AddinExpress.MSO.ADXAddinModule()
        AddinModule.s_ConnectionString = db.ConnectionString
        AddinModule.s_EmpID = m_EmpID
        AddinModule.s_EmailHandling = "ON"
        AddinModule.s_TokenName = "JX42ID"
        AddinModule.s_TokenText = "<br><hr><font face=""Arial"" size=""1"" color=""#CCCCCC"">(JX42ID: [xxx])</font>"
        AddinModule.s_TokenLookFor = "(JX42ID: ["
        AddinModule.s_TokenPlainText = "(JX42ID: [xxx])"
        AddinModule.s_FolderWatcherName = m_Dir & "\watch\"
        AddinModule.s_FolderLastTS = m_Dir & "\watch\"
        AddinModule.s_SaveClientDocPath = m_Dir & "\docs"
        AddinModule.s_SaveEmailMessageStorePath = ""
        AddinModule.s_CanDeleteActions = False ' no question about deleting an emptied action
        Directory.CreateDirectory(Path.Combine(m_Dir, "watch"))
        AddinModule.s_IOutlookDataProvider = New IxreniaDataProvider()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each setting In m_Settings
            GetType(AddinModule).GetField(setting.Key).SetValue(Nothing, setting.Value)
        Next
        Directory.SetCurrentDirectory(m_CurrentDirectory)
        m_Db.Dispose()
        Try
            Directory.Delete(m_Dir, True)
        Catch ex As IOException
        End Try
    End Sub

#Region "Helpers"
    Private Function Sql(text As String) As DataTable
        Return m_Db.Sql(text, "@EmpID", m_EmpID, "@Ann", m_Ann, "@AnnAddress", m_AnnAddress)
    End Function

    Private Function Scalar(text As String) As Object
        Dim t = Sql(text)
        If t Is Nothing OrElse t.Rows.Count = 0 Then Return Nothing
        Return t.Rows(0)(0)
    End Function

    Private Function Deliver(fromAddress As String, subject As String, Optional body As String = "Hello", Optional attachment As String = Nothing) As Outlook.MailItem
        Dim files = If(attachment Is Nothing, Nothing, {attachment})
        Return m_App.DeliverMail("Sender", fromAddress, "eve@firm.example", subject, body, "<html><body>" & body & "</body></html>", files)
    End Function

    Private Sub FileIncoming(mail As Outlook.MailItem, Optional fromWho As String = "EVENT", Optional clientID As Long = 0)
        Dim handler As New EmailHandler(InboxStore, "IN", "Inbox", clientID)
        If clientID > 0 Then handler.OverRideRouting = True
        handler.HandleThisEmail(mail, fromWho, True)
    End Sub

    Private ReadOnly Property InboxStore As String
        Get
            Return m_App.Session.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderInbox).StoreID
        End Get
    End Property

    Private Function Prop(mail As Outlook._MailItem, name As String) As Object
        Dim p = mail.UserProperties.Item(name)
        Return If(p Is Nothing, Nothing, p.Value)
    End Function

    Private Function FiledRow(entryID As String) As DataRow
        Dim t = Sql("select * from tblClientActionsEmails where EntryID = '" & entryID & "'")
        Return If(t Is Nothing OrElse t.Rows.Count = 0, Nothing, t.Rows(0))
    End Function

    Private Shared Function CallPrivate(target As Object, name As String, ParamArray args As Object()) As Object
        Return target.GetType().GetMethod(name, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(target, args)
    End Function
#End Region

#Region "One test per job"
    ' A mail to a client gets the client's new action token in its body when it is sent.
    <Fact>
    Public Sub SendingStampsTheActionToken()
        Dim mail = CType(m_App.CreateItem(Outlook.OlItemType.olMailItem), Outlook.MailItem)
        mail.Recipients.Add(m_AnnAddress)
        mail.Subject = "Your tax return"
        mail.HTMLBody = "<html><body>Please sign.</body></html>"
        Assert.True(New EmailHandler().PrepOutlookSendingEmail(mail))
        Dim action = CLng(Scalar("select max(ClientActionID) from tblClientActions where ClientID = @Ann"))
        Assert.Contains("(JX42ID: [" & action & "])</font></body>", mail.HTMLBody)
    End Sub

    ' An incoming mail from a client is filed: row, user properties, body token, .msg copy
    ' and the attachment saved under the client's folder and registered.
    <Fact>
    Public Sub IncomingMailIsFiledWithItsCopyAndAttachment()
        Dim attachment = Path.Combine(m_Dir, "report.txt")
        File.WriteAllText(attachment, "figures")
        Dim mail = Deliver(m_AnnAddress, "Figures", attachment:=attachment)
        FileIncoming(mail)

        Dim row = FiledRow(mail.EntryID)
        Assert.NotNull(row)
        Assert.Equal(m_Ann, CLng(row("ClientID")))
        Dim emailID = CLng(row("EmailID")), action = CLng(row("ClientActionID"))
        Assert.Equal(action, CLng(Prop(mail, "JX42ID")))
        Assert.Equal(emailID, CLng(Prop(mail, "JXEmailID")))
        Assert.Contains("(JX42ID: [" & action & "])", mail.HTMLBody)
        Assert.True(File.Exists(Path.Combine(m_Dir, "watch", "EmailTempFolder", emailID & ".msg")))
        Dim saved = Path.Combine(m_Dir, "docs", "Clients", m_Ann.ToString, "Attachments", emailID & "-report.txt")
        Assert.Equal("figures", File.ReadAllText(saved))
        Assert.Equal(1, CInt(Scalar("select count(*) from tblClientActionsEmailAttachments where EmailID = " & emailID)))
        Assert.True(Directory.Exists(Path.Combine(m_Dir, "docs", "Clients", m_Ann.ToString, "Correspondence")))
    End Sub

    ' A sent mail carrying its token is filed to that action, and its body is not changed.
    <Fact>
    Public Sub SentMailIsFiledToItsToken()
        Dim mail = CType(m_App.CreateItem(Outlook.OlItemType.olMailItem), Outlook.MailItem)
        mail.Recipients.Add(m_AnnAddress)
        mail.Subject = "Meeting"
        mail.HTMLBody = "<html><body>See you.</body></html>"
        Call New EmailHandler().PrepOutlookSendingEmail(mail)
        mail.Send()
        Dim sent = CType(m_App.Session.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderSentMail).Items.Item(1), Outlook.MailItem)
        Dim body = sent.HTMLBody
        Dim handler As New EmailHandler(m_App.Session.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderSentMail).StoreID, "OUT", "SentItems", 0)
        handler.HandleThisEmail(sent, "EVENT", True)

        Dim row = FiledRow(sent.EntryID)
        Dim action = CLng(Scalar("select max(ClientActionID) from tblClientActions where ClientID = @Ann"))
        Assert.Equal(action, CLng(row("ClientActionID")))
        Assert.Equal("SentItems", row("InFolder"))
        Assert.Equal("eve@firm.example", row("FromAddress"))
        Assert.Equal(action, CLng(Prop(sent, "JX42ID")))
        Assert.Equal(body, sent.HTMLBody)
    End Sub

    ' The selected mail of an unknown sender files by hand to the client chosen in frmManual.
    <Fact>
    Public Sub SelectedMailFilesToTheChosenClient()
        Dim mail = Deliver("bob@nowhere.example", "Question")
        FileIncoming(mail, "BUTTON")
        Assert.Null(FiledRow(mail.EntryID))

        FileIncoming(mail, "BUTTON", m_Ann)
        Dim row = FiledRow(mail.EntryID)
        Assert.Equal(m_Ann, CLng(row("ClientID")))
        Assert.Equal(m_Ann, CLng(Prop(mail, "ClientID")))
    End Sub

    ' frmMoveEmails moves a filed mail to another existing action and re-files it there.
    <Fact>
    Public Sub ManageEmailsMovesMailToAnExistingAction()
        Dim first = Deliver(m_AnnAddress, "First")
        FileIncoming(first)
        Dim second = Deliver(m_AnnAddress, "Second")
        FileIncoming(second)
        Dim fromAction = CLng(Prop(first, "JX42ID")), toAction = CLng(Prop(second, "JX42ID"))
        Assert.NotEqual(fromAction, toAction)

        Using frm As New frmMoveEmails
            frm.olApp = m_App
            frm.m_ActionID = fromAction
            frm.m_EmailID = CLng(Prop(first, "JXEmailID"))
            frm.LoadGrid()
            Dim grid = CType(frm.ugEmails.DataSource, DataTable)
            grid.Rows(0)("Select") = True
            frm.rbMoveToExisting.Checked = True
            frm.txtActionID.Text = toAction.ToString
            CallPrivate(frm, "HandleTheMove", "EXISTING")
        End Using

        Assert.Equal(toAction, CLng(FiledRow(first.EntryID)("ClientActionID")))
        Assert.Equal(toAction, CLng(Prop(first, "JX42ID")))
        Assert.Equal(1, CInt(Scalar("select count(*) from tblClientActionsEmails where EntryID = '" & first.EntryID & "'")))
    End Sub

    ' The routing-rules list shows the rules, and the edit dialog refuses a domain rule that
    ' clashes with an address rule of the same domain.
    <Fact>
    Public Sub RoutingRulesListAndEditCheck()
        Sql("insert into tblOutlookEmailRouter (EmpID, RouteToClientID, RouteType, EmailAddress) values (@EmpID, @Ann, 'RouteByAddress', 'bob@smith.example')")
        Using list As New frmJxRoutes
            CallPrivate(list, "frmJxRoutes_Load", list, EventArgs.Empty)
            Assert.Equal(1, list.ugClients.Rows.Count)
            Assert.Equal("You Have 1 Active Ixrenia Routing Rules", list.ugClients.Text)

            Using edit As New frmJXRoutes_Edit
                edit.RouteID = 0
                edit.RouteType = "RouteByDomain"
                edit.RouteToClientID = m_Ann
                edit.CurrentRoutes = CType(list.ugClients.DataSource, DataTable)
                CallPrivate(edit, "LoadSetup")
                edit.txtRouteByText.Text = "smith.example"
                Assert.False(CBool(CallPrivate(edit, "IsValid")))
                edit.txtRouteByText.Text = "@smith.example"
                Assert.False(CBool(CallPrivate(edit, "IsValid")))
                edit.txtRouteByText.Text = "@other.example"
                Assert.True(CBool(CallPrivate(edit, "IsValid")))
            End Using
        End Using
    End Sub

    ' With the database unreachable the mail goes to Que.csv; the replay files it and
    ' removes the queue.
    <Fact>
    Public Sub OfflineMailIsQueuedAndReplayed()
        Dim mail = Deliver(m_AnnAddress, "Offline")
        AddinModule.s_ConnectionString = "Data Source=127.0.0.1,1;Initial Catalog=CRM;User ID=crm;Password=crm;Encrypt=False;Connect Timeout=2"
        FileIncoming(mail)
        Dim que = Path.Combine(m_Dir, "watch", "Que.csv")
        Assert.Equal("Inbox,IN,0," & mail.EntryID & "," & InboxStore, File.ReadAllText(que).Trim())
        Assert.Null(FiledRow(mail.EntryID))

        AddinModule.s_ConnectionString = m_Db.ConnectionString
        Call New EmailHandler("", "", "", 0).ReadEmailFromQue(m_App)
        Assert.Equal(m_Ann, CLng(FiledRow(mail.EntryID)("ClientID")))
        Assert.False(File.Exists(que))
    End Sub

    ' An Exchange sender is turned into its SMTP address from the look-up cache, and a miss
    ' is added to the cache.
    <Fact>
    Public Sub ExchangeSenderResolvesThroughTheCache()
        Sql("insert into tblOutlookSMTPLookup (ExchangeAddress, SMTPAddress) values ('/o=Firm/ou=Admin/cn=Recipients/cn=ann" & m_EmpID & "', @AnnAddress)")
        Dim mail = Deliver("/o=Firm/ou=Admin/cn=Recipients/cn=ann" & m_EmpID & "", "Exchange")
        FileIncoming(mail)
        Dim row = FiledRow(mail.EntryID)
        Assert.Equal(m_AnnAddress, row("FromAddress"))
        Assert.Equal(m_Ann, CLng(row("ClientID")))

        Dim other = CType(m_App.CreateItem(Outlook.OlItemType.olMailItem), Outlook.MailItem)
        Dim entry = other.Recipients.Add("/o=Firm/ou=Admin/cn=Recipients/cn=zed" & m_EmpID & "").AddressEntry
        Assert.Equal(entry.Address, New EmailHandler().SMTPAddress(entry))
        Assert.Equal(1, CInt(Scalar("select count(*) from tblOutlookSMTPLookup where ExchangeAddress = '/o=Firm/ou=Admin/cn=Recipients/cn=zed" & m_EmpID & "'")))
    End Sub

    ' A mail from an Exchange user of the Global Address List (added to store.xml, then
    ' Outlook started) is filed to the client with the user's SMTP address, which is then cached.
    <Fact>
    Public Sub ExchangeUserOfTheAddressListIsFiledBySmtpAddressAndCached()
        Dim exchange = "/o=Firm/ou=Admin/cn=Recipients/cn=ann" & m_EmpID
        Dim xml = File.ReadAllText(Path.Combine(m_Dir, "store", "store.xml"))
        Dim user = "<ExchangeUser Name=""Ann Smith"" Address=""" & exchange & """ SmtpAddress=""" & m_AnnAddress & """ />"
        Directory.CreateDirectory(Path.Combine(m_Dir, "gal"))
        File.WriteAllText(Path.Combine(m_Dir, "gal", "store.xml"), xml.Insert(xml.IndexOf("<Folder "), user))
        Dim mail = New Outlook.Application(Path.Combine(m_Dir, "gal")).DeliverMail("Ann Smith", m_AnnAddress, "eve@firm.example", "From the firm", "Hello")
        FileIncoming(mail)
        Dim row = FiledRow(mail.EntryID)
        Assert.Equal(m_AnnAddress, row("FromAddress"))
        Assert.Equal(m_Ann, CLng(row("ClientID")))
        Assert.Equal(m_AnnAddress, Scalar("select SMTPAddress from tblOutlookSMTPLookup where ExchangeAddress = '" & exchange & "'"))
    End Sub
#End Region

#Region "Rules and error paths"
    ' A blocked sender is not filed, and the pane's address says why.
    <Fact>
    Public Sub BlockedSenderIsNotFiled()
        Sql("insert into tblOutlookEmailRouter (EmpID, RouteType, EmailAddress) values (@EmpID, 'BlockAddress', @AnnAddress)")
        Dim mail = Deliver(m_AnnAddress, "Offer")
        Dim handler As New EmailHandler(InboxStore, "IN", "Inbox", 0)
        handler.HandleThisEmail(mail, "EVENT", True)
        Assert.Null(FiledRow(mail.EntryID))
        Assert.EndsWith("(Address Blocked)", handler.ThisEmailAddress)
        Assert.Null(Prop(mail, "JX42ID"))
    End Sub

    ' A BlockCC rule stops only a mail that has its address in Cc; a filed mail keeps its Cc.
    <Fact>
    Public Sub BlockedCcStopsOnlyTheMailThatHasIt()
        Sql("insert into tblOutlookEmailRouter (EmpID, RouteType, EmailAddress) values (@EmpID, 'BlockCC', 'cy@other.example')")
        Dim blocked = m_App.DeliverMail("Ann", m_AnnAddress, "eve@firm.example; bo@firm.example", "Copied", "Hi", Nothing, Nothing, "cy@other.example")
        Dim handler As New EmailHandler(InboxStore, "IN", "Inbox", 0)
        handler.HandleThisEmail(blocked, "EVENT", True)
        Assert.Null(FiledRow(blocked.EntryID))
        Assert.EndsWith("(CC Address Blocked)", handler.ThisEmailAddress)
        Dim filed = m_App.DeliverMail("Ann", m_AnnAddress, "eve@firm.example; bo@firm.example", "Copied", "Hi", Nothing, Nothing, "di@other.example")
        FileIncoming(filed)
        Assert.Equal("eve@firm.example", FiledRow(filed.EntryID)("ToAddress"))
        Assert.Equal("di@other.example", FiledRow(filed.EntryID)("CC"))
    End Sub

    ' A phone rule routes a mail whose subject carries the client's phone number after the word.
    <Fact>
    Public Sub PhoneRuleRoutesByTheNumberInTheSubject()
        Sql("insert into tblOutlookEmailRouter (EmpID, RouteType, EmailAddress, LastWordBeforePhone) values (@EmpID, 'RoutePhone', 'calls@phone.example', 'from')")
        Dim mail = Deliver("calls@phone.example", "Voicemail from " & m_Phone.Insert(6, "-").Insert(3, "-") & "")
        FileIncoming(mail)
        Assert.Equal(m_Ann, CLng(FiledRow(mail.EntryID)("ClientID")))
    End Sub

    ' One handler replaying several queued mails must not give a later mail the client that a
    ' routing rule gave an earlier one.
    <Fact>
    Public Sub QueueReplayDoesNotCarryARoutedClientOn()
        Sql("insert into tblOutlookEmailRouter (EmpID, RouteToClientID, RouteType, EmailAddress) values (@EmpID, @Ann, 'RouteByAddress', 'bob@nowhere.example')")
        Dim routed = Deliver("bob@nowhere.example", "Routed")
        Dim stranger = Deliver("carl@nowhere.example", "Stranger")
        File.WriteAllLines(Path.Combine(m_Dir, "watch", "Que.csv"),
                           {"Inbox,IN,0," & routed.EntryID & "," & InboxStore,
                            "Inbox,IN,0," & stranger.EntryID & "," & InboxStore})
        Call New EmailHandler("", "", "", 0).ReadEmailFromQue(m_App)
        Assert.Equal(m_Ann, CLng(FiledRow(routed.EntryID)("ClientID")))
        Assert.Null(FiledRow(stranger.EntryID))
    End Sub

    ' A mail filed earlier is not filed again by the automatic scan.
    <Fact>
    Public Sub FiledMailIsNotFiledTwice()
        Dim mail = Deliver(m_AnnAddress, "Once")
        FileIncoming(mail)
        FileIncoming(mail)
        Assert.Equal(1, CInt(Scalar("select count(*) from tblClientActionsEmails where EntryID = '" & mail.EntryID & "'")))
        Assert.Equal(1, CInt(Scalar("select count(*) from tblClientActions where ClientID = @Ann")))
    End Sub

    ' The sent-items "last processed" marker is seeded with the time given, not the 1899 marker.
    <Fact>
    Public Sub SentMarkerTakesTheTimeGiven()
        Dim stamp = New DateTime(2026, 3, 4, 10, 30, 0)
        Call New EmailHandler("", "OUT", "SentItems", 0).ManualReadUpdateLastProcessed(stamp, "1234")
        Dim line = File.ReadAllText(Path.Combine(m_Dir, "watch", "TSLastProcessedSent.csv")).Trim()
        Assert.Equal(stamp, CDate(line.Split(","c)(0)))
    End Sub
#End Region
End Class

''' <summary>
''' The mail jobs from the add-in's start (AddinFixture): Configuration.xml from the CRM, then Outlook's
''' own events (NewMailEx, ItemSend) set off the filing, with the SQL Server provider.
''' </summary>
<Collection("CrmDatabase")>
Public Class MailFromStartTests
    Implements IDisposable

    Private ReadOnly Db As New CrmDatabaseFixture
    ' Each test's own employee (the add-in is told it by Configuration.xml) and client Kim Park.
    Private ReadOnly m_EmpID As Long
    Private ReadOnly m_Address As String
    Private ReadOnly m_Kim As Long

    Public Sub New()
        AddinFixture.ClearWatchedFolder()
        m_EmpID = Db.Insert("insert into tblEmployees (FirstName, LastName) values ('Eve', 'Lee')")
        m_Address = "kim" & m_EmpID & "@client.example"
        m_Kim = Db.Insert("insert into tblClients (EmpID, FirstName, LastName, Email1Address) values (@EmpID, 'Kim', 'Park', @Address)", "@EmpID", m_EmpID, "@Address", m_Address)
    End Sub

    Private Function Filed(mail As Olk.MailItem) As DataTable
        Return Db.Sql("select * from tblClientActionsEmails where EntryID = @E", "@E", mail.EntryID)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Db.Dispose()
    End Sub

    <Fact>
    Public Sub NewMailAndSentMailAreFiledByTheRunningAddin()
        Using f As New AddinFixture
            f.Start()
            AddinFixture.WriteConfiguration("ConnectionString", Db.ConnectionString, "EmpID", m_EmpID.ToString, "EmailHandling", "ON",
                                            "SupportID", "42", "IPCChannelName", "privorio-mail-" & m_EmpID, "IxreniaPath", "/nowhere/crm.exe",
                                            "ClientDocPath", Path.Combine(f.StoreFolder, "docs"))
            Assert.True(f.PumpUntil(Function() AddinModule.s_EmpID = m_EmpID), "Configuration.xml was not loaded")
            ' Handling switched on: Timer1's two ticks read what came while Outlook was closed and end the start.
            f.Addin.Timer1.Interval = 50
            Assert.True(f.PumpUntil(Function() AddinModule.s_InitIsComplete AndAlso Not f.Addin.Timer1.Enabled), "the start did not complete")

            ' A mail arrives; NewMailEx arms the batch timer, the worker files it.
            Dim received = f.App.DeliverMail("Kim Park", m_Address, "eve@firm.example", "Papers", "Attached.")
            f.Addin.TimerOutlookNewEmailEvent.Interval = 50
            Assert.True(f.PumpUntil(Function() Filed(received).Rows.Count = 1), "the new mail was not filed")
            Assert.Equal(m_Kim, CLng(Filed(received).Rows(0)("ClientID")))

            ' A mail sent to the client gets its token on ItemSend and is filed from Sent Items.
            Dim mail = CType(f.App.CreateItem(Olk.OlItemType.olMailItem), Olk.MailItem)
            mail.Recipients.Add(m_Address)
            mail.Subject = "Reply"
            mail.HTMLBody = "<html><body>Thanks.</body></html>"
            mail.Send()
            Assert.Contains("(JX42ID: [", mail.HTMLBody)
            f.Addin.SentItemsTimer.Interval = 50
            f.Addin.TimerOutlookSentItemsEvent.Interval = 50
            Assert.True(f.PumpUntil(Function() Filed(mail).Rows.Count = 1), "the sent mail was not filed")
            Assert.Equal("SentItems", Filed(mail).Rows(0)("InFolder"))
        End Using
    End Sub

    ''' <summary>The add-in started with the CRM's Configuration.xml (handling off) and the explorer's pane.</summary>
    Private Function StartWithPane(f As AddinFixture) As ADXOlForm1
        f.Start()
        AddinFixture.WriteConfiguration("ConnectionString", Db.ConnectionString, "EmpID", m_EmpID.ToString, "EmailHandling", "OFF",
                                        "SupportID", "42", "IPCChannelName", "privorio-pane-" & m_EmpID, "IxreniaPath", "/nowhere/crm.exe")
        Assert.True(f.PumpUntil(Function() AddinModule.s_EmpID = m_EmpID), "Configuration.xml was not loaded")
        f.Addin.AdxOlFormsManager1.ShowForms(f.App.ActiveExplorer(), False, Olk.OlItemType.olMailItem, New Windows.Forms.Panel, New Windows.Forms.Panel)
        Return CType(f.Addin.AdxOlFormsCollectionItem3.FormInstances(0), ADXOlForm1)
    End Function

    ''' <summary>Selects the mail and files it with the pane's File button.</summary>
    Private Sub FileByHand(f As AddinFixture, pane As ADXOlForm1, mail As Olk.MailItem)
        f.App.ActiveExplorer().SetSelection({mail})
        pane.cmdFile.PerformClick()
        Assert.True(f.PumpUntil(Function() Filed(mail).Rows.Count = 1), "the mail was not filed")
    End Sub

    ' One selected mail filed by hand with the pane's File button leaves no progress text.
    <Fact>
    Public Sub OneMailFiledByHandLeavesNoProgressText()
        Using f As New AddinFixture
            Dim pane = StartWithPane(f)
            FileByHand(f, pane, f.App.DeliverMail("Kim Park", m_Address, "eve@firm.example", "By hand", "File me."))
            Assert.Equal("", pane.lblProgress.Text)
        End Using
    End Sub

    ' The pane's New Action button takes the selected mail off an action holding two mails to a
    ' new action of the same client; the other mail stays, and a scan does not file the moved mail again.
    <Fact>
    Public Sub MoveToNewActionTakesTheMailOffItsSharedAction()
        Using f As New AddinFixture
            Dim pane = StartWithPane(f)
            Dim first = f.App.DeliverMail("Kim Park", m_Address, "eve@firm.example", "First", "One.")
            FileByHand(f, pane, first)
            Dim action = CLng(Filed(first).Rows(0)("ClientActionID"))
            Dim second = f.App.DeliverMail("Kim Park", m_Address, "eve@firm.example", "Second", "Two. (JX42ID: [" & action & "])")
            FileByHand(f, pane, second)
            Assert.Equal(action, CLng(Filed(second).Rows(0)("ClientActionID")))

            f.AnswerMessageBoxes(Windows.Forms.DialogResult.Yes)
            f.App.ActiveExplorer().SetSelection({second})
            pane.cmdNewAction.PerformClick()
            Assert.True(f.PumpUntil(Function() Filed(second).Rows.Count = 1 AndAlso CLng(Filed(second).Rows(0)("ClientActionID")) <> action), "the mail was not moved")
            Dim moved = Filed(second).Rows(0)
            Assert.Equal(m_Kim, CLng(moved("ClientID")))
            Assert.Equal(action, CLng(Filed(first).Rows(0)("ClientActionID")))

            Dim scan As New EmailHandler(f.Folder(Olk.OlDefaultFolders.olFolderInbox).StoreID, "IN", "Inbox", 0)
            scan.HandleThisEmail(second, "EVENT", True)
            Dim again = Filed(second)
            Assert.Equal(1, again.Rows.Count)
            Assert.Equal(moved("EmailID"), again.Rows(0)("EmailID"))
        End Using
    End Sub
End Class
