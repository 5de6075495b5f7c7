' The cloud provider's jobs: sign-in, options, upload of the saved .msg files, retry of
' missed mail, recovery of mail whose .msg the cloud never got, the calendar. Each test
' goes through the add-in's own code (its dialogs, its window messages, EssentialsDataProvider and
' SQLCompact) against the cloud service stand-in, which CloudServiceFixture starts as its own program.
Imports System.Windows.Forms
Imports CloudService
Imports PrivoRio

''' <summary>
''' The cloud service stand-in on the address the tests' app.config gives the add-in's WCF client,
''' over a new CRM file holding employee 1 and an action template; and the add-in module connected
''' to an Outlook stand-in store, with the cloud provider and its folders in a temporary directory.
''' </summary>
Public Class CloudServiceFixture
    Implements IDisposable

    ''' <summary>
    ''' Temporary folder shared by the whole collection: InQue, crm.db, the service's message folder
    ''' and the Outlook store all live under it. s_FolderCloudSaveName is Root plus "/", so saved
    ''' .msg files sit directly in it.
    ''' </summary>
    Public ReadOnly Root As String
    ''' <summary>
    ''' Ports and paths are handed to the service on its command line. The sign-in test also
    ''' compares UrlBase and the endpoints with what the add-in discovers.
    ''' </summary>
    Public ReadOnly Settings As CloudSettings
    Public ReadOnly App As Microsoft.Office.Interop.Outlook.Application
    Public ReadOnly Addin As AddinModule
    ''' <summary>
    ''' Every writable shared s_ field of AddinModule is recorded before this fixture changes any.
    ''' Dispose writes them back, so later classes find the values they had.
    ''' </summary>
    Private ReadOnly m_Settings As New Dictionary(Of Reflection.FieldInfo, Object)
    Private ReadOnly m_Service As Process
    ''' <summary>
    ''' Opened on the same crm.db file the service uses, so Sql and Insert read and change the
    ''' service's data directly.
    ''' </summary>
    Private ReadOnly m_Store As CrmDatabase.CrmStore

    Public Sub New()
        ' The add-in's shared settings as the other test classes left them, put back in Dispose.
        For Each f In GetType(AddinModule).GetFields(Reflection.BindingFlags.Public Or Reflection.BindingFlags.Static)
            ' IsInitOnly drops ReadOnly fields and IsLiteral drops Const ones, leaving only fields
            ' SetValue can write back.
            If f.Name.StartsWith("s_") AndAlso Not f.IsInitOnly AndAlso Not f.IsLiteral Then m_Settings(f) = f.GetValue(Nothing)
        Next
        Root = Path.Combine(Path.GetTempPath(), "cloud-" & Guid.NewGuid().ToString("N"))
        ' InQue must exist before it becomes the watcher and common folder further down.
        Directory.CreateDirectory(Path.Combine(Root, "InQue"))
        ' Fixed ports; the CRM file and the message folder are new under Root on each run.
        Settings = New CloudSettings With {.HttpPort = 48733, .TcpPort = 48734, .CrmDatabase = Path.Combine(Root, "crm.db"), .MsgFolder = Path.Combine(Root, "cloud")}
        ' The service runs as its own program, as it does beside the add-in.
        Dim psi As New ProcessStartInfo("mono", """" & Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "CloudService.exe") & """ --httpport " & Settings.HttpPort &
                                        " --tcpport " & Settings.TcpPort & " --db """ & Settings.CrmDatabase & """ --msgfolder """ & Settings.MsgFolder & """")
        ' Shell execute has to be off for standard output to be redirected.
        psi.UseShellExecute = False
        psi.RedirectStandardOutput = True
        m_Service = Process.Start(psi)
        ' ReadLine blocks until the service writes its first line, so no test calls it before it
        ' reports ready. If the process dies first, ReadLine gives Nothing and the fixture fails
        ' here.
        Assert.StartsWith("CloudService ready", m_Service.StandardOutput.ReadLine())
        m_Store = New CrmDatabase.CrmStore(Settings.CrmDatabase)
        ' Raises how many HTTP connections to one host may be open at once above the framework's
        ' low default, so concurrent calls from the add-in are not queued on a couple of
        ' connections.
        System.Net.ServicePointManager.DefaultConnectionLimit = 50
        ' Employee 1 is the user every test signs in and files as. Template 5 is the one the
        ' options test selects through CloudData.IdGuid(5).
        Sql("Insert Into tblEmployees (EmpID, FirstName, LastName, EmailAddress) Values (1, 'Pat', 'Lee', 'pat@firm.test')")
        Sql("Insert Into tblQuickTypes (QuickTypeID, QuickTypeName) Values (5, 'Correspondence')")
        App = New Microsoft.Office.Interop.Outlook.Application(Path.Combine(Root, "store"), "Pat Lee", "pat@firm.test")
        Addin = New AddinModule
        Addin.ConnectToHost(App, "Cloud" & Guid.NewGuid().ToString("N"))
        ' The add-in's settings file selects the SQL Server provider: the cloud provider and its
        ' folders are set here as AddinModule.DataProvider and FolderWatcherName set them for it.
        Addin.FolderWatcherName = Path.Combine(Root, "InQue") & "/"
        AddinModule.s_CommonFolder = Path.Combine(Root, "InQue")
        AddinModule.s_FolderCloudSaveName = Root & "/"
        AddinModule.s_IOutlookDataProvider = New EssentialsDataProvider
        ' Initialised only after all folders above are set.
        AddinModule.s_IOutlookDataProvider.InitDataProvider()
    End Sub

    ''' <summary>Runs SQL on the CRM file behind the service; its last result set, or Nothing.</summary>
    Public Function Sql(text As String, ParamArray nameValues As Object()) As DataTable
        ' nameValues alternate parameter name and value, as in Local.
        Return CrmDatabaseFixture.Sql(m_Store, text, nameValues)
    End Function

    Public Function Insert(text As String, ParamArray nameValues As Object()) As Long
        Return CrmDatabaseFixture.Insert(m_Store, text, nameValues)
    End Function

    ''' <summary>
    ''' Disconnecting is wrapped so a failure there still lets the service be killed. WaitForExit
    ''' holds until the process is gone, and the shared settings are restored last.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Try
            Addin.DisconnectFromHost()
        Catch
        End Try
        m_Service.Kill()
        m_Service.WaitForExit()
        For Each kv In m_Settings
            kv.Key.SetValue(Nothing, kv.Value)
        Next
    End Sub
End Class

''' <summary>
''' xUnit makes one CloudServiceFixture for every class in the "CloudService" collection and
''' disposes it after the last test. Service, store and CRM file are therefore shared, and rows one
''' test inserts stay; this is why tests use distinct action numbers, addresses and subjects.
''' </summary>
<CollectionDefinition("CloudService")>
Public Class CloudServiceCollection
    Implements ICollectionFixture(Of CloudServiceFixture)
End Class

<Collection("CloudService")>
Public Class CloudTests
    Private ReadOnly m_Cloud As CloudServiceFixture

    Public Sub New(cloud As CloudServiceFixture)
        m_Cloud = cloud
    End Sub

    ''' <summary>
    ''' DirectCast throws if the active provider is not an EssentialsDataProvider.
    ''' </summary>
    Private ReadOnly Property Provider As EssentialsDataProvider
        Get
            Return DirectCast(AddinModule.DataProvider, EssentialsDataProvider)
        End Get
    End Property

    ''' <summary>Lets the add-in's posted window messages, timers and workers run until done.</summary>
    Private Shared Function Pump(done As Func(Of Boolean), seconds As Integer) As Boolean
        ' Checks done, pumps messages with DoEvents and sleeps 20 ms between checks, until done
        ' holds or the deadline passes. The last call to done is returned, so a condition met
        ' right at the deadline still counts; 30 seconds allow about 1500 rounds.
        Dim until As Date = Date.Now.AddSeconds(seconds)
        Do Until done() OrElse Date.Now > until
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        Loop
        Return done()
    End Function

    ''' <summary>Signs in through the dialog as a person does: both fields, then the OK button. A
    ''' message box the add-in shows meanwhile is closed and fails the test with its text.</summary>
    Private Function SignIn(user As String, password As String) As frmAuthorize
        ' The timer lives only inside the Using block. Any message box it finds is closed and its
        ' text kept for the failure message.
        Dim boxes As New List(Of String)
        Using t As New Timer With {.Interval = 100}
            AddHandler t.Tick, Sub()
                                   For Each box In Application.OpenForms.Cast(Of Form).Where(Function(x) x.GetType().Name = "MessageBoxForm").ToList
                                       Dim text = box.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
                                       ' Falls back to the box's caption when the private text
                                       ' field is absent.
                                       boxes.Add(If(text Is Nothing, box.Text, CStr(text.GetValue(box))))
                                       box.Close()
                                   Next
                               End Sub
            t.Start()
            Dim f As New frmAuthorize
            f.Show()
            f.txtUserName.Text = user
            f.txtPassword.Text = password
            ' The dialog is shown modeless, so PerformClick returns and DoEvents then lets posted
            ' work run before the boxes are checked.
            f.cmdOK.PerformClick()
            Application.DoEvents()
            Assert.True(boxes.Count = 0, String.Join(vbCrLf, boxes))
            ' Returned open or closed, since the empty-field test needs the dialog still open.
            Return f
        End Using
    End Function

    Private Shared Function Local(text As String, ParamArray nameValues As Object()) As DataTable
        Dim pars = AddinModule.DataProvider.GetSqlParameterCollection
        ' Pairs are read two at a time, and the loop stops at Length-2, so a trailing unpaired
        ' name is ignored. With {"@A", 1, "@B", 2}, i takes 0 and then 2.
        For i As Integer = 0 To nameValues.Length - 2 Step 2
            pars.AddWithValue(CStr(nameValues(i)), nameValues(i + 1))
        Next
        ' A new SQLCompact reads the add-in's local cache; Tables(0) is the first result set.
        Return New SQLCompact().GetDataSet(text, pars).Tables(0)
    End Function

    Private Shared Sub LocalExecute(text As String, ParamArray nameValues As Object())
        Dim pars = AddinModule.DataProvider.GetSqlParameterCollection
        For i As Integer = 0 To nameValues.Length - 2 Step 2
            pars.AddWithValue(CStr(nameValues(i)), nameValues(i + 1))
        Next
        ' Call lets a method be invoked on a New expression as a statement.
        Call New SQLCompact().ExecuteSQL(text, pars)
    End Sub

    ''' <summary>The action templates as the add-in reads them at start: the ones sign-in cached from
    ''' the cloud, which tells inbound from sent mail by the template sent with it.</summary>
    Private Shared Sub UseTheCloudsTemplates()
        Dim cache As New SQLCompact
        ' A missing option falls back to the empty GUID as text, the same value the missed-mail
        ' test sets by hand.
        AddinModule.s_EmailHandlingInbox = cache.GetOptionValue("EmailHandlingInbox", Guid.Empty.ToString)
        AddinModule.s_EmailHandlingSent = cache.GetOptionValue("EmailHandlingSent", Guid.Empty.ToString)
    End Sub

    ''' <summary>What the add-in holds for filing mail once the signed-in user's settings are read: the
    ''' user, filing on and the cloud's templates.</summary>
    Private Shared Sub FileAsTheSignedInUser()
        ' EmpID 1 is the employee the fixture inserted.
        AddinModule.s_EmpID = 1
        AddinModule.s_EmailHandling = "ON"
        UseTheCloudsTemplates()
    End Sub

    <Fact>
    Public Sub SignInKeepsTheUserForTheNextStartAndFindsTheCompanyEndpoints()
        Dim f = SignIn("user", "password")
        Assert.Equal(DialogResult.OK, f.DialogResult)
        Assert.True(Provider.IsAuthorized)
        ' Sign-in stores the user's EmpID in the local cache, as text.
        Assert.Equal("1", New SQLCompact().GetOptionValue("EmpID", ""))

        ' Next start: a new provider reads the stored, encrypted sign-in and asks the service where
        ' the company's endpoints are.
        AddinModule.s_WCFEndpoint = ""
        ' The endpoint was cleared just above, so the assertions below show that a fresh provider
        ' found it again from the stored sign-in.
        Dim restarted As New EssentialsDataProvider
        restarted.InitDataProvider()
        Assert.True(restarted.IsAuthorized)
        Assert.Equal(m_Cloud.Settings.UrlBase, AddinModule.s_UrlBase)
        Assert.Equal(m_Cloud.Settings.DataEndpoint, AddinModule.s_WCFEndpoint)
        Assert.Equal(m_Cloud.Settings.DuplexEndpoint, AddinModule.s_WCFDuplexEndpoint)
    End Sub

    <Fact>
    Public Sub AnEmptyFieldIsShownAndTheDialogStays()
        Dim f = SignIn("user", "")
        Try
            ' DialogResult None together with Visible means the dialog did not close; its message
            ' names the empty field.
            Assert.Equal(DialogResult.None, f.DialogResult)
            Assert.True(f.Visible)
            Assert.Contains("password", f.lblMessage.Text)
        Finally
            ' Closed in Finally so the open dialog does not stay in OpenForms for later tests.
            f.Close()
        End Try
    End Sub

    <Fact>
    Public Sub OptionsGoToTheCacheTheCloudAndConfigurationXml()
        SignIn("user", "password")
        ' The options list's values are these GUID strings; this one matches the template the
        ' fixture stored with QuickTypeID 5.
        Dim template As String = CloudData.IdGuid(5).ToString()
        Dim o As New EssentialsOptions
        o.Show()
        o.chkEmailHandling.Checked = True
        o.cboInbox.SelectedValue = template
        o.cmdOK.PerformClick()
        Assert.Equal(DialogResult.OK, o.DialogResult)

        ' The choice must land in three places: the local cache, Configuration.xml under
        ' s_CommonFolder, and the cloud's tblCloudOptions for employee 1. The untouched Sent
        ' option is stored as the empty GUID.
        Dim local As New SQLCompact
        Assert.Equal("ON", local.GetOptionValue("EmailHandling", ""))
        Assert.Equal(template, local.GetOptionValue("EmailHandlingInbox", ""))
        Assert.Equal(Guid.Empty.ToString, local.GetOptionValue("EmailHandlingSent", ""))
        Dim config As New DataSet
        config.ReadXml(Path.Combine(AddinModule.s_CommonFolder, "Configuration.xml"))
        Assert.Equal(template, config.Tables("Configuration").Select("VaribleName = 'EmailHandlingInbox'")(0)("Value"))
        Assert.Equal(template, m_Cloud.Sql("Select OptionValue From tblCloudOptions Where EmpID = 1 And OptionName = 'EmailHandlingInbox'").Rows(0)(0))
    End Sub

    <Fact>
    Public Sub TheUploadLoopSendsASavedMsgAndDeletesIt()
        SignIn("user", "password")
        ' Filed as the cloud files a mail, with empty fields: the uploaded message fills them.
        Dim emailID As Long = m_Cloud.Insert("Insert Into tblClientActionsEmails (ClientActionID, ClientID, EmpID, InFolder, Subject) Values (7, 3, 1, 'Inbox', '')")
        ' The local pending row shares the cloud row's EmailID, action 7 and client 3, and the
        ' saved file is named after the same EmailID.
        LocalExecute("Insert Into tblHandleEmailMoves (EmailID, ActionID, ClientID, EmpID, ReceivedOn, InFolder, Senderemailaddress) Values (@EmailID, 7, 3, 1, @ReceivedOn, 'Inbox', 'client@firm.test')",
                     "@EmailID", emailID, "@ReceivedOn", Date.Now)
        Dim msg As String = AddinModule.s_FolderCloudSaveName & emailID & ".msg"
        m_Cloud.App.DeliverMail("Cy Client", "client@firm.test", "pat@firm.test", "Upload me", "Body").SaveAs(msg)
        ' Read before the upload, because the loop deletes the local file.
        Dim content As Byte() = File.ReadAllBytes(msg)

        ' SendMessage hands the upload-loop message to the add-in. Pump then waits up to 30 s for
        ' the local file to go.
        m_Cloud.Addin.SendMessage(ConstantsIPC.WmSendUploadLoop, IntPtr.Zero, IntPtr.Zero)
        Assert.True(Pump(Function() Not File.Exists(msg), 30), "the uploaded .msg is still in the local folder")

        ' The service must hold the same bytes under the same name, with the blob, subject and
        ' addresses filled from the message. The local pending row must have a userState.
        Assert.Equal(content, File.ReadAllBytes(Path.Combine(m_Cloud.Settings.MsgFolder, emailID & ".msg")))
        Dim filed = m_Cloud.Sql("Select EmailBlob, Subject, FromAddress, ToAddress From tblClientActionsEmails Where EmailID = @ID", "@ID", emailID).Rows(0)
        Assert.False(IsDBNull(filed("EmailBlob")))
        Assert.Equal({"Upload me", "client@firm.test", "pat@firm.test"}, {filed("Subject"), filed("FromAddress"), filed("ToAddress")})
        Assert.False(IsDBNull(Local("Select userState From tblHandleEmailMoves Where EmailID = @EmailID", "@EmailID", emailID).Rows(0)(0)))
    End Sub

    <Fact>
    Public Sub AMsgWithNoPendingRowIsDeletedWithoutUpload()
        SignIn("user", "password")
        ' No pending row exists for EmailID 987654, and the file's content is not a real message.
        Dim msg As String = AddinModule.s_FolderCloudSaveName & "987654.msg"
        File.WriteAllText(msg, "orphan")
        ' Called directly. The file must be deleted, and nothing may reach the service's folder.
        AddinModule.DataProvider.Email_Stream("987654.msg", msg)
        Assert.False(File.Exists(msg))
        Assert.False(File.Exists(Path.Combine(m_Cloud.Settings.MsgFolder, "987654.msg")))
    End Sub

    <Fact>
    Public Sub MissedMailIsFiledAgainAfterTheUploadLoop()
        SignIn("user", "password")
        ' Filing is on with empty-GUID templates. The client's Email1Address is the sender's, so
        ' the retried mail can be matched to that client.
        AddinModule.s_EmailHandling = "ON"
        AddinModule.s_EmailHandlingInbox = Guid.Empty.ToString
        AddinModule.s_EmailHandlingSent = Guid.Empty.ToString
        m_Cloud.Sql("Insert Into tblClients (EmpID, FirstName, LastName, Email1Address) Values (1, 'Ann', 'Retry', 'ann.retry@client.test')")
        Dim mail = m_Cloud.App.DeliverMail("Ann Retry", "ann.retry@client.test", "pat@firm.test", "Missed once", "Please file me.")
        ' A retry row for the delivered mail, marked as an Inbox item.
        LocalExecute("Insert Into tblRehandleEmail (EntryID, IsInboxItem, EmailAddress) Values (@EntryID, 1, 'ann.retry@client.test')", "@EntryID", mail.EntryID)

        m_Cloud.Addin.SendMessage(ConstantsIPC.WmSendUploadLoop, IntPtr.Zero, IntPtr.Zero)
        ' The loop counts as done once the retry table is empty. The mail must then be filed once
        ' in the cloud and once in the local moves table.
        Assert.True(Pump(Function() Local("Select EntryID From tblRehandleEmail").Rows.Count = 0, 30), "the retry row is still there")

        Dim filed = m_Cloud.Sql("Select EmailID, ClientActionID From tblClientActionsEmails Where EntryID = @EntryID", "@EntryID", mail.EntryID)
        Assert.Equal(1, filed.Rows.Count)
        Assert.Equal(1, Local("Select EmailID From tblHandleEmailMoves Where EntryID = @EntryID", "@EntryID", mail.EntryID).Rows.Count)
    End Sub

    <Fact>
    Public Sub FixNullEmailsSavesTheMsgTheCloudLacksAndQueuesItsUpload()
        SignIn("user", "password")
        AddinModule.s_EmpID = 1
        Dim mail = m_Cloud.App.DeliverMail("Bo Null", "bo@client.test", "pat@firm.test", "Never uploaded", "Body")
        ' Three cloud rows: one whose mail is in the Inbox, one whose EntryID names no Outlook
        ' item, and one whose mail was moved into a subfolder of the Inbox.
        Dim emailID As Long = m_Cloud.Insert("Insert Into tblClientActionsEmails (ClientActionID, ClientID, EmpID, InFolder, EntryID, Subject) Values (21, 4, 1, 'Inbox', @EntryID, 'Never uploaded')", "@EntryID", mail.EntryID)
        Dim lostID As Long = m_Cloud.Insert("Insert Into tblClientActionsEmails (ClientActionID, ClientID, EmpID, InFolder, EntryID, Subject) Values (22, 4, 1, 'Inbox', 'no-such-entry', 'Gone')")
        ' A received mail the user filed into a folder of the Inbox is still a received one.
        Dim inbox = m_Cloud.App.GetNamespace("MAPI").GetDefaultFolder(Microsoft.Office.Interop.Outlook.OlDefaultFolders.olFolderInbox)
        ' Move returns the moved item, and its EntryID is the one recorded. The new folder is
        ' "Clients" under the Inbox.
        Dim filed = CType(m_Cloud.App.DeliverMail("Di Filed", "di@client.test", "pat@firm.test", "Filed away", "Body").Move(inbox.Folders.Add("Clients")), Microsoft.Office.Interop.Outlook.MailItem)
        Dim filedID As Long = m_Cloud.Insert("Insert Into tblClientActionsEmails (ClientActionID, ClientID, EmpID, InFolder, EntryID, Subject) Values (24, 4, 1, 'Inbox', @EntryID, 'Filed away')", "@EntryID", filed.EntryID)

        m_Cloud.Addin.SendMessage(ConstantsIPC.WmSendFixNullEmails, IntPtr.Zero, IntPtr.Zero)
        ' The two waits run one after the other, each up to 30 s: first a pending upload row for
        ' the found mail, then an Inbox row for the moved one.
        Assert.True(Pump(Function() Local("Select ActionID From tblHandleEmailMoves Where EmailID = @EmailID", "@EmailID", emailID).Rows.Count = 1, 30), "no pending upload row")
        Assert.True(Pump(Function() Local("Select InFolder From tblHandleEmailMoves Where EmailID = @EmailID And InFolder = 'Inbox'", "@EmailID", filedID).Rows.Count = 1, 30), "the filed mail was not queued as received")

        ' The .msg is either still waiting locally or already uploaded, depending on whether the
        ' upload ran before this check.
        Assert.True(File.Exists(AddinModule.s_FolderCloudSaveName & emailID & ".msg") OrElse
                    File.Exists(Path.Combine(m_Cloud.Settings.MsgFolder, emailID & ".msg")))
        ' The item Outlook no longer has is reported, so the cloud stops asking for it.
        Assert.True(IsDBNull(m_Cloud.Sql("Select EntryID From tblClientActionsEmails Where EmailID = @ID", "@ID", lostID).Rows(0)(0)))
    End Sub

    ' The scan finds the Inbox mail of a pending row whose .msg was lost, saves it again and it is uploaded.
    <Fact>
    Public Sub TheScanSavesAFoundMailsLostMsgForItsUpload()
        SignIn("user", "password")
        ' A cloud row with no blob yet. The delivered mail carries its EmailID in the
        ' s_JXEmailIDName property, and a local pending row exists, but no .msg file is written.
        Dim emailID As Long = m_Cloud.Insert("Insert Into tblClientActionsEmails (ClientActionID, ClientID, EmpID, InFolder, Subject) Values (23, 4, 1, 'Inbox', 'Msg lost')")
        Dim mail = m_Cloud.App.DeliverMail("Lu Lost", "lu@client.test", "pat@firm.test", "Msg lost", "Body")
        mail.UserProperties.Add(AddinModule.s_JXEmailIDName, Microsoft.Office.Interop.Outlook.OlUserPropertyType.olNumber, True).Value = emailID
        mail.Save()
        LocalExecute("Insert Into tblHandleEmailMoves (EmailID, ActionID, ClientID, EmpID, ReceivedOn, InFolder, Senderemailaddress) Values (@EmailID, 23, 4, 1, @ReceivedOn, 'Inbox', 'lu@client.test')",
                     "@EmailID", emailID, "@ReceivedOn", Date.Now)

        ' FixNullEmails ends with the scan, which arms the upload.
        m_Cloud.Addin.SendMessage(ConstantsIPC.WmSendFixNullEmails, IntPtr.Zero, IntPtr.Zero)
        ' Done once the cloud row's EmailBlob is filled; waits up to 30 s.
        Assert.True(Pump(Function() Not IsDBNull(m_Cloud.Sql("Select EmailBlob From tblClientActionsEmails Where EmailID = @ID", "@ID", emailID).Rows(0)(0)), 30), "the found mail was not uploaded")
    End Sub

    ' The support console's connection test opens the duplex channel,
    ' and the local cache stays free for the calls that follow on the same thread (as Subscribe's).
    <Fact>
    Public Sub TheConnectionTestLeavesTheCacheFreeForTheNextCalls()
        SignIn("user", "password")
        Provider.InitDataProvider() ' the next start: the stored sign-in and the company's endpoints
        ' Drops any open duplex channel, so TestService has to open one itself.
        DuplexSyncProxy.ForceAbort()
        Using t As New Timer With {.Interval = 100}
            AddHandler t.Tick, Sub()
                                   For Each box In Application.OpenForms.Cast(Of Form).Where(Function(x) x.GetType().Name = "MessageBoxForm").ToList
                                       box.Close()
                                   Next
                               End Sub
            t.Start()
            ' TestService may show message boxes; the timer closes them so the call can return.
            DuplexSyncProxy.TestService()
        End Using
        Assert.True(DuplexSyncProxy.ChannelIsOpen())
        Dim cache As New SQLCompact
        ' Read twice: the second read shows the cache still answers after the first, right after
        ' the channel test.
        Assert.Equal("1", cache.GetOptionValue("EmpID", ""))
        Assert.Equal("1", cache.GetOptionValue("EmpID", ""))
    End Sub

    <Fact>
    Public Sub ARefusedSessionClearsTheSignInAndAsksAgain()
        SignIn("user", "password")
        ' Written by the timer from the reopened dialog; Pump's DoEvents is what lets that timer
        ' tick.
        Dim shown As String = Nothing
        Using t As New Timer With {.Interval = 100}
            AddHandler t.Tick, Sub()
                                   For Each f In Application.OpenForms.OfType(Of frmAuthorize).ToList
                                       shown = f.lblMessage.Text
                                       f.Close()
                                   Next
                               End Sub
            t.Start()
            ' The refusal text is in the inner exception. Afterwards the provider must be signed
            ' out, its connection test must fail, and the cached sender must be empty.
            Provider.HandleException("Error", "CloudTests", New Exception("call failed", New Exception("Incorrect Username or Password")))
            Assert.False(Provider.IsAuthorized)
            Assert.False(Provider.TestDBConnection(False))
            Assert.Equal("", New SQLCompact().GetSender())
            ' Waits up to 10 s for the sign-in dialog to appear again; the timer records its
            ' message and closes it.
            Assert.True(Pump(Function() shown IsNot Nothing, 10), "the sign-in dialog was not shown again")
        End Using
        Assert.Contains("sign in again", shown)
    End Sub

    <Fact>
    Public Sub TheCloudCountsTheMailOnAnAction()
        SignIn("user", "password")
        ' Two rows on action 31, a number no other test in the collection uses.
        m_Cloud.Sql("Insert Into tblClientActionsEmails (ClientActionID, ClientID, EmpID, InFolder, Subject) Values (31, 5, 1, 'Inbox', 'one')")
        m_Cloud.Sql("Insert Into tblClientActionsEmails (ClientActionID, ClientID, EmpID, InFolder, Subject) Values (31, 5, 1, 'Inbox', 'two')")
        Dim p As New Data.SqlClient.SqlParameter("@OrigActionID", 31L)
        ' The call returns how many mails the action holds: 2 here.
        Assert.Equal(2, AddinModule.DataProvider.Email_IsSingleEmailOnAction(p))
    End Sub

    ' frmCalendarManage's note for an existing action reaches the CRM.
    <Fact>
    Public Sub TheImportsNoteForAnExistingActionReachesTheCrm()
        SignIn("user", "password")
        ' The same note format the Outlook import builds: old note, blank line, fixed text.
        Dim action As Long = m_Cloud.Insert("Insert Into tblClientActions (ClientID, EmpID, Subject, Note) Values (5, 1, 'Review', 'Call back')")
        Dim note = "Call back" & vbNewLine & vbNewLine & "Appointment made in Outlook"
        AddinModule.DataProvider.Calendar_ImportUpdateNote(note, action)
        ' Mono's WCF text encoding writes CR unescaped, so the service reads each CRLF as LF.
        Assert.Equal(note.Replace(vbCr, ""), CStr(m_Cloud.Sql("Select Note From tblClientActions Where ClientActionID = @ID", "@ID", action).Rows(0)(0)).Replace(vbCr, ""))
    End Sub

    <Fact>
    Public Sub TheProviderFindsAStoredClientAndFilesAMailInTheCrm()
        SignIn("user", "password")
        UseTheCloudsTemplates()
        ' The client row is stored in the cloud; the search below must find it.
        Dim clientID As Long = m_Cloud.Insert("Insert Into tblClients (EmpID, FirstName, LastName, Email1Address) Values (1, 'Dee', 'Searchable', 'dee@client.test')")
        ' As frmManual and frmClientSearch ask: the typed text with "%" and the user's EmpID.
        Dim search = AddinModule.DataProvider.GetSqlParameterCollection
        ' Parameter names as the forms pass them: "LastName" without "@", and a "%" wildcard after
        ' the typed prefix.
        search.AddWithValue("LastName", "Searcha%")
        search.AddWithValue("@EmpID", 1L)
        Dim found = Provider.SeachForClient(search).Tables(0)
        Assert.Equal(clientID, CLng(found.Select("ID = " & clientID).Single()("ID")))
        ' The "Record Name" column reads last name, comma, first name.
        Assert.Equal("Searchable, Dee", found.Select("ID = " & clientID).Single()("Record Name"))

        ' As EmailHandler.SaveEmail files an incoming mail for the cloud provider.
        Dim entryID As String = "entry-" & Guid.NewGuid().ToString("N")
        Dim pars = AddinModule.DataProvider.GetSqlParameterCollection
        ' ClientActionID 0 and ClientIDManual 0 leave both open. The assertions expect the
        ' provider to pick the client by the matched address and make a new action for it.
        pars.AddWithValue("@ClientActionID", 0L)
        pars.AddWithValue("@EmpID", 1L)
        pars.AddWithValue("@EntryID", entryID)
        pars.AddWithValue("@CheckForDuplicates", False)
        pars.AddWithValue("@ClientIDManual", 0L)
        ' The second collection describes the move row: user, Inbox folder, no SentOn, receipt
        ' time now and the address to match.
        Dim moves = AddinModule.DataProvider.GetSqlParameterCollection
        moves.AddWithValue("@EmpID", 1L)
        moves.AddWithValue("@InFolder", "Inbox")
        moves.AddWithValue("@SentOn", DBNull.Value)
        moves.AddWithValue("@ReceivedOn", Date.Now)
        moves.AddWithValue("@PrivateEmailAddToMatch", "dee@client.test")
        ' The sender address is set on the provider as well as in the moves parameters.
        Provider.Senderemailaddress = "dee@client.test"
        ' The first table returns the new EmailID and ClientActionID. The cloud row, the action's
        ' client and the local move row are checked against them.
        Dim saved = Provider.Email_Save(pars, moves).Tables(0).Rows(0)

        Dim filed = m_Cloud.Sql("Select EmailID, ClientActionID, ClientID From tblClientActionsEmails Where EntryID = @EntryID", "@EntryID", entryID)
        Assert.Equal(1, filed.Rows.Count)
        Assert.Equal(clientID, CLng(filed.Rows(0)("ClientID")))
        Assert.Equal(CLng(saved("EmailID")), CLng(filed.Rows(0)("EmailID")))
        Assert.Equal(CLng(saved("ClientActionID")), CLng(filed.Rows(0)("ClientActionID")))
        Assert.Equal(clientID, CLng(m_Cloud.Sql("Select ClientID From tblClientActions Where ClientActionID = @ID", "@ID", saved("ClientActionID")).Rows(0)(0)))
        Assert.Equal(1, Local("Select EmailID From tblHandleEmailMoves Where EntryID = @EntryID", "@EntryID", entryID).Rows.Count)
    End Sub

    <Fact>
    Public Sub TheWorkersEmailHandlerFilesIncomingMailWithItsClientAndToken()
        SignIn("user", "password")
        FileAsTheSignedInUser()
        Dim clientID As Long = m_Cloud.Insert("Insert Into tblClients (EmpID, FirstName, LastName, Email1Address) Values (1, 'Cy', 'Cloud', 'cy.cloud@client.test')")
        Dim mail = m_Cloud.App.DeliverMail("Cy Cloud", "cy.cloud@client.test", "pat@firm.test", "Cloud answer", "Filed?")

        ' As the add-in's worker files a mail (handleRetryEmails).
        Dim handler As New EmailHandler(AddinModule.s_StoreIDInbox, "IN", "Inbox", 0)
        ' "EVENT" is the trigger the worker passes. The handler was built with the Inbox store ID,
        ' "IN", folder name "Inbox" and 0.
        handler.HandleThisEmail(mail, "EVENT", True)

        Dim filed = m_Cloud.Sql("Select EmailID, ClientActionID, ClientID, InFolder From tblClientActionsEmails Where EntryID = @EntryID", "@EntryID", mail.EntryID)
        Assert.Equal(1, filed.Rows.Count)
        Assert.Equal(clientID, CLng(filed.Rows(0)("ClientID")))
        Assert.Equal("Inbox", filed.Rows(0)("InFolder"))
        ' After filing, the mail carries the action ID under the token property and the EmailID
        ' under s_JXEmailIDName.
        Assert.Equal(CLng(filed.Rows(0)("ClientActionID")), CLng(mail.UserProperties.Item(AddinModule.s_TokenName).Value))
        Assert.Equal(CLng(filed.Rows(0)("EmailID")), CLng(mail.UserProperties.Item(AddinModule.s_JXEmailIDName).Value))
    End Sub

    ' The mail moved off an action holding two is filed on a new action
    ' of its client, and the service moves its old record there (Email_MoveToNewAction).
    <Fact>
    Public Sub AMailMovedToANewActionLeavesTheOtherOnItsAction()
        SignIn("user", "password")
        ' The options dialog writes the signed-in user's options to Configuration.xml, from which the
        ' add-in takes its SupportID and so its token.
        Dim o As New EssentialsOptions
        o.Show()
        o.cmdOK.PerformClick()
        ' Clicking OK without changes still writes the options. Pump waits up to 30 s for the
        ' reloaded token name "JX1ID", on which the token checks below depend.
        Assert.True(Pump(Function() AddinModule.s_TokenName = "JX1ID", 30), "Configuration.xml was not loaded")
        FileAsTheSignedInUser()
        Dim clientID As Long = m_Cloud.Insert("Insert Into tblClients (EmpID, FirstName, LastName, Email1Address) Values (1, 'Mo', 'Moved', 'mo.moved@client.test')")
        Dim first = m_Cloud.App.DeliverMail("Mo Moved", "mo.moved@client.test", "pat@firm.test", "First", "One")
        ' The first mail is filed by the worker path, which makes a new action; its ID is then
        ' read from the mail's token.
        Call New EmailHandler(AddinModule.s_StoreIDInbox, "IN", "Inbox", 0).HandleThisEmail(first, "EVENT", True)
        Dim action = CLng(first.UserProperties.Item(AddinModule.s_TokenName).Value)
        ' The second mail carries the first one's action, as filed by hand on it.
        Dim second = m_Cloud.App.DeliverMail("Mo Moved", "mo.moved@client.test", "pat@firm.test", "Second", "Two")
        second.UserProperties.Add(AddinModule.s_TokenName, Microsoft.Office.Interop.Outlook.OlUserPropertyType.olNumber, True).Value = action
        ' "BUTTON" files the second mail, and the next assertion expects it on the action its
        ' token names.
        Call New EmailHandler(AddinModule.s_StoreIDInbox, "IN", "Inbox", 0).HandleThisEmail(second, "BUTTON", True)
        ' Queries the cloud row of a mail by EntryID on every call, so later checks see fresh
        ' data.
        Dim filed = Function(mail As Microsoft.Office.Interop.Outlook.MailItem) m_Cloud.Sql("Select ClientActionID, ClientID From tblClientActionsEmails Where EntryID = @EntryID", "@EntryID", mail.EntryID)
        Assert.Equal(action, CLng(filed(second).Rows(0)("ClientActionID")))

        ' The explorer's mail form is shown only when no instance exists, since the fixture's
        ' module is shared and an earlier test may have made one.
        If m_Cloud.Addin.AdxOlFormsCollectionItem3.FormInstanceCount = 0 Then
            m_Cloud.Addin.AdxOlFormsManager1.ShowForms(m_Cloud.App.ActiveExplorer(), False, Microsoft.Office.Interop.Outlook.OlItemType.olMailItem, New Panel, New Panel)
        End If
        ' The second mail is made the explorer's selection, for cmdNewAction to act on; any box
        ' the add-in asks meanwhile is answered Yes.
        m_Cloud.App.ActiveExplorer().SetSelection({second})
        Using t As New Timer With {.Interval = 100}
            AddHandler t.Tick, Sub()
                                   For Each box In Application.OpenForms.Cast(Of Form).Where(Function(x) x.GetType().Name = "MessageBoxForm").ToList
                                       box.DialogResult = DialogResult.Yes
                                   Next
                               End Sub
            t.Start()
            CType(m_Cloud.Addin.AdxOlFormsCollectionItem3.FormInstances(0), ADXOlForm1).cmdNewAction.PerformClick()
            ' Waits until the second mail's row names an action other than the original. Its
            ' client must stay the same, and the first mail must keep the original action.
            Assert.True(Pump(Function() filed(second).Rows.Count = 1 AndAlso CLng(filed(second).Rows(0)("ClientActionID")) <> action, 30), "the mail was not moved")
        End Using
        Assert.Equal(clientID, CLng(filed(second).Rows(0)("ClientID")))
        Assert.Equal(action, CLng(filed(first).Rows(0)("ClientActionID")))
    End Sub

    ' A rule saved in the editor is archived when the
    ' rules list closes, comes back from the cloud at the next sign-in and routes the sender's next
    ' mail. Both steps need the add-in's own version to be at least 4.0.66.0.
    <Fact>
    Public Sub ARoutingRuleSavedBeforeTheNextSignInRoutesTheSendersMail()
        SignIn("user", "password")
        FileAsTheSignedInUser()
        ' The client is stored without an e-mail address, so the sender's address is not on the
        ' client itself.
        Dim clientID As Long = m_Cloud.Insert("Insert Into tblClients (EmpID, FirstName, LastName) Values (1, 'Rue', 'Routed')")
        Dim rule = AddinModule.DataProvider.GetSqlParameterCollection ' as frmJxRoutes.AddNewRoute
        rule.AddWithValue("@EmpID", 1L)
        rule.AddWithValue("@RouteID", 0)
        rule.AddWithValue("@RouteToClientID", clientID)
        rule.AddWithValue("@RouteType", "RouteByAddress")
        rule.AddWithValue("@EmailAddress", "ray@outside.test")
        rule.AddWithValue("@SearchWords", "")
        rule.AddWithValue("@LastWordBeforePhone", "")
        rule.AddWithValue("@Command", "insert")
        ' Inserts the rule, then archives it to the cloud. Emptying the local rule table
        ' afterwards makes the routing below depend on the copy restored at the second sign-in.
        Provider.Email_RoutingRulesIDU(rule)
        Provider.Email_RoutingingRulesArchive()
        LocalExecute("Delete From tblOutlookEmailRouter")

        SignIn("user", "password")
        Dim mail = m_Cloud.App.DeliverMail("Ray Outside", "ray@outside.test", "pat@firm.test", "Routed", "Which client?")
        ' Mail from the rule's address, filed by the worker path, must land on the rule's client.
        Call New EmailHandler(AddinModule.s_StoreIDInbox, "IN", "Inbox", 0).HandleThisEmail(mail, "EVENT", True)

        Dim filed = m_Cloud.Sql("Select ClientID From tblClientActionsEmails Where EntryID = @EntryID", "@EntryID", mail.EntryID)
        Assert.Equal(1, filed.Rows.Count)
        Assert.Equal(clientID, CLng(filed.Rows(0)(0)))
    End Sub

    ' The import through the add-in's inspector form.
    <Fact>
    Public Sub AnAppointmentImportedThroughTheInspectorFormBecomesACloudActionWithItsToken()
        SignIn("user", "password")
        AddinModule.s_EmpID = 1
        AddinModule.s_CalendarDefaultActionTemplateID = "0"
        Dim clientID As Long = m_Cloud.Insert("Insert Into tblClients (EmpID, FirstName, LastName) Values (1, 'Al', 'Appointed')")
        Dim calendar = m_Cloud.App.Session.GetDefaultFolder(Microsoft.Office.Interop.Outlook.OlDefaultFolders.olFolderCalendar)
        ' Created and saved directly in the fixture's calendar folder.
        Dim appt As Microsoft.Office.Interop.Outlook.AppointmentItem = calendar.Items.Add(Microsoft.Office.Interop.Outlook.OlItemType.olAppointmentItem)
        appt.Subject = "Cloud planning"
        appt.Start = Today.AddDays(2).AddHours(14)
        appt.Save()

        ' The inspector's forms as the host shows them; frmCalendarManage driven in its own loop.
        Dim boxes As New List(Of String)
        ' Host form, panel and timer are disposed together when the Using block ends.
        Using host As New Form, area As New Panel With {.Dock = DockStyle.Fill}, t As New Timer With {.Interval = 50}
            host.Controls.Add(area)
            host.Show()
            m_Cloud.Addin.AdxOlFormsManager1.ShowForms(appt.GetInspector, True, Microsoft.Office.Interop.Outlook.OlItemType.olAppointmentItem, area, area)
            Dim form = CType(m_Cloud.Addin.AdxOlFormsCollectionItem4.FormInstances(0), ADXOlfrmCalendarItem)
            ' Each tick answers message boxes with OK, keeping their texts. It also drives
            ' frmCalendarManage once: after the first tick checks rbToNew, the guard skips the
            ' dialog on later ticks.
            AddHandler t.Tick, Sub()
                                   For Each box In Application.OpenForms.Cast(Of Form).Where(Function(x) x.GetType().Name = "MessageBoxForm").ToList
                                       Dim text = box.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
                                       boxes.Add(If(text Is Nothing, box.Text, CStr(text.GetValue(box))))
                                       box.DialogResult = DialogResult.OK
                                   Next
                                   Dim f = Application.OpenForms.OfType(Of frmCalendarManage).FirstOrDefault()
                                   If f IsNot Nothing AndAlso f.Visible AndAlso Not f.rbToNew.Checked Then
                                       f.rbToNew.Checked = True
                                       f.txtSearch.Text = "Appointed"
                                       f.ugClients.Rows(0).Activate()
                                       f.cmdOK.PerformClick()
                                   End If
                               End Sub
            t.Start()
            ' Blocks while frmCalendarManage runs modally. The timer is stopped afterwards so it
            ' cannot act on later forms.
            form.cmdImport.PerformClick()
            t.Stop()
            Assert.True(boxes.Count = 0, String.Join(vbCrLf, boxes))

            Dim actions = m_Cloud.Sql("Select ClientActionID From tblClientActions Where ClientID = @ClientID", "@ClientID", clientID)
            Assert.Equal(1, actions.Rows.Count)
            Dim action = CLng(actions.Rows(0)(0))
            ' One calendar link row must exist for the action and EntryID. The appointment's
            ' token, read back through the provider, must equal the action.
            Assert.Equal(1, m_Cloud.Sql("Select * From tblClientActionsOutlookCalendar Where ClientActionID = @ID And EntryId = @EntryID", "@ID", action, "@EntryID", appt.EntryID).Rows.Count)
            Assert.Equal(action, AddinModule.DataProvider.Calendar_GetExtendedProperty(appt, AddinModule.s_TokenName))
            Assert.Equal("Linked to action " & action, form.lblStatus.Text)

            ' The calendar explorer form lists it (in the calendar, then the folder is put back) and opens it.
            Dim previous = m_Cloud.App.ActiveExplorer().CurrentFolder
            ' The current folder is put back in Finally even when an assertion fails.
            Dim browserDir As String = Nothing
            m_Cloud.App.ActiveExplorer().CurrentFolder = calendar
            Try
                Using explorer As New ADXOlfrmCalendarExplorer
                    explorer.Show()
                    explorer.dtStart.Value = Today
                    explorer.dtEnd.Value = Today.AddDays(5)
                    explorer.LoadGrid(Nothing)
                    Dim rows = explorer.ugAppts.Rows.Cast(Of Infragistics.Win.UltraWinGrid.UltraGridRow).ToList()
                    ' FindIndex gives -1 when no row has the subject, and rows(-1) then throws.
                    ' The same index is used as the row for the View click.
                    Dim index = rows.FindIndex(Function(r) r.Cells("Subject").Text = "Cloud planning")
                    Assert.Equal(action, CLng(rows(index).Cells("ActionID").Value))

                    ' Its View button opens the action's page in the default browser: the CRM
                    ' program stand-in, which records its arguments (the add-in lower-cases the path).
                    browserDir = Path.Combine(Path.GetTempPath(), "browser-" & Guid.NewGuid().ToString("N"))
                    Directory.CreateDirectory(browserDir)
                    File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "CrmProgram.exe"), Path.Combine(browserDir, "crmprogram.exe"))
                    ' The default value of HTTP\shell\open\command under HKEY_CLASSES_ROOT is the
                    ' command run for http links. Pointing it at the copied program with %1 makes
                    ' that program receive the URL.
                    Microsoft.Win32.Registry.ClassesRoot.CreateSubKey("HTTP\shell\open\command").SetValue("", Path.Combine(browserDir, "crmprogram.exe") & " %1")
                    Dim log = Path.Combine(browserDir, "args.log")
                    ' Switches the log path to the browser folder for this click.
                    Environment.SetEnvironmentVariable("PRIVORIO_CRM_LOG", log)
                    CalendarTests.ClickViewButton(explorer.ugAppts, index)
                    ' Waits up to 20 s for the log. It must end with the action's view request
                    ' path and the action number.
                    Assert.True(Pump(Function() File.Exists(log), 20))
                    Assert.EndsWith("Outlook/ViewActionRequest?ActionUID=" & action, File.ReadAllText(log).Trim())
                End Using
            Finally
                m_Cloud.App.ActiveExplorer().CurrentFolder = previous
                If browserDir IsNot Nothing Then
                    ' DeleteSubKeyTree with False does not throw when the key is missing; the
                    ' copied program's folder is removed after it.
                    Microsoft.Win32.Registry.ClassesRoot.DeleteSubKeyTree("HTTP", False)
                    Directory.Delete(browserDir, True)
                End If
            End Try
        End Using
    End Sub
End Class
