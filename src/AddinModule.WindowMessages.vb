' Runs the add-in's Outlook-side commands in response to window messages.
' `AddinModule_OnSendMessage` matches each message code from `ConstantsIPC` to a routine. These
' routines file the selected mail through `EmailHandler`, strip stored user properties from it,
' restart timers, show the authorization form, or refresh progress on the first pane instance.
' Module-level fields such as `s_SupportID`, `s_ClientIDManual`, `s_AddinDataProviderStatus` and
' the global-email counters carry state between messages. The global-email count and subject are
' stored as one line in `GlobalEmail.csv` under `s_FolderWatcherName`: the read routine loads it,
' the write routine rewrites it, and the cleanup routine deletes it once the whole run is sent.
' COM objects taken from Outlook and Word are released in `Finally` blocks.
Imports System.IO
Imports Microsoft.Win32
Imports System.Threading
Imports System.ServiceModel
Imports System.Security.Permissions
Imports System.Runtime.InteropServices

Imports Outlook = Microsoft.Office.Interop.Outlook
Imports Office = Microsoft.Office.Core
Imports Word = Microsoft.Office.Interop.Word
Imports System.Windows.Forms
Imports System.Management
Imports JXLSecurityManager.SecurityManager
Imports Microsoft.VisualBasic.ApplicationServices
Imports System.Data.SqlClient
Imports Microsoft.Office.Core
Imports System.Security.Cryptography
Imports PrivoRio.SharedDll.Integration
Imports PrivoRio.SharedDll.IxreniaLocalBridge

Partial Public Class AddinModule
    Inherits AddinExpress.MSO.ADXAddinModule


    ''' <summary>
    ''' Inserts `thebody` as plain text into an open mail through its Word editor and returns True
    ''' only when that insertion ran. It goes down the Word path when `m_Version` is 12 or more, or
    ''' when the inspector has no HTML editor. On a lower version that does have an HTML editor,
    ''' nothing is inserted and the result is False. The security manager is switched on first and
    ''' always switched off again in `Finally`. Any exception is logged and reported under the tag
    ''' `InsertHTML`, and False is returned.
    ''' </summary>
    Private Function HasWordAsEmailEditor(ThisItem As Outlook.MailItem, thebody As String) As Boolean
        Dim ReturnValue As Boolean = False
        Dim doc As Word.Document = Nothing
        Dim wdAppl As Word.Application = Nothing
        Dim selection As Word.Selection = Nothing
        Dim html As MSHTML.HTMLDocument = Nothing
        HandleSecurityManager(True)
        Dim MgrHlpr As New MergeHelpers

        Try
            Try
                ' Reading `HTMLEditor` can throw. The failure is ignored and leaves `html` as
                ' Nothing, which by itself sends the method down the Word path.
                html = ThisItem.GetInspector.HTMLEditor
            Catch ex As Exception

            End Try

            ' `Or` evaluates both sides, and either one is enough to use the Word editor.
            If m_Version >= 12 Or html Is Nothing Then

                '' this is needed to fix the previous email text below the one being added
                ThisItem.Display()


                Dim thebody1 As String
                ' `Replace` with start 1 and count -1 replaces every match. The default compare is
                ' case-sensitive, which is why upper and lower case tags take two calls.
                ' "a<BR>b<br>c" becomes three lines, but a mixed-case tag such as "<Br>" is left
                ' in the text.
                thebody1 = Replace(thebody, "<BR>", ControlChars.CrLf, 1, -1)
                thebody1 = Replace(thebody1, "<br>", ControlChars.CrLf, 1, -1)

                ' The inspector was only just displayed, and this short pause comes before its
                ' `WordEditor` document is read.
                Threading.Thread.Sleep(100)
                doc = ThisItem.GetInspector.WordEditor
                wdAppl = doc.Application
                selection = wdAppl.Selection

                ' When the caret is in the address or subject fields, the selection is first moved
                ' with `GoTo` so the text lands in the body rather than in a header field.
                ' Otherwise the text is added at the current selection.
                If wdAppl.Application.FocusInMailHeader Then
                    With wdAppl.Selection.Document
                        .GoTo(Word.WdGoToItem.wdGoToSection, Word.WdGoToItem.wdGoToSection)
                        selection.InsertAfter(thebody1)
                    End With
                Else
                    selection.InsertAfter(thebody1)
                End If
                ' Collapsing to the end leaves the caret after the inserted text instead of
                ' selecting it.
                selection.Collapse(Word.WdCollapseDirection.wdCollapseEnd)

                ReturnValue = True
            End If
        Catch ex As Exception
            MyDebug.HandleLogMsg("ERROR", "InsertHTML", ex.Message & ControlChars.CrLf & ex.StackTrace)
            MyDebug.HandleError(ex, "InsertHTML")
        Finally
            ' The Word document, application and selection are released whether or not insertion
            ' succeeded, so Outlook is not held by leftover references.
            If doc IsNot Nothing Then Marshal.ReleaseComObject(doc)
            If wdAppl IsNot Nothing Then Marshal.ReleaseComObject(wdAppl)
            If selection IsNot Nothing Then Marshal.ReleaseComObject(selection)
            HandleSecurityManager(False)
        End Try
        Return ReturnValue
    End Function

    Private Sub ResetAppointment(ClientActionID As Long, MakeNewAppt As Boolean)
        Dim ParamCollection As SqlParameterCollection
        ParamCollection = DataProvider.GetSqlParameterCollection

        ParamCollection.AddWithValue("@ClientActionID", ClientActionID)
        DataProvider.Calendar_ResetAppointment(ParamCollection)

        If MakeNewAppt Then SendMessageToIxrenia("MAKEAPPT:" & ClientActionID)
    End Sub

    ''' <summary>
    ''' Removes the stored token property and the `JXEmailID`, `GlobalEmail` and `ClientID` user
    ''' properties from every selected mail item, saving each item afterwards. It refuses to run and
    ''' shows a warning while `s_SupportID` is empty. Items that are not mail, or whose
    ''' `UserProperties` cannot be read, are passed over unchanged. Progress is shown on the first
    ''' instance of the pane form.
    ''' </summary>
    Private Sub ClearUserPropertiesFromSelected()
        If s_SupportID = "" Then
            MessageBox.Show("Missing Ixrenia SupportID!" & vbCrLf & "Please call Ixrenia Technical Support at 1-800-555-0100 and request your Ixrenia SupportID.", "Ixrenia", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Else
            Dim iCurrentFolder As Outlook.MAPIFolder
            Dim fApp As Outlook._Application = OutlookApp.Application
            Dim fExp As Outlook.Explorer = fApp.ActiveExplorer()
            Dim fSelection As Outlook.Selection = fExp.Selection
            Dim doSkip As Boolean = False

            iCurrentFolder = Nothing
            Try
                If fSelection.Count > 0 Then
                    Dim i As Integer
                    ' Progress goes to the first pane instance, so at least one instance must
                    ' exist. If none does, the exception lands in the outer `Catch` and no item is
                    ' touched.
                    Dim fMain As ADXOlForm1 = AdxOlFormsCollectionItem3.FormInstances(0)
                    fMain.SetProgress(fSelection.Count, "Processing ")

                    ' Outlook collections are 1-based, so the loop runs from 1 to `Count`.
                    For i = 1 To fSelection.Count
                        Dim ThisEmail As Object = Nothing
                        Dim ThisMailItem As Outlook._MailItem = Nothing
                        Dim ThisUserProps As Outlook.UserProperties = Nothing

                        doSkip = False
                        ' The progress bar is only advanced for multi-item selections; a single
                        ' item just gets the initial `SetProgress`.
                        If fSelection.Count > 1 Then
                            fMain.HandleProgress(i, "Processing ")
                        End If
                        ThisEmail = fSelection.Item(i)

                        If TypeOf ThisEmail Is Outlook._MailItem Then
                            ThisMailItem = ThisEmail

                            '' Check to see if we can get the userproperities
                            Try
                                ThisUserProps = ThisMailItem.UserProperties
                            Catch ex As Exception
                                doSkip = True                                           '' Skip this item...
                            End Try

                            If Not doSkip Then
                                ThisUserProps = ThisMailItem.UserProperties
                                ' `Item` returns Nothing for a property the mail does not carry,
                                ' so each property is checked before `Delete` is called on it.
                                If ThisUserProps.Item(TokenName) IsNot Nothing Then
                                    With ThisUserProps.Item(TokenName)
                                        Dim ActionID As Long = .Value                      '' Grabs Action id
                                        .Delete()
                                    End With
                                End If
                                If ThisUserProps.Item("JXEmailID") IsNot Nothing Then
                                    ThisUserProps.Item("JXEmailID").Delete()
                                End If
                                If ThisUserProps.Item("GlobalEmail") IsNot Nothing Then
                                    ThisUserProps.Item("GlobalEmail").Delete()
                                End If
                                If ThisUserProps.Item("ClientID") IsNot Nothing Then
                                    ThisUserProps.Item("ClientID").Delete()
                                End If

                                ' `Save` writes the deletions back to the store. Skipped items are
                                ' never saved.
                                ThisMailItem.Save()
                            End If
                        End If

                    Next
                End If
                ' The manual client id is cleared after a pass that ends without an exception.
                s_ClientIDManual = 0
            Catch ex As Exception
                MyDebug.HandleLogMsg("ERROR", "MoveSelectedEmailToJX", ex.Message & ControlChars.CrLf & ex.StackTrace)
                MyDebug.HandleError(ex, "MoveSelectedEmailToJX")
            Finally
                If Not iCurrentFolder Is Nothing Then
                    ' `ReleaseComObject` is called until the count reaches zero, so every
                    ' reference held by the runtime wrapper is dropped.
                    Do While Marshal.ReleaseComObject(iCurrentFolder) > 0
                    Loop
                End If
                If Not fSelection Is Nothing Then Marshal.ReleaseComObject(fSelection)
                If Not fExp Is Nothing Then Marshal.ReleaseComObject(fExp)
                If Not fApp Is Nothing Then Marshal.ReleaseComObject(fApp)
                If userProperties IsNot Nothing Then Marshal.ReleaseComObject(userProperties)
                If userProperty IsNot Nothing Then Marshal.ReleaseComObject(userProperty)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Files each selected mail item through `EmailHandler` and shows the result in the pane. It
    ''' runs only when `TestDBConnection(False)` succeeds and `s_SupportID` is set. Items already
    ''' carrying a token value above zero are skipped. A sent mail is routed with the sent-items
    ''' store id as "OUT"; anything else goes with the inbox store id as "IN". A nonzero `ClientID`
    ''' turns on `OverRideRouting`. Each item runs in its own `Try`, so one bad item is logged and
    ''' the loop moves to the next.
    ''' </summary>
    Private Sub MoveSelectedEmailToJX(MoveToNewAction As Boolean, Optional ClientID As Long = 0)
        If TestDBConnection(False) Then
            If s_SupportID = "" Then
                MessageBox.Show("Missing Ixrenia SupportID!" & vbCrLf & "Please call Ixrenia Technical Support at 1-800-555-0100 and request your Ixrenia SupportID.", "Ixrenia", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Else
                ' Zero is passed to every handler as `OverRidePromptStatus`.
                Dim skippromptCID As Integer = 0    '' always show prompt

                Dim iCurrentFolder As Outlook.MAPIFolder
                Dim fApp As Outlook._Application = OutlookApp.Application
                Dim fExp As Outlook.Explorer = fApp.ActiveExplorer()
                Dim fSelection As Outlook.Selection = fExp.Selection
                Dim doSkip As Boolean = False

                iCurrentFolder = Nothing
                Try
                    MyDebug.HandleLogMsg("Message", "MoveSelectedEmailToJX", "Checking Selections")
                    If fSelection.Count > 0 Then
                        ' With Exchange cached mode off, a selection of 250 or more items is
                        ' refused outright and nothing is processed, while 249 items still go
                        ' through. `And` evaluates both conditions.
                        If s_ExchangeCachedModeOff And fSelection.Count > 249 Then
                            MessageBox.Show("Sorry, your Exchange settings limit Ixrenia to handle up to 249 emails." & vbCrLf & "You can go back and only select up to 249 emails and try again...", "Ixrenia Outlook Add-in", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Else
                            MyDebug.HandleLogMsg("Message", "MoveSelectedEmailToJX", "Found " & fSelection.Count & " Items Selected")
                            Dim i As Integer
                            Dim fMain As ADXOlForm1 = AdxOlFormsCollectionItem3.FormInstances(0)
                            fMain.SetProgress(fSelection.Count, "Processing ")
                            For i = 1 To fSelection.Count
                                Dim ThisEmail As Object = Nothing
                                Dim ThisMailItem As Outlook._MailItem = Nothing
                                Dim ThisUserProp As Outlook.UserProperty = Nothing
                                Dim ThisUserProps As Outlook.UserProperties = Nothing


                                ' Errors inside one item are logged here without the error dialog,
                                ' so a long selection is not interrupted by a single failure.
                                Try
                                    doSkip = False
                                    If fSelection.Count > 1 Then
                                        fMain.HandleProgress(i, "Processing ")
                                    End If
                                    ThisEmail = fSelection.Item(i)
                                    If Not ThisEmail Is Nothing Then
                                        MyDebug.HandleLogMsg("Message", "MoveSelectedEmailToJX", "Getting Item " & i & " Of " & fSelection.Count & " Items Selected")
                                        ' The item class is read late-bound so any selected item
                                        ' type can be tested without a cast; any class but mail
                                        ' is passed over without logging.
                                        Dim inClass As Integer = Convert.ToInt32(ThisEmail.GetType().InvokeMember("Class", System.Reflection.BindingFlags.GetProperty, Nothing, ThisEmail, Nothing))
                                        MyDebug.HandleLogMsg("Message", "MoveSelectedEmailToJX", "Checking item class")
                                        ' Only items whose late-bound `Class` equals `olMail` go
                                        ' on, and the `TryCast` below still guards against a
                                        ' wrapper that does not expose `MailItem`.
                                        If inClass = Outlook.OlObjectClass.olMail Then
                                            MyDebug.HandleLogMsg("Message", "MoveSelectedEmailToJX", "Item class is mail item")
                                            ThisMailItem = TryCast(ThisEmail, Outlook.MailItem)
                                            MyDebug.HandleLogMsg("Message", "MoveSelectedEmailToJX", "casted to mail item")
                                            If ThisMailItem Is Nothing Then
                                                MyDebug.HandleLogMsg("Message", "MoveSelectedEmailToJX", "Item " & i & " is not a MailItem...skipping")
                                                doSkip = True
                                            Else
                                                '' Check to see if we can get the userproperities
                                                Try
                                                    ThisUserProps = ThisMailItem.UserProperties
                                                Catch ex As Exception
                                                    doSkip = True                                           '' Skip this item...
                                                End Try
                                            End If

                                            If Not doSkip Then
                                                ' A token property whose value is above zero marks
                                                ' the mail as already filed, so it is skipped. A
                                                ' token of 0, or no token at all, lets the item be
                                                ' processed.
                                                If ThisUserProps.Item(s_TokenName) IsNot Nothing Then
                                                    ThisUserProp = ThisUserProps.Item(s_TokenName)
                                                    If ThisUserProp.Value > 0 Then
                                                        doSkip = True
                                                    End If
                                                End If
                                            End If

                                            If Not doSkip Then
                                                If MoveToNewAction Then
                                                    ' The `ClientID` user property is consulted only
                                                    ' when moving to a new action with no client passed
                                                    ' in.
                                                    If ClientID = 0 Then
                                                        MyDebug.HandleLogMsg("Message", "MoveSelectedEmailToJX", "Checking User Props")
                                                        '' If we are moving to NEW ACTION, and we aren't passing in a know ClientID
                                                        '' check to see if the user has changed the clientID via user properties

                                                        If ThisUserProps.Item("ClientID") IsNot Nothing Then
                                                            ThisUserProp = ThisUserProps.Item("ClientID")
                                                            ' `ClientID` is the method's own parameter, so once
                                                            ' one item supplies a value, that value stays in
                                                            ' effect for every later item in the same selection.
                                                            ClientID = ThisUserProp.Value                      '' Takes ClientID
                                                        End If

                                                    End If
                                                End If

                                                Dim ThisActionID As String = ""
                                                Dim ThisFromAddress As String = ""
                                                Dim ThisEmailID As String = ""
                                                Dim IsSentItem As Boolean = False

                                                ' Inside the folder named exactly "Sent Items",
                                                ' every item is treated as sent without asking a
                                                ' helper.
                                                If s_CurrentFolderName <> "Sent Items" Then
                                                    '' Check to see if the email is sent by the user.
                                                    If Is64BitOutlook Then
                                                        Dim pa As New clsPropAccessor
                                                        IsSentItem = pa.IsSentItem(ThisMailItem)
                                                    Else
                                                        Dim MAPIHelper As New clsMAPI
                                                        IsSentItem = MAPIHelper.IsSentItem(ThisMailItem)
                                                    End If
                                                Else
                                                    IsSentItem = True
                                                End If

                                                If IsSentItem Then
                                                    MyDebug.HandleLogMsg("Message", "MoveSelectedEmailToJX", "IsSentItem")
                                                    Dim EmailHandler1 As New EmailHandler(AddinModule.s_StoreIDSentItems, "OUT", "SentItems", ClientID)
                                                    EmailHandler1.OverRidePromptStatus = skippromptCID
                                                    If ClientID > 0 Then EmailHandler1.OverRideRouting = True

                                                    ' "BUTTON" is passed as the source of the request,
                                                    ' and the handler afterwards exposes the action id,
                                                    ' sender address and email id it produced.
                                                    EmailHandler1.HandleThisEmail(ThisMailItem, "BUTTON", False)

                                                    ThisActionID = EmailHandler1.ThisActionID
                                                    ThisFromAddress = EmailHandler1.ThisEmailAddress
                                                    ThisEmailID = EmailHandler1.ThisEmailID
                                                Else
                                                    MyDebug.HandleLogMsg("Message", "MoveSelectedEmailToJX", "InBox")
                                                    Dim EmailHandler1 As New EmailHandler(AddinModule.s_StoreIDInbox, "IN", "Inbox", ClientID)
                                                    EmailHandler1.OverRidePromptStatus = skippromptCID
                                                    If ClientID > 0 Then EmailHandler1.OverRideRouting = True

                                                    EmailHandler1.HandleThisEmail(ThisMailItem, "BUTTON", False)

                                                    ThisActionID = EmailHandler1.ThisActionID
                                                    ThisFromAddress = EmailHandler1.ThisEmailAddress
                                                    ThisEmailID = EmailHandler1.ThisEmailID
                                                End If

                                                ' The pane is updated only when the handler produced
                                                ' a sender address; an empty address means nothing
                                                ' is shown for this item.
                                                If ThisFromAddress <> "" Then fMain.HandleDisplay(ThisActionID, ThisFromAddress, True, ThisEmailID)
                                            End If
                                        End If
                                    End If
                                Catch ex As Exception
                                    MyDebug.HandleLogMsg("ERROR", "MoveSelectedEmailToJX", ex.Message & ControlChars.CrLf & ex.StackTrace)
                                Finally
                                    If ThisEmail IsNot Nothing Then
                                        ' Each per-item wrapper is released down to zero in
                                        ' `Finally`, so Outlook's references are dropped whether
                                        ' the item was filed, skipped or failed.
                                        Do While Marshal.ReleaseComObject(ThisEmail) > 0
                                        Loop
                                    End If
                                    If ThisMailItem IsNot Nothing Then
                                        Do While Marshal.ReleaseComObject(ThisMailItem) > 0
                                        Loop
                                    End If
                                    If ThisUserProp IsNot Nothing Then
                                        Do While Marshal.ReleaseComObject(ThisUserProp) > 0
                                        Loop
                                    End If
                                    If ThisUserProps IsNot Nothing Then
                                        Do While Marshal.ReleaseComObject(ThisUserProps) > 0
                                        Loop
                                    End If
                                End Try
                            Next
                        End If
                    End If
                    ' The manual client id is reset after the pass, so the client context set for
                    ' one message does not carry into the next one.
                    s_ClientIDManual = 0
                Catch ex As Exception
                    MyDebug.HandleLogMsg("ERROR", "MoveSelectedEmailToJX", ex.Message & ControlChars.CrLf & ex.StackTrace)
                    MyDebug.HandleError(ex, "MoveSelectedEmailToJX")
                Finally
                    If iCurrentFolder IsNot Nothing Then
                        Do While Marshal.ReleaseComObject(iCurrentFolder) > 0
                        Loop
                    End If
                    ' The selection, explorer and application are released once, after the whole
                    ' loop.
                    If fSelection IsNot Nothing Then Marshal.ReleaseComObject(fSelection)
                    If fExp IsNot Nothing Then Marshal.ReleaseComObject(fExp)
                    If fApp IsNot Nothing Then Marshal.ReleaseComObject(fApp)
                End Try
            End If
        End If
    End Sub

    ''' <summary>
    ''' Routes errors raised inside Add-in Express to the log and to the add-in's error handler,
    ''' labelled with the add-in's name.
    ''' </summary>
    Private Sub AddinModule_OnError(e As AddinExpress.MSO.ADXErrorEventArgs) Handles Me.OnError
        MyDebug.HandleLogMsg("ERROR", "AddinError", e.ADXError.Message & ControlChars.CrLf & e.ADXError.StackTrace)
        MyDebug.HandleError(e.ADXError, "Ixrenia Outlook Addin")
    End Sub

    Private Sub AddinModule_OnKeyDown(ByVal sender As Object, ByVal e As AddinExpress.MSO.ADXKeyDownEventArgs) Handles Me.OnKeyDown
        '' htis responds to key commands in the explorer.
        '' we dont want to capture delete, so propagate everything back to outlook
    End Sub

    Private Sub AddinModule_OnRegister(ByVal sender As Object, ByVal e As EventArgs) Handles Me.OnRegister
    End Sub

    ''' <summary>
    ''' Dispatches each window message code to the routine named in its case. Unknown codes fall
    ''' through `Case Else` and do nothing.
    ''' </summary>
    Private Sub AddinModule_OnSendMessage(ByVal sender As Object, ByVal e As AddinExpress.MSO.ADXSendMessageEventArgs) Handles Me.OnSendMessage
        MyDebug.HandleLogMsg("Event", "AddinModule_OnSendMessage", e.Message.ToString)
        Select Case e.Message
            Case ConstantsIPC.WMSendSetMessage
                ' The next queued XML is taken first, so that `HandleIPCCommand` with no dataset
                ' can act on it.
                ImplementationClass.TakeNextXML()
                HandleIPCCommand(Nothing)
            Case ConstantsIPC.WmSendFileMessage
                HandleFileWatcherCommand()
            Case ConstantsIPC.WmSendMoveToJx                        '' Move selected to JX
                ' Passing False for `MoveToNewAction` means the items' own `ClientID` properties
                ' are not read.
                MoveSelectedEmailToJX(False)
            Case ConstantsIPC.WmSendMoveToJxClientCtx                        '' Move selected to JX
                ' The client context comes from `s_ClientIDManual`, which `MoveSelectedEmailToJX`
                ' clears again after the pass.
                MoveSelectedEmailToJX(False, s_ClientIDManual)
            Case ConstantsIPC.WmSendMoveToNewAction
                MoveEmailToNewAction()
            Case ConstantsIPC.WmSendCheckOnline                        '' CheckOnline
                TestOffline()
            Case ConstantsIPC.WmSendCheckEmail                       '' TestEmail
                TestEmail()
            Case ConstantsIPC.WmSendKillDraft
                DeleteDraft()
            Case ConstantsIPC.WmSendCheckDb              '' Check DB Status
                ' After the connection test, the init timer is started at 100 ms only when
                ' initialisation is not yet complete and the timer is not already running. The
                ' empty `Then` branch covers the other cases.
                TestDBConnection(True)
                If s_InitIsComplete Or Timer_Init.Enabled Then
                Else
                    Timer_Init.Interval = 100
                    Timer_Init.Enabled = True
                End If
            Case ConstantsIPC.WmSendCheckGlobalEmail
                HandleGloblaEmailCall()
            Case ConstantsIPC.WmSendSecurityOn               '' SecurityManager ON
                HandleSecurityManager(True)
            Case ConstantsIPC.WmSendSecurityOff              '' SecurityManager OFF
                HandleSecurityManager(False)
            Case ConstantsIPC.WmSendDeleteDraft                '' Delete Draft Item
                DeleteDraft()
            Case ConstantsIPC.WmSendSyncUpdates
                '' Call HandleIPCMessage to pick up changes to contacts
                Dim theDS As New DataSet
                ' A one-row table with `SyncCommand` 1 is built. It is forwarded only when
                ' `tblOutlookContactsSync` holds at least one row with `Processed` equal to 0, so
                ' no sync command is sent when nothing is pending.
                Dim theDT As DataTable = theDS.Tables.Add("SyncContacts")

                theDT.Columns.Add("SyncCommand", GetType(Integer))
                theDT.Rows.Add(1)

                Dim theSQLCompact As New SQLCompact
                Dim mds As DataSet = theSQLCompact.GetDataSet("Select Top 1 Processed from tblOutlookContactsSync Where Processed=0", Nothing)
                If mds.Tables.Count > 0 Then
                    If mds.Tables(0).Rows.Count > 0 Then
                        HandleIPCCommand(theDS)
                    End If
                End If
            Case ConstantsIPC.WmSendPingOutlookForOpen                 '' Ping To check if outlook is open
                ' Disabling and re-enabling restarts the 60000 ms (60 second) countdown, so each
                ' ping pushes the next tick back by a full minute.
                TimerEssentialsSubscribe.Enabled = False
                TimerEssentialsSubscribe.Interval = 60000
                TimerEssentialsSubscribe.Enabled = True
            Case ConstantsIPC.WmSendMessageStart
                MyDebug.HandleLogMsg("Message", "StartUp", "WM_MYMESSAGES19")
                '' this disabled any incoming calls to check for emails to load
                '' we need to test the cache, and load any emails in there first
                '' then handle disabling or enabeling and closing the database
                '' depending on the results of testing the cache.
                IntMAPI()
            Case ConstantsIPC.WmSendStopTimerEssentialSubscribe
                TimerEssentialsSubscribe.Enabled = False
            Case ConstantsIPC.WmSendStartTimerEssentialSubscribe
                TimerEssentialsSubscribe.Interval = 60000
                TimerEssentialsSubscribe.Enabled = True
            Case ConstantsIPC.WmSendInitDuplexSyncProxy
                ' The configured provider name is lowered before comparison, so any casing of the
                ' expected value matches. `DynamicInvoke` runs `SendSubscriberCallForUpdates`
                ' synchronously on this thread.
                If GetConfigValue("OutlookDataProvider").ToLower = "ixrenia" Then
                    Dim updateThread As New DuplexSyncProxy.SendSubscriberCallForUpdates_Thread(AddressOf DuplexSyncProxy.SendSubscriberCallForUpdates)
                    updateThread.DynamicInvoke()
                End If
            Case ConstantsIPC.WmSendLoadEmailTemplateFromFileWatcher
                LoadEmailTemplateFromFileWatcher()
            Case ConstantsIPC.WmSendCheckLoopEmail
                LoopTestEmail()
            Case ConstantsIPC.WmSendUploadLoop
                ' Starts the upload loop timer with a 5000 ms (5 second) interval.
                HandleEmailTimer.Interval = 5000
                HandleEmailTimer.Enabled = True
            Case ConstantsIPC.WmSendFixNullEmails
                FixNullEmails()
            Case ConstantsIPC.WmSendCheckDuplexSyncProxy
                DuplexSyncProxy.SendSubscriberCallForUpdates()
            Case ConstantsIPC.WMSendStartIntMAPIBgwSentTimer
                ' The timer is disabled before the interval is set, so re-enabling always starts a
                ' fresh 10000 ms (10 second) wait.
                TimerOutlookSentItemsEvent.Enabled = False
                TimerOutlookSentItemsEvent.Interval = 10000
                TimerOutlookSentItemsEvent.Enabled = True
            Case ConstantsIPC.WmSendStartAuthorization
                ' The status is set to `AuthError` and pushed to the pane before the dialog opens.
                ' If a form named "frmAuthorize" is already open, `Exit Sub` leaves the whole
                ' handler, so only one authorization dialog is shown at a time.
                s_AddinDataProviderStatus = DataProviderStatus.AuthError
                If AdxOlFormsCollectionItem3.FormInstanceCount > 0 Then
                    DirectCast(AdxOlFormsCollectionItem3.FormInstances(0), ADXOlForm1).HandleDataProviderStatus(s_AddinDataProviderStatus)
                End If
                Dim authform As New frmAuthorize
                For Each thisform As Form In Application.OpenForms
                    If thisform.Name = "frmAuthorize" Then
                        Exit Sub
                    End If
                Next
                authform.ShowError()
                authform.ShowDialog()
            Case ConstantsIPC.WmSendAuthComplete
                If AdxOlFormsCollectionItem3.FormInstanceCount > 0 Then
                    DirectCast(AdxOlFormsCollectionItem3.FormInstances(0), ADXOlForm1).HandleDataProviderStatus(s_AddinDataProviderStatus)
                End If
                ' The pane always gets the current status, but MAPI initialisation is restarted
                ' only when authorization left the provider `Ready`.
                If s_AddinDataProviderStatus = DataProviderStatus.Ready Then IntMAPI()
            Case ConstantsIPC.WmSetInitImportCount
                ' Progress updates are ignored unless the provider is `Ready`.
                If s_AddinDataProviderStatus <> DataProviderStatus.Ready Then Exit Select
                Dim fMain As ADXOlForm1 = Nothing
                Try
                    Dim thebgwEmailHandling_Folder As String = ""
                    ' The background folder name is mapped to a progress label: "Inbox" shows
                    ' "Processing Inbox ", for example. Any other value leaves the label empty.
                    If bgwEmailHandling_Folder = "SentItems" Then
                        thebgwEmailHandling_Folder = "Processing Sent Items "
                    ElseIf bgwEmailHandling_Folder = "Inbox" Then
                        thebgwEmailHandling_Folder = "Processing Inbox "
                    ElseIf bgwEmailHandling_Folder = "processing" Then
                        thebgwEmailHandling_Folder = "Reprocessing orphaned emails "
                    ElseIf bgwEmailHandling_Folder = "uploading" Then
                        thebgwEmailHandling_Folder = "Resuming previous session "
                    End If
                    ' Any exception here, including the case where no pane instance exists, is
                    ' swallowed, so this progress message is simply dropped.
                    fMain = AdxOlFormsCollectionItem3.FormInstances(0)

                    ' The pane's total is set before the current count is shown against it.
                    fMain.ImportCountTotoal = bgwEmailHandling_Total
                    If s_AddinDataProviderStatus <> DataProviderStatus.Ready Then
                        fMain.HandleProgress(bgwEmailHandling_Total, "")
                    Else
                        fMain.HandleProgress(bgwEmailHandling_Current, thebgwEmailHandling_Folder)
                    End If
                Catch ex As Exception
                End Try
            Case ConstantsIPC.WmSendClearUserProperties
                ' The user must answer Yes before any properties are stripped from the selection.
                If MessageBox.Show("This will remove Ixrenia user properties from the selected emails (does not remove the token)" & vbCrLf & "Are you sure you want to do this?", "Ixrenia", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = System.Windows.Forms.DialogResult.Yes Then
                    ClearUserPropertiesFromSelected()
                End If
            Case ConstantsIPC.WmSendBgwSyncStreamSyncReply
                Dim fMain As ADXOlForm1 = Nothing
                ' The stream progress image is updated from `bgwStreamEmail_Current` and
                ' `bgwStreamEmail_Total` only while the provider is `Ready`. Errors are ignored.
                If s_AddinDataProviderStatus <> DataProviderStatus.Ready Then Exit Select
                Try
                    fMain = AdxOlFormsCollectionItem3.FormInstances(0)
                    If s_AddinDataProviderStatus <> DataProviderStatus.Ready Then
                        fMain.HandleProgress(bgwEmailHandling_Total, "")
                        fMain.SetBGWWorkingImage(0, 0)
                    Else
                        fMain.SetBGWWorkingImage(bgwStreamEmail_Current, bgwStreamEmail_Total)
                    End If
                Catch ex As Exception
                End Try


            Case Else
        End Select

    End Sub

    ''' <summary>
    ''' Restores a pending global-email run from the first line of `GlobalEmail.csv`, in the form
    ''' "count,subject". For "25,Status" the count becomes 25 and the subject "Status", and then
    ''' `HandleGloblaEmailCall` resumes the run. `s_FolderWatcherName` is joined directly to the
    ''' file name, so it must end with a path separator. A missing file, an empty line, a line
    ''' without a comma or a non-numeric count leaves the run untouched, and every error is
    ''' swallowed.
    ''' </summary>
    Private Sub CheckForGlobalEmailVaribles()
        Dim filePath As String = s_FolderWatcherName & "GlobalEmail.csv"
        Try
            If My.Computer.FileSystem.FileExists(filePath) Then
                Dim sr As New System.IO.StreamReader(filePath)
                Dim aLine As String = ""
                Try
                    aLine = sr.ReadLine
                    If Not aLine Is Nothing Then
                        If aLine <> "" Then
                            s_GlobalEmailCount = Split(aLine, ",")(0)
                            ' Only the text between the first and second comma is used, so a
                            ' subject containing a comma is cut short at that comma.
                            s_GlobalEmailSubject = Split(aLine, ",")(1)
                            MyDebug.HandleLogMsg("EVENT", "Calling Global Email", "Count " & s_GlobalEmailCount.ToString & ControlChars.CrLf & "Subject " & s_GlobalEmailSubject.ToString & ControlChars.CrLf & "Sent " & s_GlobalEmailCountSent)

                            HandleGloblaEmailCall()
                        End If
                    End If
                Catch ex As Exception
                Finally
                    ' The reader is closed in `Finally`, so the file is not left locked after a
                    ' bad line.
                    sr.Close()
                    sr.Dispose()
                End Try
            End If
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Saves the current global-email count and subject as the single line "count,subject" in
    ''' `GlobalEmail.csv`, replacing any earlier file. Errors from both the delete and the write are
    ''' swallowed, so a failed save leaves no file or the old one.
    ''' </summary>
    Private Sub WriteGlobalEmailVaribles()
        Dim filePath As String = s_FolderWatcherName & "GlobalEmail.csv"
        Try
            If My.Computer.FileSystem.FileExists(filePath) Then
                My.Computer.FileSystem.DeleteFile(filePath)
            End If
        Catch ex As Exception
        End Try

        Dim sw As StreamWriter = Nothing
        Try

            sw = New StreamWriter(filePath, False)
            sw.WriteLine(s_GlobalEmailCount & "," & s_GlobalEmailSubject)

        Catch ex As Exception
        Finally
            ' The writer is closed and disposed even when the write fails, which flushes the line
            ' and frees the file.
            If sw IsNot Nothing Then
                sw.Close()
                sw.Dispose()
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Decides whether the global-email run has finished, and returns True when the monitoring
    ''' timer can stay off. `TimerGlobalEmail` is always disabled on entry, so the caller must
    ''' re-enable it whenever False comes back.
    ''' </summary>
    Private Function HandleGlobalEmailCleanUp() As Boolean
        '' if everything is done, return true to the timer so it can disable the monitoring timer.

        Dim ReturnValue As Boolean = False

        TimerGlobalEmail.Enabled = False          '' we want to stop the timer, but until we need to restart it, we are just going to return

        ' With no subject there is no run in progress. True is returned at once and the counters
        ' are left as they are.
        If s_GlobalEmailSubject = "" Then
            Return True                 '' No global email...disable the timer
        End If

        ' The run is complete only when the processed count and the sent count have both reached
        ' `s_GlobalEmailCount`. With a count of 10, 10 processed and 9 sent, the result is False;
        ' once 10 are sent, it is True. `And` evaluates both conditions.
        If s_GlobalEmailCountProcessed >= s_GlobalEmailCount And s_GlobalEmailCount <= s_GlobalEmailCountSent Then
            '' then we should be done, and can notify the user
            If s_GlobalEmailCount > 1 Then
                MessageBox.Show("Successfully processed and sent all " & s_GlobalEmailCount.ToString & " Ixrenia Global Emails!", "Ixrenia Global Email", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
            ' Subject and counters are reset and the file deleted only once all emails are done, so
            ' the next tick keeps watching an unfinished run and a restart does not pick up a
            ' finished one.
            s_GlobalEmailSubject = ""     '' clearing this allows another global email 
            s_GlobalEmailCount = 0
            s_GlobalEmailCountProcessed = 0
            s_GlobalEmailCountSent = 0
            '' Deleting file GlobalEmail.csv incase we had up to 30 tries
            Dim filePath As String = s_FolderWatcherName & "GlobalEmail.csv"
            Try
                If My.Computer.FileSystem.FileExists(filePath) Then
                    My.Computer.FileSystem.DeleteFile(filePath)
                End If
            Catch ex As Exception
            End Try

            ReturnValue = True

        Else
            ReturnValue = False
        End If
        Return ReturnValue
    End Function


End Class
