Imports System.Windows.Forms
Imports Outlook = Microsoft.Office.Interop.Outlook
Imports AddinExpress.MSO
Imports PrivoRio

''' <summary>
''' The support console frmAdvanced and help, driven through their own buttons as
''' the main pane opens them, with the Outlook stand-in over a store in a temporary folder and the
''' add-in module connected to it. Message boxes and input boxes are answered by DialogAnswerer.
''' The local cache tests use the cloud provider's SQL CE file, copied per profile on first use.
''' </summary>
<Collection("CrmDatabase")>
Public Class SupportTests
    Implements IDisposable

    ''' <summary>
    ''' Per-test temporary root that holds the store, the watched folder and the cloud folder, so
    ''' Dispose can remove all of them with one recursive delete.
    ''' </summary>
    Private ReadOnly m_Dir As String
    Private ReadOnly m_Watch As String
    Private ReadOnly m_App As Outlook.Application
    ''' <summary>
    ''' Set only by StartModule, so it stays Nothing in tests that never start a module; Dispose
    ''' disconnects it from the host only when one was started.
    ''' </summary>
    Private m_Module As ADXAddinModule
    ' The add-in's settings as they were before this test, put back afterwards.
    Private ReadOnly m_Saved As Object() = {AddinModule.s_FolderWatcherName, AddinModule.s_FolderLastTS, AddinModule.s_FolderCloudSaveName,
                                            AddinModule.s_Debug, AddinModule.s_Log, AddinModule.s_IOutlookDataProvider}

    ''' <summary>
    ''' xUnit creates a new instance for each test, so each test gets its own GUID-named directory
    ''' and Outlook application, and the shared AddinModule statics are pointed there before the
    ''' test body runs.
    ''' </summary>
    Public Sub New()
        m_Dir = Path.Combine(Path.GetTempPath(), "PrivoRioSupport" & Guid.NewGuid().ToString("N"))
        m_Watch = Path.Combine(m_Dir, "watch")
        Directory.CreateDirectory(m_Watch)
        Directory.CreateDirectory(Path.Combine(m_Dir, "cloud"))
        m_App = New Outlook.Application(Path.Combine(m_Dir, "store"), "Eve Lee", "eve@firm.example")
        ' The tests write Configuration.xml into m_Watch, which these settings name with a
        ' trailing backslash.
        AddinModule.s_FolderWatcherName = m_Dir & "\watch\"
        AddinModule.s_FolderLastTS = m_Dir & "\watch\"
        AddinModule.s_FolderCloudSaveName = m_Dir & "\cloud\"
        AddinModule.s_Debug = "NO"
        AddinModule.s_Log = "debug.xml"
        ' This is the default provider for each test; UseCloudProvider and the video help test
        ' replace it, and Dispose restores the saved one.
        AddinModule.s_IOutlookDataProvider = New IxreniaDataProvider()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If m_Module IsNot Nothing Then m_Module.DisconnectFromHost()
        ' The indexes follow the order in which m_Saved captured the statics, so both lists must
        ' change together.
        AddinModule.s_FolderWatcherName = m_Saved(0)
        AddinModule.s_FolderLastTS = m_Saved(1)
        AddinModule.s_FolderCloudSaveName = m_Saved(2)
        AddinModule.s_Debug = m_Saved(3)
        AddinModule.s_Log = m_Saved(4)
        AddinModule.s_IOutlookDataProvider = m_Saved(5)
        ' Moves the process's working directory out of m_Dir so the recursive delete does not
        ' target the directory the process is in.
        Directory.SetCurrentDirectory(Path.GetTempPath())
        Try
            ' An IOException is ignored so a file that is still open cannot fail the test during
            ' teardown; the folder is then left in the temp directory.
            Directory.Delete(m_Dir, True)
        Catch ex As IOException
        End Try
    End Sub

#Region "Helpers"
    ''' <summary>The add-in module (or, for the console's own side, the framework's bare module)
    ''' connected to the Outlook stand-in, as the host starts it.</summary>
    Private Function StartModule(addin As Boolean) As ADXAddinModule
        ' When addin is True this builds the real AddinModule, otherwise the framework base class;
        ' "Tester" is the profile name, which the console later shows as "Current Profile:
        ' Tester".
        m_Module = If(addin, New AddinModule(), New ADXAddinModule())
        m_Module.ConnectToHost(m_App, "Tester")
        Return m_Module
    End Function

    ''' <summary>
    ''' The provider is swapped after ConnectToHost, so the cloud provider is in place for the rest
    ''' of the test whatever connecting set.
    ''' </summary>
    Private Sub UseCloudProvider()
        StartModule(True)
        AddinModule.s_IOutlookDataProvider = New EssentialsDataProvider()
    End Sub

    ''' <summary>
    ''' Checks done every 20 ms while running the message loop, so timers and posted messages are
    ''' handled on this thread; after the deadline (10 seconds by default) it returns even if done
    ''' is still false, and the caller's assertion then fails.
    ''' </summary>
    Private Shared Sub Pump(done As Func(Of Boolean), Optional seconds As Integer = 10)
        Dim until = Date.Now.AddSeconds(seconds)
        While Not done() AndAlso Date.Now < until
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        End While
    End Sub

    ''' <summary>
    ''' Returns Value from the first row whose VaribleName matches; a missing name throws at (0),
    ''' and the name is placed inside quotes in the filter, so it must not contain a quote.
    ''' </summary>
    Private Shared Function ConfigValue(file As String, name As String) As String
        Dim ds As New DataSet
        ds.ReadXml(file)
        Return ds.Tables(0).Select("[VaribleName] = '" & name & "'")(0)("Value").ToString
    End Function

    Private Shared Function MoveRows() As Integer
        Return (New SQLCompact).GetDataSet("Select * from tblHandleEmailMoves", Nothing).Tables(0).Rows.Count
    End Function

    ''' <summary>
    ''' The SqlCommand exists only to supply a parameter collection for ExecuteSQL; every row added
    ''' here is filed under Inbox.
    ''' </summary>
    Private Shared Sub AddMoveRow(emailID As Long, actionID As Long)
        Dim p = New SqlClient.SqlCommand().Parameters
        p.AddWithValue("@EmailID", emailID)
        p.AddWithValue("@ActionID", actionID)
        Dim sql As New SQLCompact
        sql.ExecuteSQL("Insert into tblHandleEmailMoves (EmailID, ActionID, InFolder) values (@EmailID, @ActionID, 'Inbox')", p)
    End Sub

    ''' <summary>Answers every modal dialog the code opens (message boxes with Answer, input boxes
    ''' with their default text) and keeps each message box's text (Mono keeps it in a field).</summary>
    Private Class DialogAnswerer
        Implements IDisposable
        ''' <summary>
        ''' A WinForms timer ticks on the UI thread, so it still fires while a modal dialog runs its
        ''' own message loop; that is how dialogs get answered without blocking the test.
        ''' </summary>
        Private ReadOnly m_Timer As New Timer With {.Interval = 50}
        ''' <summary>
        ''' Holds the dialog texts in the order they were seen; tests assert on the whole list, its
        ''' only entry or its last entry.
        ''' </summary>
        Public ReadOnly Seen As New List(Of String)
        ''' <summary>
        ''' Only message boxes receive this result; other modal forms such as input boxes get OK,
        ''' which accepts their default text.
        ''' </summary>
        Public Answer As DialogResult = DialogResult.Yes

        Public Sub New()
            AddHandler m_Timer.Tick, AddressOf Answer_Tick
            m_Timer.Start()
        End Sub

        Private Sub Answer_Tick(sender As Object, e As EventArgs)
            ' OpenForms is copied to a list first because setting DialogResult closes a form and
            ' changes the collection during the loop.
            For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
                ' frmAdvanced is skipped because the tests open it with Show; any other modal form
                ' is a dialog opened by the code under test.
                If f.Modal AndAlso Not TypeOf f Is frmAdvanced Then
                    Dim text = f.GetType.GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
                    Seen.Add(If(text Is Nothing, f.Text, CStr(text.GetValue(f))))
                    f.DialogResult = If(f.GetType.Name.Contains("MessageBox"), Answer, DialogResult.OK)
                End If
            Next
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            m_Timer.Dispose()
        End Sub
    End Class
#End Region

#Region "The support console"
    <Fact>
    Public Sub Console_ShowsTheLogAndTurnsDebugOnInConfiguration()
        StartModule(False)
        Dim config As New DataTable("Configuration")
        config.Columns.Add("VaribleName")
        config.Columns.Add("Value")
        config.Rows.Add("SupportID", "42")
        config.Rows.Add("Debug", "NO")
        Dim configFile = Path.Combine(m_Watch, "Configuration.xml")
        ' The file is written with its schema so ReadXml in ConfigValue restores the two-column
        ' table; Debug starts at NO.
        config.WriteXml(configFile, XmlWriteMode.WriteSchema)
        ' One logged error makes the console's grid report "Found 1 Records".
        AddinModule.MyDebug.HandleLogMsg("ERROR", "SupportTests", "disk full")

        Using answers As New DialogAnswerer, frm As New frmAdvanced
            frm.Show()
            Assert.Equal("Found 1 Records", frm.UltraGrid1.Text)
            Assert.Equal("Current Profile: Tester", frm.lblCurrentProfile.Text)

            ' Turning debug on must rewrite only Debug, to YES, keep SupportID at 42 and also set
            ' s_Debug; these are checked after the form is disposed.
            frm.ReadQuesToolStripMenuItem.PerformClick()
            Assert.Equal({"Debug is on and will remain on until the next time Ixrenia is opened."}, answers.Seen)
        End Using

        Assert.Equal("YES", ConfigValue(configFile, "Debug"))
        Assert.Equal("42", ConfigValue(configFile, "SupportID"))
        Assert.Equal("YES", AddinModule.s_Debug)
    End Sub

    <Fact>
    Public Sub Console_SendsTheMessagesTheAddinSwitchesOn()
        Dim received As New List(Of Integer)
        ' Records each message the console sends through the module, in arrival order.
        AddHandler StartModule(False).OnSendMessage, Sub(s, e) received.Add(e.Message)

        Using frm As New frmAdvanced
            frm.Show()
            frm.CreateTestEmailToolStripMenuItem.PerformClick()
            frm.HandleNullEmailsToolStripMenuItem.PerformClick()
            frm.ClearSelectedUserPropertiesToolStripMenuItem.PerformClick()
            ' The messages arrive through the message loop, so the test pumps until all three have
            ' arrived; the final assertion expects them in click order.
            Pump(Function() received.Count >= 3)
        End Using

        Assert.Equal({ConstantsIPC.WmSendCheckEmail, ConstantsIPC.WmSendFixNullEmails, ConstantsIPC.WmSendClearUserProperties}, received)
    End Sub

    <Fact>
    Public Sub LoopTest_SendsMailToTheAddressGivenUntilEnded()
        StartModule(True)
        Dim sent = m_App.Session.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderSentMail)

        Using answers As New DialogAnswerer, frm As New frmAdvanced
            frm.Show()
            frm.LoopEmailTestToolStripMenuItem.PerformClick()
            ' Ending the loop as soon as the first mail reaches Sent Items is what makes the count
            ' exactly 1; Timer2 must then be stopped.
            Pump(Function() sent.Items.Count > 0)
            frm.EndLoopEmailTestToolStripMenuItem.PerformClick()
            Assert.False(frm.Timer2.Enabled)
        End Using

        Assert.Equal(1, sent.Items.Count)
        ' Outlook collections are 1-based, so Items(1) is the first mail.
        Dim mail = CType(sent.Items(1), Outlook.MailItem)
        Assert.Equal("loopmailbox@mail.example", mail.To)
        Assert.StartsWith("Loop Test Email  - ", mail.Subject)
    End Sub

    <Fact>
    Public Sub FixEmails_SavesTheCachedNullStateMailAsMsgAndListsIt()
        UseCloudProvider()
        ' Move row 501 with action 77 and a mail whose email-ID property is 501 tie the cached row
        ' to the mail; the fix is expected to save it as 501.msg in the cloud folder and list its
        ' EntryID and ActionID.
        AddMoveRow(501, 77)
        Dim mail = m_App.DeliverMail("Ann Smith", "ann@smith.example", "eve@firm.example", "Quote", "Hello")
        mail.UserProperties.Add(AddinModule.s_JXEmailIDName, Outlook.OlUserPropertyType.olNumber).Value = 501
        mail.Save()
        ' Makes the Inbox, where the mail was delivered, the explorer's current folder before the
        ' console opens.
        m_App.ActiveExplorer().CurrentFolder = m_App.Session.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderInbox)

        Using answers As New DialogAnswerer, frm As New frmAdvanced
            frm.Show()
            frm.tsbFixEmails.PerformClick()

            Assert.Equal("Fixed 1 Emails.  Double Click To View The Email", frm.UltraGrid2.Text)
            Assert.Equal(mail.EntryID, frm.UltraGrid2.Rows(0).Cells("EntryID").Value)
            Assert.Equal(77, frm.UltraGrid2.Rows(0).Cells("ActionID").Value)
            Assert.Equal("Fixed 1 Emails", answers.Seen.Last())
        End Using
        Assert.True(File.Exists(Path.Combine(m_Dir, "cloud", "501.msg")))
    End Sub

    <Fact>
    Public Sub DeleteRecords_EmptiesTheMoveTableOnlyWhenAnsweredYes()
        UseCloudProvider()
        AddMoveRow(601, 1)
        AddMoveRow(602, 1)

        Using answers As New DialogAnswerer, frm As New frmAdvanced
            frm.Show()
            Assert.Equal("Total Records: 2", frm.lblMoveEmailCount.Text)

            ' Answering No must leave both rows; answering Yes empties the table, and
            ' ToolStripButton1 is clicked before the count label is checked.
            answers.Answer = DialogResult.No
            frm.ToolStripButton5.PerformClick()
            Assert.Equal(2, MoveRows())

            answers.Answer = DialogResult.Yes
            frm.ToolStripButton5.PerformClick()
            frm.ToolStripButton1.PerformClick()
            Assert.Equal("Total Records: 0", frm.lblMoveEmailCount.Text)
        End Using
        Assert.Equal(0, MoveRows())
    End Sub

    ''' <summary>
    ''' Without Configuration.xml, turning debug on must report an error, leave s_Debug at NO and
    ''' create no file.
    ''' </summary>
    <Fact>
    Public Sub TurnDebugOn_WithNoConfigurationFileLeavesDebugOff()
        StartModule(False)
        Using answers As New DialogAnswerer, frm As New frmAdvanced
            frm.Show()
            Assert.Equal("No Error List Available To View.", frm.UltraGrid1.Text)
            frm.ReadQuesToolStripMenuItem.PerformClick()
            Assert.StartsWith("Error setting Debug.", answers.Seen.Single())
        End Using
        Assert.Equal("NO", AddinModule.s_Debug)
        Assert.False(File.Exists(Path.Combine(m_Watch, "Configuration.xml")))
    End Sub
#End Region

#Region "Help"
    <Fact>
    Public Sub Help_OpensOneHelpWindowAtTheHelpUrlSetting()
        ' The test run's configuration supplies this HelpURL; each expected URL is that base
        ' followed by default.aspx?FormName= and the form name.
        Dim helpBase = AddinModule.GetConfigValue("HelpURL")
        Assert.Equal("http://localhost/help/", helpBase)
        Try
            ' The constructor alone shows the window; the object itself goes unused, and the
            ' single window is reached through SingletonForms.frmHelp.
            Dim unused As New FormHelp("Outlook.InboxRouting")
            Dim first = SingletonForms.frmHelp
            Assert.True(first.Visible)
            Assert.Equal(helpBase & "default.aspx?FormName=Outlook.InboxRouting", first.URL)

            ' A second request must reuse the same window and only change its URL.
            unused = New FormHelp("Outlook.MoveEmails")
            Assert.Same(first, SingletonForms.frmHelp)
            Assert.Equal(helpBase & "default.aspx?FormName=Outlook.MoveEmails", first.URL)

            first.KnowledgeBaseToolStripMenuItem.PerformClick()
            Assert.Equal(helpBase & "default.aspx?FormName=Outlook.KBBrowse", first.URL)

            ' Closing must clear the singleton, so the next request creates a new window.
            first.ToolStripButton1.PerformClick()
            Assert.Null(SingletonForms.frmHelp)
        Finally
            ' Disposes the window if an assertion failed before it was closed, so later tests
            ' start with no help window.
            If SingletonForms.frmHelp IsNot Nothing Then SingletonForms.frmHelp.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub Help_VideosAndTheCloudProviderGoToTheBrowserNotTheHelpWindow()
        ' Names of videos must not create the help window.
        Dim unused As New FormHelp("Outlook.GlobalEmailWizardVideo")
        Assert.Null(SingletonForms.frmHelp)

        ' With the cloud provider even an ordinary form name must not create the window; Dispose
        ' restores the previous provider.
        AddinModule.s_IOutlookDataProvider = New EssentialsDataProvider()
        unused = New FormHelp("Outlook.InboxRouting")
        Assert.Null(SingletonForms.frmHelp)
    End Sub
#End Region

End Class
