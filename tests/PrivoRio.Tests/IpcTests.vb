Imports System.Windows.Forms
Imports PrivoRio
Imports Olk = Microsoft.Office.Interop.Outlook

' The desktop CRM's commands: sent through the CRM stand-in's client (CrmProgram.Program) to the
' add-in's IPC server (Server.StartServer, ImplementationClass.HandleXML, message 1,
' HandleIPCCommand), with the add-in started in the host stand-in and configured by a
' Configuration.xml that names the CRM program (the stand-in's exe, which records the arguments it
' is started with) and the CRM database stand-in.
<Collection("CrmDatabase")>
Public Class IpcTests
    Implements IDisposable

    Private Shared ReadOnly Channel As String = "privorio-ipc-" & Process.GetCurrentProcess().Id
    Private Const EmpID As Long = 5
    Private ReadOnly Db As CrmDatabaseFixture
    Private ReadOnly F As AddinFixture
    ''' <summary>
    ''' A new log file for each test instance. The constructor passes its path to the started CRM
    ''' program in PRIVORIO_CRM_LOG, CrmArguments reads argument lines back from it, and Dispose
    ''' deletes it.
    ''' </summary>
    Private ReadOnly CrmLog As String = Path.Combine(Path.GetTempPath(), "crm-args-" & Guid.NewGuid().ToString("N") & ".log")

    ''' <summary>
    ''' xUnit builds a new instance for each test, so every test starts its own add-in against the
    ''' one shared CRM database. The steps run in order: set the log variable, clear the folder,
    ''' write the configuration, then start. The assertion at the end checks that Start read the
    ''' configuration written just before it.
    ''' </summary>
    Public Sub New(db As CrmDatabaseFixture)
        Me.Db = db
        ' Set in this process before the add-in starts. A CRM program started from here inherits
        ' the variable and knows where to record its arguments.
        Environment.SetEnvironmentVariable("PRIVORIO_CRM_LOG", CrmLog)
        AddinFixture.ClearWatchedFolder()
        AddinFixture.WriteConfiguration("ConnectionString", db.ConnectionString, "EmpID", CStr(EmpID), "EmailHandling", "OFF",
                                        "SupportID", "42", "IPCChannelName", Channel,
                                        "IxreniaPath", Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "CrmProgram.exe"),
                                        "IxreniaPID", CStr(Process.GetCurrentProcess().Id))
        F = New AddinFixture
        F.Start()
        ' Without this check, a configuration that was not loaded would only show up later, as
        ' sends to a channel nobody serves.
        Assert.Equal(Channel, AddinModule.s_IPCChannelName)
    End Sub

    ''' <summary>
    ''' The add-in is disposed before the log is deleted. Any exception from the delete is
    ''' swallowed, so cleanup never fails a test.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        F.Dispose()
        Try
            File.Delete(CrmLog)
        Catch
        End Try
    End Sub

    ''' <summary>Sends the command as the CRM does and pumps until the add-in has handled message 1.</summary>
    Private Sub Send(command As String, ParamArray nameValues As String())
        ' The flat list alternates name and value: indexes 0, 2, 4 are names and each following
        ' item is the value. With an odd count the last name is dropped. For example, three items
        ' give Length 3, so the loop runs only for i = 0.
        Dim pairs As New List(Of KeyValuePair(Of String, String))
        For i As Integer = 0 To nameValues.Length - 2 Step 2
            pairs.Add(New KeyValuePair(Of String, String)(nameValues(i), nameValues(i + 1)))
        Next
        ' Only messages recorded after this count are searched. A message 1 from an earlier step
        ' cannot satisfy the wait.
        Dim before = F.Messages.Count
        ' The reply text must be "OK" before any pumping starts.
        Assert.Equal("OK", CrmProgram.Program.Send(Channel, CrmProgram.Program.BuildCommand(command, pairs)))
        Assert.True(F.PumpUntil(Function() F.Messages.Skip(before).Contains(ConstantsIPC.WMSendSetMessage)), command & " was not handled")
    End Sub

    ''' <summary>The argument lines the CRM program was started with, waiting for the expected one.</summary>
    Private Function CrmArguments(expected As String) As String()
        ' The CRM program runs as a separate process started by the add-in, so this wait gets a
        ' limit of 20000. A timeout is not asserted here; the caller's Assert.Contains reports it.
        F.PumpUntil(Function() File.Exists(CrmLog) AndAlso File.ReadAllLines(CrmLog).Contains(expected), 20000)
        ' A missing log gives an empty array, so the caller fails on its assertion rather than on
        ' a file exception.
        Return If(File.Exists(CrmLog), File.ReadAllLines(CrmLog), New String() {})
    End Function

    ''' <summary>
    ''' Outlook collections are indexed from 1 to Count. Copying the items into a list lets the
    ''' tests filter them with OfType, Single and Where.
    ''' </summary>
    Private Function Items(kind As Olk.OlDefaultFolders) As List(Of Object)
        Dim result As New List(Of Object)
        Dim list = F.Folder(kind).Items
        For i As Integer = 1 To list.Count
            result.Add(list.Item(i))
        Next
        Return result
    End Function

    ''' <summary>
    ''' Checks the stored string and the first recorded message. It waits for any new message, then
    ''' requires that the XML is kept unchanged and that the first message after the send is
    ''' WMSendSetMessage.
    ''' </summary>
    <Fact>
    Public Sub HandleXmlStoresTheCommandAndSendsMessage1()
        Dim xml = CrmProgram.Program.BuildCommand("ReadQues", New List(Of KeyValuePair(Of String, String)))
        Server.StartServer(Channel)
        Dim before = F.Messages.Count
        Assert.Equal("OK", CrmProgram.Program.Send(Channel, xml))
        Assert.True(F.PumpUntil(Function() F.Messages.Count > before))
        Assert.Equal(xml, AddinModule.s_IPCXMLString)
        Assert.Equal(ConstantsIPC.WMSendSetMessage, F.Messages(before))
    End Sub

    <Fact>
    Public Sub NewEmailSentAtOnceCarriesTokenSignatureAndAttachment()
        Dim attachment = Path.Combine(Path.GetTempPath(), "terms-" & Guid.NewGuid().ToString("N") & ".txt")
        File.WriteAllText(attachment, "terms")
        ' SendAfterCreate "True" makes the add-in send the mail at once, so it is looked up in
        ' Sent Items. The inspector check at the end confirms no compose window was left open.
        ' ClientActionID 123 must come back twice: as the JX42ID user property and as the token
        ' text in the HTML body.
        Send("NewEmail", "To", "client@example.com", "subject", "Your terms", "body", "<p>Please find the terms.</p>",
             "ClientActionID", "123", "SendAfterCreate", "True", "Attachment", attachment)
        Dim mail = Items(Olk.OlDefaultFolders.olFolderSentMail).OfType(Of Olk.MailItem).Single(Function(m) m.Subject = "Your terms")
        Assert.Equal(123, CInt(mail.UserProperties.Item("JX42ID").Value))
        Assert.Contains("<p>Please find the terms.</p>", mail.HTMLBody)
        Assert.Contains("(JX42ID: [123])", mail.HTMLBody)
        ' The supplied body sits inside the mail's body, before the signature.
        Assert.True(mail.HTMLBody.IndexOf("<p>Please") > mail.HTMLBody.ToLower.IndexOf("<body"))
        Assert.True(mail.HTMLBody.IndexOf("<p>Please") < mail.HTMLBody.IndexOf("(JX42ID: [123])"))
        Assert.Equal(1, mail.Attachments.Count)
        Assert.Equal(Path.GetFileName(attachment), mail.Attachments.Item(1).FileName)
        Assert.Equal("client@example.com", mail.Recipients.Item(1).Address)
        Assert.Empty(F.App.Inspectors)
    End Sub

    <Fact>
    Public Sub TextMsgIsSentAtOnceMarkedAsTextMessage()
        ' No SendAfterCreate is given, yet the mail is expected in Sent Items. BodyTextOnly
        ' becomes the plain Body exactly, and the JXTextMsg user property marks the mail as a text
        ' message.
        Send("TextMsg", "To", "5550100@sms.example", "subject", "Reminder", "BodyTextOnly", "Your visit is tomorrow.")
        Dim mail = Items(Olk.OlDefaultFolders.olFolderSentMail).OfType(Of Olk.MailItem).Single(Function(m) m.Subject = "Reminder")
        Assert.NotNull(mail.UserProperties.Item("JXTextMsg"))
        Assert.Equal("Your visit is tomorrow.", mail.Body)
        Assert.Empty(F.App.Inspectors)
    End Sub

    <Fact>
    Public Sub TwoCommandsSentBeforeTheAddinRunsAreBothHandled()
        ' Both commands are sent before any pumping, so the add-in handles neither before the
        ' second one arrives.
        Dim before = F.Messages.Count
        For Each subject In {"First", "Second"}
            Dim pairs As New List(Of KeyValuePair(Of String, String)) From {
                New KeyValuePair(Of String, String)("To", "5550100@sms.example"),
                New KeyValuePair(Of String, String)("subject", subject),
                New KeyValuePair(Of String, String)("BodyTextOnly", "Text")}
            Assert.Equal("OK", CrmProgram.Program.Send(Channel, CrmProgram.Program.BuildCommand("TextMsg", pairs)))
        Next
        ' Exactly two WMSendSetMessage entries after the starting count, one for each command.
        Assert.True(F.PumpUntil(Function() F.Messages.Skip(before).Count(Function(m) m = ConstantsIPC.WMSendSetMessage) = 2))
        Dim sent = Items(Olk.OlDefaultFolders.olFolderSentMail).OfType(Of Olk.MailItem).Select(Function(m) m.Subject).ToList()
        ' Single for each subject requires one mail per command: neither command was lost or sent
        ' twice.
        Assert.Single(sent.Where(Function(s) s = "First"))
        Assert.Single(sent.Where(Function(s) s = "Second"))
    End Sub

    <Fact>
    Public Sub TextMsgToSupportAttachesTheSupportInformation()
        ' Unlike the previous TextMsg, a mail to the support recipient stays open in the active
        ' inspector and is not sent. Its body keeps only the text before the hr tag, and
        ' SupportInfo.htm is attached as the first attachment.
        Send("TextMsg", "To", "support@vendor.example", "subject", "Support request", "BodyTextOnly", "Details here<hr>Version 4.1")
        Dim mail = CType(F.App.ActiveInspector().CurrentItem, Olk.MailItem)
        Assert.Equal("Support request", mail.Subject)
        Assert.Contains("Details here", mail.HTMLBody)
        Assert.DoesNotContain("Version 4.1", mail.HTMLBody)
        Assert.Equal("SupportInfo.htm", mail.Attachments.Item(1).FileName)
        Assert.Empty(Items(Olk.OlDefaultFolders.olFolderSentMail).OfType(Of Olk.MailItem).Where(Function(m) m.Subject = "Support request"))
    End Sub

    <Fact>
    Public Sub GetItemByIDOpensTheMail()
        Dim mail = F.App.DeliverMail("Ann Client", "ann@example.com", "me@example.com", "Question", "Hello")
        ' StoreID comes from the mail's parent folder. The open item is then identified by
        ' comparing EntryIDs.
        Send("GetItemByID", "StoreID", mail.Parent.StoreID, "EntryID", mail.EntryID, "Item", "Mail")
        Assert.Equal(mail.EntryID, CType(F.App.ActiveInspector().CurrentItem, Olk.MailItem).EntryID)
    End Sub

    <Fact>
    Public Sub GetItemByIDOfALostAppointmentResetsItAndAsksTheCrmForANewOne()
        Dim calendar = F.Folder(Olk.OlDefaultFolders.olFolderCalendar)
        ' The calendar row for action 808 points at EntryId 'gone', which no item in the calendar
        ' has.
        Db.Sql("INSERT INTO tblClientActionsOutlookCalendar (ClientActionID, FolderStoreID, FolderEID, EntryId, FolderName) VALUES (808, 's', 'f', 'gone', 'Calendar')")
        ' Answers the add-in's question with Yes and collects the texts of the questions asked.
        Dim asked = F.AnswerMessageBoxes(DialogResult.Yes)
        Send("GetItemByID", "StoreID", calendar.StoreID, "EntryID", "gone", "FolderEID", calendar.EntryID,
             "Item", "Appointment", "ActionID", "808")
        Assert.Contains(asked, Function(t) t.Contains("Client ActionID 808"))
        ' The reset deletes every row of the action.
        Assert.Equal(0L, CLng(Db.Sql("SELECT COUNT(*) FROM tblClientActionsOutlookCalendar WHERE ClientActionID = 808").Rows(0)(0)))
        ' The CRM program must be started with MAKEAPPT:808, asking it for a new appointment.
        Assert.Contains("MAKEAPPT:808", CrmArguments("MAKEAPPT:808"))
    End Sub

    <Fact>
    Public Sub MakeApptCreatesTheAppointmentAndRecordsIt()
        Dim calendar = F.Folder(Olk.OlDefaultFolders.olFolderCalendar)
        ' Due is three days ahead at 09:00. It is sent in the sortable "s" format.
        Dim due = Date.Today.AddDays(3).AddHours(9)
        Send("MakeAppt", "StoreID", calendar.StoreID, "FolderID", calendar.EntryID, "OLConfigName", "Calendar",
             "Subject", "Closing meeting", "Body", "Bring the papers", "DueDate", due.ToString("s"), "Duration", "1.5",
             "ClientActionID", "555")
        Dim appt = Items(Olk.OlDefaultFolders.olFolderCalendar).OfType(Of Olk.AppointmentItem).Single(Function(a) a.Subject = "Closing meeting")
        Assert.Equal("Bring the papers", appt.Body)
        Assert.Equal(555, CInt(appt.UserProperties.Item("JX42ID").Value))
        ' The start is moved forward from the due time by the gap to the time of day (late in the day, into the next).
        Assert.InRange(appt.Start - due, TimeSpan.Zero, TimeSpan.FromDays(1))
        Assert.Contains(appt.Start.Minute, {0, 30})
        ' Duration "1.5" gives an end 90 minutes after the start.
        Assert.Equal(TimeSpan.FromMinutes(90), appt.End - appt.Start)
        Assert.Equal(appt.EntryID, CType(F.App.ActiveInspector().CurrentItem, Olk.AppointmentItem).EntryID)
        ' Single requires exactly one calendar row for action 555. It must name the folder's store
        ' and entry IDs, the new appointment's EntryID and the OLConfigName.
        Dim row = Db.Sql("SELECT FolderStoreID, FolderEID, EntryId, FolderName FROM tblClientActionsOutlookCalendar WHERE ClientActionID = 555").Rows.Cast(Of DataRow).Single()
        Assert.Equal(calendar.StoreID, row("FolderStoreID"))
        Assert.Equal(calendar.EntryID, row("FolderEID"))
        Assert.Equal(appt.EntryID, row("EntryId"))
        Assert.Equal("Calendar", row("FolderName"))
    End Sub

    <Fact>
    Public Sub BuildFolderTableFillsTheCrmAndTellsTheCrmProgram()
        Dim inbox = F.Folder(Olk.OlDefaultFolders.olFolderInbox)
        ' The empty subfolder added before Clients is the sibling with no subfolders from the
        ' comment below.
        inbox.Folders.Add("A")
        Dim clients = inbox.Folders.Add("Clients")
        Dim bob = clients.Folders.Add("Bob")
        Dim carl = clients.Folders.Add("Carl")
        Send("BuildFolderTable")
        ' Rows are read for EmpID 5, the value given to the add-in in Configuration.xml.
        Dim rows = Db.Sql("SELECT Path, StoreID, FolderID FROM tblOutlookListFolders WHERE EmpID = @EmpID", "@EmpID", EmpID).Rows.Cast(Of DataRow).ToList()
        Dim row = rows.Single(Function(r) CStr(r("FolderID")) = inbox.EntryID)
        Assert.EndsWith("\Inbox", CStr(row("Path")))
        ' Each folder's path is its parent's path and its name, also after a sibling with no subfolders.
        Assert.Equal(row("Path") & "\Clients\Bob", rows.Single(Function(r) CStr(r("FolderID")) = bob.EntryID)("Path"))
        Assert.Equal(row("Path") & "\Clients\Carl", rows.Single(Function(r) CStr(r("FolderID")) = carl.EntryID)("Path"))
        Assert.Equal(inbox.StoreID, row("StoreID"))
        ' The Calendar folder is listed too, so the table is not limited to the Inbox tree.
        Assert.Contains(rows, Function(r) CStr(r("FolderID")) = F.Folder(Olk.OlDefaultFolders.olFolderCalendar).EntryID)
        ' When the table is done, the CRM program is started with the argument OutlookFoldersDone.
        Assert.Contains("OutlookFoldersDone", CrmArguments("OutlookFoldersDone"))
    End Sub

    <Fact>
    Public Sub ServerStartsAgainWhileAClientChannelIsRegistered()
        ' The CRM client's channel is registered in this process by the first Send. The add-in's
        ' quit (KillServer) and its next start (StartServer) must pass over that channel.
        Send("ReadQues")
        ' The quit-and-start order used by the add-in: stop the server, remove the IPC
        ' configuration file, then start on the same channel.
        Server.KillServer()
        Server.KillIPCConfigFile()
        Server.StartServer(Channel)
        Send("ReadQues")
        ' After the restart the watched folder must hold an IPCChannel file, and the second Send
        ' must be handled.
        Assert.True(File.Exists(Path.Combine(AddinFixture.WatchedFolder, "IPCChannel")))
    End Sub
End Class
