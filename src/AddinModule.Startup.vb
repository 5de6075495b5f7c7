Imports System.Reflection
Imports System.Runtime.InteropServices
Imports System.Security.Permissions
Imports AddinExpress.MSO
Imports System.Runtime.CompilerServices

Imports System.IO
Imports System.ComponentModel
Imports System.Threading
Imports System.Net.Security
Imports System.Net
Imports System.configuration
Imports System.xml
Imports System.IO.Directory
Imports System.ServiceModel

Partial Public Class AddinModule
    Inherits AddinExpress.MSO.ADXAddinModule

    Private Sub adxOutlookEvents_Startup(sender As Object, e As EventArgs) Handles adxOutlookEvents.Startup
        Dim _StartupDelayMS As String = getConfigValue("StartupDelay")
        Dim _msec As Long = 5000

        ' A missing or non-numeric StartupDelay keeps the 5000 ms default.
        If Not String.IsNullOrEmpty(_StartupDelayMS) AndAlso IsNumeric(_StartupDelayMS) Then
            _msec = CLng(_StartupDelayMS)
        End If

        Dim _StartupInitOnAutoDiscoverCompleteValue As String = getConfigValue("StartupInitOnAutoDiscoverComplete")
        Dim _StartupInitOnAutoDiscoverComplete As Boolean = False
        If Not String.IsNullOrEmpty(_StartupInitOnAutoDiscoverCompleteValue) Then _StartupInitOnAutoDiscoverComplete = CBool(_StartupInitOnAutoDiscoverCompleteValue)

        ' The email timers return early while this is False.
        s_InitIsComplete = False
        ' Init waits for the delay only when the connection mode is 0 or the auto-discover
        ' wait is off. In every other case Timer_Init is not started here.
        If OutlookApp.Session.ExchangeConnectionMode = Outlook.OlExchangeConnectionMode.olNoExchange Then
            Timer_Init.Interval = _msec
            Timer_Init.Enabled = True
        ElseIf (_StartupInitOnAutoDiscoverComplete = False) Then 'https://learn.microsoft.com/en-us/office/client-developer/outlook/mapi/mapi-events
            Timer_Init.Interval = _msec
            Timer_Init.Enabled = True
        End If

        Try
            If (AdxOlFormsCollectionItem3.FormInstanceCount > 0) Then
                Dim frm As ADXOlForm1 = AdxOlFormsCollectionItem3.FormInstances(0)
                ' The pane shows Waiting until Timer_Init_Tick has run.
                s_AddinDataProviderStatus = DataProviderStatus.Waiting
                frm.HandleDataProviderStatus(s_AddinDataProviderStatus)
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub adxOutlookEvents_SyncEnd(sender As Object, syncObject As Object) Handles adxOutlookEvents.SyncEnd
        'Someone on StackOverflow assured me that the syncEnd Event is just as reliable as NewMail,
        'which appears to be accurate, but I am going to double-check everything against other sources
        'which I trust more.  Anyway, this is a huge win in terms of avoiding CPU chugging problems!
        If Not (s_GlobalEmailSubject = "") Then
            MyDebug.HandleLogMsg("Event", "SyncEnd", "")
            MyBase.SendMessage(WM_MYMESSAGES13, IntPtr.Zero, IntPtr.Zero)
        End If
    End Sub

    Private Sub TimerOutlookNewEmailEvent_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TimerOutlookNewEmailEvent.Tick
        'Is SyncEnd triggered during a MAPI sync?  Assuming that it is tripping constantly and that we need blocking logic 
        'I was getting plenty of re-entrancy problems prior to installing Switch.Vb, but I haven't seen problems since 

        If bgwEmailHandling.IsBusy Or s_InitIsComplete = False Then
            'If any conditions are true, just return;
            '1.)The Outlook event can be buggy, so only process if the bw is not already busy
            '2.) If the MAPI store has not been fully inited, then by the time it does init the app will crash
            Exit Sub
        End If

        Dim _CurrentUserName As String = CurrentInstance.OutlookProfileName
        ' The guards above leave the timer running, so a skipped tick is retried. Once a scan
        ' is prepared, the timer stays off until something re-enables it.
        TimerOutlookNewEmailEvent.Enabled = False

        Dim args As New Dictionary(Of String, Object)
        args.Add("TimeColumn", "[ReceivedTime]")
        args.Add("StoreID", s_StoreIDInbox)
        args.Add("InorOut", "IN")
        args.Add("InFolder", "Inbox")
        ' The file names include the profile name, so each Outlook profile keeps its own time
        ' and ID list.
        args.Add("TheFile", (s_FolderLastTS & _CurrentUserName & "TSLastProcessed.csv"))
        args.Add("LastScannedIDs", (s_FolderLastTS & _CurrentUserName & "TSLastProcessedCollection.csv"))
        PrepEmailHandlingBW(args)


    End Sub

    Private Sub TimerOutlookSentItemsEvent_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TimerOutlookSentItemsEvent.Tick
        If (bgwEmailHandling.IsBusy = True) Then Exit Sub

        If s_InitIsComplete = False Then
            'By the time it does init the app will crash, temporary disable timers until it does!
            Exit Sub
        End If

        TimerOutlookSentItemsEvent.Enabled = False
        Dim _CurrentUserName As String = CurrentInstance.OutlookProfileName

        Dim args As New Dictionary(Of String, Object)
        args.Add("TimeColumn", "[SentOn]")
        args.Add("StoreID", s_StoreIDSentItems)
        args.Add("InorOut", "OUT")
        args.Add("InFolder", "SentItems")
        args.Add("TheFile", (s_FolderLastTS & _CurrentUserName & "TSLastProcessedSent.csv"))
        args.Add("SentItems", "Sent")
        args.Add("LastScannedIDs", (s_FolderLastTS & _CurrentUserName & "TSLastProcessedSentCollection.csv"))
        PrepEmailHandlingBW(args)


    End Sub

    Private Sub TimerEssentialsSubscribe_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TimerEssentialsSubscribe.Tick

        Try
            'Janky code because ending an Outlook thread causes Outlook to crash, instead of just shutting down the thread
            If s_ContactSyncOption = "ON" Then
                ' The subscription is sent only while the channel is closed, so later ticks
                ' retry after a failure.
                If DuplexSyncProxy.ChannelIsOpen() = False Then
                    'This is the slow part of the addon that can block it entirely if one of the triggers causes an error
                    'Has to happen away from the main thread because the SubscribeAddIn() call can block indefinitely
                    Dim SendSub As New DuplexSyncProxy.SendSubscription_Thread(AddressOf DuplexSyncProxy.SendSubscribtion)

                    'note that if a thd is not explicitly specfied, then then default is te main UI thd
                    SendSub.DynamicInvoke()
                End If
            End If
        Catch ex As Exception

        End Try

    End Sub

    Private Sub m_objFolderWatcher_Renamed(sender As Object, e As RenamedEventArgs) Handles m_objFolderWatcher.Renamed

    End Sub

    Private Sub AdxOlFormsManager1_OnInitialize() Handles AdxOlFormsManager1.OnInitialize

    End Sub
    Private Sub Timer_Init_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer_Init.Tick
        ' The timer is disabled first so that it acts as a one-shot. The modal dialogs below
        ' would otherwise let it tick again while they are open.
        Timer_Init.Enabled = False

        Try
            MyDebug.HandleLogMsg("Message", "StartUp", "Startup Function Timer_Init_Tick")
            Trace.WriteLine(Date.Now.ToString() & " - Timer_Init_Tick")
            If OKToIntMAPI() Then
                Dim _FolderWatcherName As String = FolderWatcherName

                Dim _sslValidator As New SSLValidator()
                ' This sets the protocol for the whole process, before any service call is
                ' made.
                System.Net.ServicePointManager.SecurityProtocol = System.Net.SecurityProtocolType.Tls12

                ' The authorise dialog is shown only while unauthorised and not already in
                ' AuthError. If the dialog is cancelled, IntMAPI is not called and the status
                ' is left unchanged.
                If (DataProvider.IsAuthorized = False AndAlso s_AddinDataProviderStatus <> DataProviderStatus.AuthError) Then
                    Dim _frmAuthorize As New frmAuthorize
                    Dim result As DialogResult = _frmAuthorize.ShowDialog()

                    If (result = DialogResult.OK) Then

                        IntMAPI()

                        s_AddinDataProviderStatus = DataProviderStatus.Ready

                        Dim _EssentialsOptions As New EssentialsOptions()
                        _EssentialsOptions.ShowDialog()
                    End If

                    Try
                        If (AdxOlFormsCollectionItem3.FormInstanceCount > 0) Then
                            Dim frm As ADXOlForm1 = AdxOlFormsCollectionItem3.FormInstances(0)
                            frm.HandleDataProviderStatus(s_AddinDataProviderStatus)
                        End If
                    Catch ex As Exception
                        MyDebug.HandleLogMsg("ERROR", "StartUp Timer_Init_Tick", ex.Message & vbCrLf & ex.StackTrace)
                    End Try
                Else
                    IntMAPI()

                End If
            Else
                ' This ends the whole host Outlook process, not just the add-in.
                Process.GetCurrentProcess.Kill()
            End If
        Catch ex As Exception
            MyDebug.HandleLogMsg("ERROR", "StartUp", ex.Message & vbCrLf & ex.StackTrace)
            MyDebug.HandleError(ex, "Timer_Init_Tick")
        End Try

        ' This is cleared on every path, including failures.
        AppIsLoading = False
    End Sub

#Region "Start and Quit"

    ''' <summary>
    ''' Facts about the host that need no settings: COM parts beside the DLL, terminal server,
    ''' mail editor, Outlook's version year and bitness.
    ''' </summary>
    Private Sub AddinModule_AddinStartupComplete(ByVal sender As Object, ByVal e As EventArgs) Handles Me.AddinStartupComplete
        Try
            MyDebug.HandleLogMsg("Message", "StartUp", "AddinStartupComplete")
            registeredFiles = New System.Collections.SortedList
            RegisterCOMComponents()
            SetTerminalServer()
            MailEditorType()
            Select Case Split(OutlookApp.Version, ".")(0)
                Case "11" : s_OutlookVersionYear = "2003"
                Case "12" : s_OutlookVersionYear = "2007"
                Case "14" : s_OutlookVersionYear = "2010"
                Case "15" : s_OutlookVersionYear = "2013"
                Case "16" : s_OutlookVersionYear = "2016"
            End Select
            ' The add-in runs inside Outlook, so Outlook's bitness is this process's.
            Is64BitOutlook = Environment.Is64BitProcess
        Catch ex As Exception
            MyDebug.HandleLogMsg("ERROR", "StartUp", ex.Message & vbCrLf & ex.StackTrace)
            MyDebug.HandleError(ex, "AddinModule_AddinStartupComplete")
        End Try
    End Sub

    ''' <summary>
    ''' Outlook's MAPI session must answer before the add-in starts; False ends Outlook.
    ''' </summary>
    Private Function OKToIntMAPI() As Boolean
        Dim olNS As Outlook._NameSpace = Nothing
        Dim olInbox As Outlook.MAPIFolder = Nothing
        Try
            olNS = OutlookApp.GetNamespace("MAPI")
            olInbox = olNS.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderInbox)
            Return olInbox IsNot Nothing
        Catch ex As Exception
            MyDebug.HandleLogMsg("ERROR", "OKToIntMAPI", ex.Message & vbCrLf & ex.StackTrace)
            Return False
        Finally
            If olInbox IsNot Nothing Then Marshal.ReleaseComObject(olInbox)
            If olNS IsNot Nothing Then Marshal.ReleaseComObject(olNS)
        End Try
    End Function

    ''' <summary>
    ''' The add-in's start once the folders and the data provider exist (Timer_Init, messages 19
    ''' and 31): the mail stores and user, the Ixrenia program, the watched folder and its
    ''' Configuration.xml, requests left while Outlook was closed, then the pane's status. Later
    ''' calls only test the database and show the status again.
    ''' </summary>
    Private Sub IntMAPI()
        Dim olNS As Outlook._NameSpace = Nothing
        Dim olInbox As Outlook.MAPIFolder = Nothing
        Dim olSent As Outlook.MAPIFolder = Nothing
        Try
            MyDebug.HandleLogMsg("Message", "StartUp", "IntMAPI")
            If Not startup_IntMAPI_hasRan Then
                startup_IntMAPI_hasRan = True
                olNS = OutlookApp.GetNamespace("MAPI")
                olInbox = olNS.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderInbox)
                olSent = olNS.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderSentMail)
                s_StoreIDInbox = olInbox.StoreID
                s_StoreIDSentItems = olSent.StoreID
                Try
                    s_CurrentUserAddress = olNS.CurrentUser.Address & ""
                Catch ex As Exception
                    MyDebug.HandleLogMsg("Message", "IntMAPI", "No current user address: " & ex.Message)
                End Try
                ' Online mode (800 and up) is Exchange without the local cache.
                s_ExchangeCachedModeOff = OutlookApp.Session.ExchangeConnectionMode >= Outlook.OlExchangeConnectionMode.olOnline

                objInboxEvent = New OutlookItemsEventsInbox(Me)
                objInboxEvent.ConnectTo(olInbox, True)

                GetIxreniaPath()
                WatchFolderInit()
                If My.Computer.FileSystem.FileExists(FolderWatcherName & "Configuration.xml") Then
                    HandleConfiguration()
                Else
                    TestDBConnection(False)
                End If
                CheckForMissedRequest()
            Else
                TestDBConnection(False)
            End If

            If AdxOlFormsCollectionItem3.FormInstanceCount > 0 Then
                CType(AdxOlFormsCollectionItem3.FormInstances(0), ADXOlForm1).HandleDataProviderStatus(s_AddinDataProviderStatus)
            End If
        Catch ex As Exception
            MyDebug.HandleLogMsg("ERROR", "IntMAPI", ex.Message & vbCrLf & ex.StackTrace)
            MyDebug.HandleError(ex, "IntMAPI")
        Finally
            If olSent IsNot Nothing Then Marshal.ReleaseComObject(olSent)
            If olInbox IsNot Nothing Then Marshal.ReleaseComObject(olInbox)
            If olNS IsNot Nothing Then Marshal.ReleaseComObject(olNS)
        End Try
    End Sub

    ''' <summary>
    ''' EntryID of the default Sent Items folder.
    ''' </summary>
    Private Function GetDefaultSentItems() As String
        Dim olNS As Outlook._NameSpace = Nothing
        Dim olSent As Outlook.MAPIFolder = Nothing
        Try
            olNS = OutlookApp.GetNamespace("MAPI")
            olSent = olNS.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderSentMail)
            Return olSent.EntryID
        Finally
            If olSent IsNot Nothing Then Marshal.ReleaseComObject(olSent)
            If olNS IsNot Nothing Then Marshal.ReleaseComObject(olNS)
        End Try
    End Function

    ''' <summary>
    ''' Clean-up at Quit: timers off, the watched folder and the folder listeners let go, the IPC
    ''' server and its channel file removed, the COM parts unregistered.
    ''' </summary>
    Private Sub KillThis()
        Try
            MyDebug.HandleLogMsg("Message", "Quit", "KillThis")
            For Each t As System.Windows.Forms.Timer In New System.Windows.Forms.Timer() {Timer1, TimerGlobalEmail, TimerOutlookNewEmailEvent, TimerEssentialsSubscribe, Timer_Init, SentItemsTimer, HandleEmailTimer, TimerOutlookSentItemsEvent}
                t.Enabled = False
            Next
            If m_objFolderWatcher IsNot Nothing Then
                m_objFolderWatcher.EnableRaisingEvents = False
                m_objFolderWatcher.Dispose()
                m_objFolderWatcher = Nothing
            End If
            If objInboxEvent IsNot Nothing AndAlso objInboxEvent.IsConnected Then objInboxEvent.RemoveConnection()
            If objSentItemsEvent IsNot Nothing AndAlso objSentItemsEvent.IsConnected Then objSentItemsEvent.RemoveConnection()
            If objContactEvents IsNot Nothing AndAlso objContactEvents.IsConnected Then objContactEvents.RemoveConnection()
            Server.KillServer()
            Server.KillIPCConfigFile()
            UnregisterCOMComponents()
        Catch ex As Exception
            MyDebug.HandleLogMsg("ERROR", "KillThis", ex.Message & vbCrLf & ex.StackTrace)
            MyDebug.HandleError(ex, "KillThis")
        End Try
    End Sub

#End Region

    Private Sub UpdateLastProcessedSent()
        Try


            Dim _CurrentUserName As String = CurrentInstance.OutlookProfileName
            Dim _TheFile As String = s_FolderLastTS & _CurrentUserName & "TSLastProcessedSent.csv"

            ' Date.MaxValue means that no sent time is pending. It is reset after the write
            ' attempt, so a pending time is written at most once even if the write fails.
            If s_SentItemsEventHanledTime <> Date.MaxValue Then
                ' An existing file is overwritten, but a missing file is never created here.
                If My.Computer.FileSystem.FileExists(_TheFile) Then
                    'Also - due to obscure timing issues, the file can get deletes just before the save
                    'To avoid a ridiculous error pop-up dialog, the file must be surrounded with a Try/Catch
                    Dim sw As StreamWriter = Nothing
                    Try

                        sw = New StreamWriter(_TheFile, False)

                        'Obscure timing issues can cause the file to get deleted just before this write happens
                        'resulting with a catastrophic MS pop-up error box unless we protect it with a Try/Catch Finally block
                        sw.WriteLine(s_SentItemsEventHanledTime & "," & 1 & "," & 1)

                    Catch ex As Exception 'avoid catastrophic pop-up messages

                    Finally
                        If Not sw Is Nothing Then
                            sw.Close()
                            sw.Dispose()
                        End If
                    End Try

                End If
                s_SentItemsEventHanledTime = Date.MaxValue

            End If
        Catch ex As Exception
            MyDebug.HandleLogMsg("ERROR", "UpdateLastProcessedSent", "ERROR " & ex.Message & vbCrLf & ex.StackTrace)
        End Try
    End Sub

    Private Sub SentItemsTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SentItemsTimer.Tick

        If bgwEmailHandling.IsBusy Then Exit Sub

        'ReStarts the timer if the outbox contains any items.
        'This prevents email processing until it empties.
        SentItemsTimer.Enabled = False

        ' Processing goes ahead when the outbox is empty or the sent event was already
        ' handled. Otherwise the timer is re-enabled below and the check repeats on the next
        ' tick.
        If Not (GetOutboxItemCount() > 0 And Not s_SentItemsEventHanled) Then
            If Not s_SentItemsEventHanled Then
                'wire up a sentItemsEvent Monitors
                Dim _MAPIfolder As Outlook.MAPIFolder = Nothing
                Dim nspMAPI As Outlook._NameSpace = Nothing

                Try
                    MyDebug.HandleLogMsg("Event", "SentItemsTimer_Tick", "SentItemsTimer has fired and is detaching attaching the sent items event listener")

                    If (s_SentItemsEventHanledTime <> Date.MaxValue) Then
                        UpdateLastProcessedSent()
                    End If
                    ' The sent items scan is re-armed before the event listener is
                    ' reconnected.
                    TimerOutlookSentItemsEvent.Enabled = True

                    If (Not objSentItemsEvent Is Nothing) Then
                        objSentItemsEvent.RemoveConnection()
                    Else
                        'Declare the Sent Items Folder here, and the calling library on the main UI Thread...
                        objSentItemsEvent = New OutlookItemsEventsSentItems(Me)
                    End If

                    nspMAPI = OutlookApp.GetNamespace("MAPI")
                    _MAPIfolder = nspMAPI.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderSentMail)
                    objSentItemsEvent.ConnectTo(_MAPIfolder, True)

                Catch ex As Exception
                    MyDebug.HandleLogMsg("ERROR", "SentItemsTimer_Tick", "ERROR " & ex.Message & vbCrLf & ex.StackTrace)

                Finally
                    ' Do not forget to release used COM objects and set to Nothing
                    If Not _MAPIfolder Is Nothing Then
                        Marshal.ReleaseComObject(_MAPIfolder)
                    End If
                    If Not nspMAPI Is Nothing Then
                        Marshal.ReleaseComObject(nspMAPI)
                    End If

                End Try
            End If
        Else
            SentItemsTimer.Enabled = True
        End If

    End Sub

    Private Sub AdxCommandBarButton1_Click(ByVal sender As Object)
        Dim olInspector As Outlook.Inspector = OutlookApp.ActiveInspector()
        Dim mail As Outlook.MailItem = CType(olInspector.CurrentItem, Outlook.MailItem)
        mail.Save()
    End Sub

    Protected Sub DoAsyncWork()
    End Sub

    Private Class ParentWindow
        Implements IWin32Window

        Public ReadOnly Property Handle As IntPtr Implements System.Windows.Forms.IWin32Window.Handle
            Get
                ' The handle is read afresh each time, so it is whichever window is in front
                ' at that moment.
                Return New IntPtr(GetForegroundWindow)
            End Get
        End Property
    End Class

    Private Function GetOutboxItemCount() As Long
        Dim _OutboxItemCount As Long = 0
        Dim olNameSpace As Outlook._NameSpace = Nothing
        Dim olFolder As Outlook.MAPIFolder = Nothing
        Dim olItems As Outlook.Items = Nothing

        Try
            olNameSpace = OutlookApp.GetNamespace("MAPI")
            olFolder = olNameSpace.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderOutbox)
            olItems = olFolder.Items
            _OutboxItemCount = olItems.Count


        Catch ex As Exception
            MyDebug.HandleLogMsg("ERROR", "handleRetryEmails", "ERROR " & ex.Message & vbCrLf & ex.StackTrace)
        Finally
            HandleSecurityManager(False)
            ' Do not forget to release used COM objects and set to Nothing
            If Not olNameSpace Is Nothing Then
                ' The count is released down to zero, and the object must not be used after
                ' this.
                Do While Marshal.ReleaseComObject(olNameSpace) > 0
                Loop
            End If
            If Not olFolder Is Nothing Then
                Do While Marshal.ReleaseComObject(olFolder) > 0
                Loop
            End If
            If Not olItems Is Nothing Then
                Do While Marshal.ReleaseComObject(olItems) > 0
                Loop
            End If
        End Try

        Return _OutboxItemCount
    End Function

    Private Sub handleRetryEmails()
        Dim processEmails As New EmailHandler
        Dim olNameSpace As Outlook._NameSpace = Nothing
        Dim olMail As Outlook._MailItem = Nothing

        Try
            ' Retries run only while Ready. Otherwise the missed entries are not fetched at
            ' all.
            If (s_AddinDataProviderStatus = DataProviderStatus.Ready) Then
                'This function handles finding and processing retry emails.
                Dim dsEmailEntries As DataSet = DataProvider.HandleMissedEmails()

                ' An empty result set, with no table or no rows, ends here without touching
                ' Outlook.
                If (dsEmailEntries.Tables.Count > 0) Then
                    If (dsEmailEntries.Tables(0).Rows.Count > 0) Then
                        HandleSecurityManager(True)
                        olNameSpace = OutlookApp.GetNamespace("MAPI")
                        Dim users As New List(Of String)

                        For Each dr As DataRow In dsEmailEntries.Tables(0).Rows
                            ' Each distinct EntryID is handled once. Every distinct EntryID,
                            ' whether it could be opened or not, goes to MissedEmailsCleanup
                            ' below.
                            If Not users.Contains(dr.Item("EntryID")) Then
                                users.Add(dr.Item("EntryID"))
                                olMail = Nothing
                                Try
                                    olMail = CType(olNameSpace.GetItemFromID(dr.Item("EntryID")), Outlook._MailItem)
                                Catch ex As Exception
                                    MyDebug.HandleLogMsg("ERROR", "handleRetryEmails", "ERROR " & ex.Message & vbCrLf & ex.StackTrace)
                                End Try
                                If Not olMail Is Nothing Then
                                    Dim EmailHandler As New EmailHandler(s_StoreIDInbox, "IN", "Inbox", 0)
                                    'This Dim is needed so we have a sParent - that is used to control the lng Parent
                                    EmailHandler.HandleThisEmail(olMail, "EVENT", True)
                                End If
                            End If
                        Next

                        DataProvider.MissedEmailsCleanup(users)
                    End If
                End If
            End If
        Catch ex As Exception
            MyDebug.HandleLogMsg("ERROR", "handleRetryEmails", "ERROR " & ex.Message & vbCrLf & ex.StackTrace)
        Finally
            HandleSecurityManager(False)
            ' Do not forget to release used COM objects and set to Nothing
            If Not olNameSpace Is Nothing Then
                Do While Marshal.ReleaseComObject(olNameSpace) > 0
                Loop
            End If
            If Not olMail Is Nothing Then
                Do While Marshal.ReleaseComObject(olMail) > 0
                Loop
            End If
        End Try

    End Sub

    Private Sub HandleEmailTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles HandleEmailTimer.Tick

        ' The timer is switched off only once the worker has started. While the worker is
        ' busy, the next tick simply tries again.
        If Not (bgwStreamEmail.IsBusy) Then
            bgwStreamEmail.RunWorkerAsync()
            HandleEmailTimer.Enabled = False
        End If
    End Sub

    Private Sub bgwStreamEmail_DoWork(ByVal sender As System.Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles bgwStreamEmail.DoWork
        Try
            Dim DirectoryName As String = s_FolderCloudSaveName
            Dim DirInfo As New System.IO.DirectoryInfo(DirectoryName)
            Dim Files() As System.IO.FileInfo = DirInfo.GetFiles("*.msg")
            Dim fCount As Long = Files.Length
            bgwStreamEmail_Running = True

            Dim collCount As Long = 0
            For Each file In Files
                collCount += 1
                ' Cancelling or an AuthError stops the loop before the next file is sent.
                If (bgwStreamEmail.CancellationPending = True) Or (s_AddinDataProviderStatus = DataProviderStatus.AuthError) Then
                    Exit For
                End If

                DataProvider.Email_Stream(file.Name, file.FullName)
                ' The total is set only inside the loop, so an empty folder leaves the
                ' previous value in place.
                bgwStreamEmail_Total = fCount
                ' The file count is passed, not a percentage. With 3 files the reports are 1,
                ' 2 and 3.
                bgwStreamEmail.ReportProgress(collCount)
            Next
        Catch ex As Exception
            MyDebug.HandleLogMsg("ERROR", "DoWork", ex.Message & vbCrLf & ex.StackTrace)
        End Try

    End Sub

    Private Sub bgwStreamEmail_ProgressChanged(ByVal sender As System.Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs) Handles bgwStreamEmail.ProgressChanged
        bgwStreamEmail_Current = e.ProgressPercentage
        CurrentInstance.SendMessage(WM_MYMESSAGES34, IntPtr.Zero, IntPtr.Zero)
    End Sub
    ' This event handler deals with the results of the
    ' background operation.
    Private Sub bgwStreamEmail_RunWorkerCompleted(ByVal sender As System.Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles bgwStreamEmail.RunWorkerCompleted
        ' This runs after every stream pass, on the thread that completes the worker.
        handleRetryEmails()
        If startupFileList.Count > 0 Then
            startupFileList.Clear()
        End If
        ' One past the total is a value that no progress report can reach, because reports
        ' stop at the total.
        bgwStreamEmail_Current = bgwStreamEmail_Total + 1
        bgwStreamEmail_Running = False

        CurrentInstance.SendMessage(WM_MYMESSAGES34, IntPtr.Zero, IntPtr.Zero)
    End Sub

    Private Sub adxOutlookEvents_SyncStart(sender As Object, syncObject As Object) Handles adxOutlookEvents.SyncStart

    End Sub


    Private Sub PrepEmailHandlingBW(ByVal args As Dictionary(Of String, Object))
        Dim stw As Stopwatch = New Stopwatch()
        stw.Start()
        Dim olFolder As Outlook.MAPIFolder = Nothing
        Dim olNaspace As Outlook._NameSpace = Nothing
        Dim olMail As Object = Nothing
        olNaspace = OutlookApp.GetNamespace("MAPI")
        HandleSecurityManager(True)

        'Delcare the Inbox folder
        If args.Item("InorOut").ToString() = "OUT" Then
            olFolder = olNaspace.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderSentMail)
        Else
            olFolder = olNaspace.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderInbox)
        End If

        'Grab the LastProcessed.CSV file and fetch the last date processed
        Dim sr As System.IO.StreamReader = Nothing
        Dim olItems As Outlook.Items = Nothing
        Dim ItemsRestrict As New List(Of Outlook.MailItem)
        Dim Events_olIitems As Outlook.Items = Nothing

        Try
            Dim LastDate As String = ""
            Dim _outline As String
            Try
                sr = New System.IO.StreamReader(args.Item("TheFile").ToString())
                _outline = sr.ReadLine()
            Catch ex As Exception
            Finally
                If sr IsNot Nothing Then
                    sr.Close()
                    sr.Dispose()
                End If
            End Try

            Dim _EntryIDs As New List(Of String)


            Dim _BulkIDs As String = ""
            Try
                'evil code because if someone deletes the file after we test if it exists - but before we open it, we lose...
                'So we need to check for an error here, or create a CYA download verificator...
                If My.Computer.FileSystem.FileExists(args.Item("LastScannedIDs").ToString()) Then
                    sr = New System.IO.StreamReader(args.Item("LastScannedIDs").ToString())
                    _BulkIDs = sr.ReadLine()
                    If Not _BulkIDs Is Nothing Then
                        If Not _BulkIDs = "" Then
                            If _BulkIDs.Contains(",") Then
                                Dim x As String() = _BulkIDs.Split(",")
                                For Each Item As String In x
                                    _EntryIDs.Add(Item)
                                Next
                            Else
                                _EntryIDs.Add(_BulkIDs)
                            End If
                        End If
                    End If
                End If
            Catch ex As Exception

            Finally
                If sr IsNot Nothing Then
                    sr.Close()
                    sr.Dispose()
                End If
            End Try

            'Parse the testline from above to get datestamp and the UniqueEntryIDs 
            If Not _outline Is Nothing Then
                If Not _outline = "" Then
                    ' The first line of TheFile is read as "time,count,...". Only the first
                    ' field becomes LastDate. If the file is missing, or its first line is
                    ' empty or has no comma, nothing is scanned and no worker is started.
                    If _outline.Contains(",") Then
                        LastDate = Split(_outline, ",")(0)
                        Dim _NumProcessedLast As String = Split(_outline, ",")(1)

                        'Because Outlook must be able to restrict on a query on a datestamp without seconds
                        Dim sDateTime As String = args.Item("TimeColumn") & " >= '" & Format(CDate(LastDate).AddMinutes(-1), "M/d/yyyy h:mm tt").ToString() & "'"
                        args.Add("LastDate", LastDate)

                        Try
                            Events_olIitems = olFolder.Items
                        Catch ex As Exception

                        End Try

                        If Not Events_olIitems Is Nothing Then
                            Dim numItems As Long = Events_olIitems.Count
                            olItems = Events_olIitems.Restrict(sDateTime)

                            'sort the search results & Process files in a FIFO stack by sort order
                            olItems.Sort(args.Item("TimeColumn"))
                            'Select New Items Not On The LLast

                            If Not olItems Is Nothing Then
                                If olItems.Count > 0 Then
                                    ' Outlook Items collections are 1-based.
                                    For i = 1 To olItems.Count
                                        olMail = olItems.Item(i)
                                        ' Class is read by late binding because a folder can
                                        ' hold any kind of Outlook item. Only items whose
                                        ' Class is olMail are collected.
                                        Dim _mailClass As Integer = Convert.ToInt32(olMail.GetType().InvokeMember("Class", Reflection.BindingFlags.GetProperty, Nothing, olMail, Nothing))
                                        If _mailClass = Outlook.OlObjectClass.olMail Then
                                            ' EntryIDs written by the previous run are skipped
                                            ' here, which absorbs the one-minute overlap of the
                                            ' filter. An empty or missing ID file means every
                                            ' mail item in the window is taken.
                                            If Not _EntryIDs.Contains(olMail.EntryID) Then
                                                'if this is on the first entry it just overwrite the existing entry ID with the current on - no biggie - just one extra process
                                                ItemsRestrict.Add(olMail)
                                            End If
                                        End If
                                    Next
                                    bgwEmailHandling_Total = ItemsRestrict.Count
                                    bgwEmailHandling_Folder = args.Item("InFolder").ToString()

                                    ' The items are handed to the worker as live Outlook
                                    ' objects, and this method's Finally does not release
                                    ' them.
                                    args.Add("ItemsRestrict", ItemsRestrict)
                                    ' The worker starts only while Ready. Otherwise the
                                    ' collected items are not processed, and the calling timer
                                    ' was already disabled and is not re-enabled here.
                                    If (s_AddinDataProviderStatus = DataProviderStatus.Ready) Then
                                        Try
                                            Dim frm As ADXOlForm1 = AdxOlFormsCollectionItem3.FormInstances(0)
                                            frm.SetProgress(bgwEmailHandling_Total, "Processing ")
                                        Catch ex As Exception

                                        End Try
                                        bgwEmailHandling.RunWorkerAsync(args)
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            MyDebug.HandleLogMsg("ERROR", "PrepEmailHandlingBW", "ERROR " & ex.Message & vbCrLf & ex.StackTrace)
        Finally
            ' ReleaseComObject is repeated until the count reaches zero, which fully detaches
            ' the wrapper. No other reference to the same object in this process may be used
            ' afterwards.
            If Not Events_olIitems Is Nothing Then
                Do While Marshal.ReleaseComObject(Events_olIitems) > 0
                Loop
            End If

            If Not olFolder Is Nothing Then
                Do While Marshal.ReleaseComObject(olFolder) > 0
                Loop
            End If

            If Not olNaspace Is Nothing Then
                Do While Marshal.ReleaseComObject(olNaspace) > 0
                Loop
            End If
        End Try

        Trace.WriteLine("PrepEmailHandlingBW Total Time: " & stw.ElapsedMilliseconds)
    End Sub

    Private Sub bgwEmailHandling_DoWork(ByVal sender As System.Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles bgwEmailHandling.DoWork

        Dim args As Dictionary(Of String, Object) = TryCast(e.Argument, Dictionary(Of String, Object))

        HandleSecurityManager(True)
        Dim EmailHandler As New EmailHandler()
        Dim sSeparator = ""
        Dim _BulkEntryID As String = ""
        Dim ItemsRestrict As List(Of Outlook.MailItem) = TryCast(args.Item("ItemsRestrict"), List(Of Outlook.MailItem))
        Dim _olitems As Outlook.Items = Nothing
        Dim _UserProperties As Outlook.UserProperties = Nothing
        Dim _olMail As Outlook._MailItem = Nothing
        Dim _Item As Object = Nothing

        Try
            ' ItemsRestrict is zero-based while this loop counts from 1, hence the i - 1
            ' below. ReportProgress receives the item number, not a percentage, and the pane
            ' reads it against bgwEmailHandling_Total.
            For i = 1 To ItemsRestrict.Count
                ' The loop stops as soon as the status leaves Ready or a cancel is requested.
                ' IDs handled up to that point are still written after the loop.
                If (s_AddinDataProviderStatus <> DataProviderStatus.Ready Or bgwEmailHandling.CancellationPending = True) Then
                    Exit For
                End If

                bgwEmailHandling.ReportProgress(i)

                Dim _ItemIsBeingProcessed As Boolean = False
                _Item = Nothing

                Try
                    _Item = ItemsRestrict(i - 1)
                Catch ex As Exception

                End Try

                If Not _Item Is Nothing Then
                    Dim _mailClass As Integer = Convert.ToInt32(_Item.GetType().InvokeMember("Class", Reflection.BindingFlags.GetProperty, Nothing, _Item, Nothing))
                    EmailHandler = New EmailHandler(args.Item("StoreID"), args.Item("InorOut"), args.Item("InFolder"), 0)

                    If _mailClass = Outlook.OlObjectClass.olMail Then
                        Try
                            _olMail = _Item

                            Try
                                ' If UserProperties cannot be read, the item is treated as
                                ' already being processed. It is not handled and its ID is not
                                ' recorded, so a later scan can pick it up while it is still
                                ' inside the time window.
                                _UserProperties = _olMail.UserProperties
                            Catch ex As Exception
                                _ItemIsBeingProcessed = True
                            End Try

                            If _ItemIsBeingProcessed = False Then
                                Dim _LastProcessedEntryID = _olMail.EntryID
                                EmailHandler.HandleThisEmail(_olMail, "EVENT", True)
                                ' This builds a comma-separated list with no leading comma,
                                ' because sSeparator stays empty until the first ID is added.
                                ' For example, "A" becomes "A,B" after the second item.
                                _BulkEntryID = _BulkEntryID & sSeparator & _LastProcessedEntryID

                                If sSeparator = "" Then sSeparator = ","
                            End If

                        Catch ex As Exception

                        End Try
                    Else
                        EmailHandler.ManualReadUpdateLastProcessed(args.Item("LastDate"), "nonolMailItem")
                    End If
                End If

            Next

            ' The ID file is overwritten with only this run's IDs, so it always holds the
            ' latest batch. A run that handled no item leaves the previous list in place.
            If Not (_BulkEntryID = "") Then
                My.Computer.FileSystem.WriteAllText(args.Item("LastScannedIDs").ToString(), _BulkEntryID, False)
            End If

        Catch ex As Exception

        Finally
            ' Do not forget to release used COM objects and set to Nothing
            If Not _olitems Is Nothing Then
                Do While Marshal.ReleaseComObject(_olitems) > 0
                Loop
            End If

            If Not _UserProperties Is Nothing Then
                Do While Marshal.ReleaseComObject(_UserProperties) > 0
                Loop
            End If

            If Not _olMail Is Nothing Then
                Do While Marshal.ReleaseComObject(_olMail) > 0
                Loop
            End If

            If Not _Item Is Nothing Then
                Do While Marshal.ReleaseComObject(_Item) > 0
                Loop
            End If
        End Try
    End Sub

    Private Sub bgwEmailHandling_ProgressChanged(ByVal sender As System.Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs) Handles bgwEmailHandling.ProgressChanged
        bgwEmailHandling_Current = e.ProgressPercentage
        CurrentInstance.SendMessage(WM_MYMESSAGES32, IntPtr.Zero, IntPtr.Zero)
    End Sub
    ' This event handler deals with the results of the
    ' background operation.
    Private Sub bgwEmailHandling_RunWorkerCompleted(ByVal sender As System.Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles bgwEmailHandling.RunWorkerCompleted
        Try
            'Called to update the UI 
            bgwEmailHandling_Current = bgwEmailHandling_Total
            CurrentInstance.SendMessage(WM_MYMESSAGES32, IntPtr.Zero, IntPtr.Zero)
        Catch ex As Exception

        End Try
    End Sub

    Private Sub bgwStartup_DoWork(ByVal sender As System.Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles bgwStartup.DoWork
    End Sub

    Private Sub bgwStartup_ProgressChanged(ByVal sender As System.Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs) Handles bgwStartup.ProgressChanged
        bgwStreamEmail_Current = e.ProgressPercentage
        CurrentInstance.SendMessage(WM_MYMESSAGES34, IntPtr.Zero, IntPtr.Zero)
    End Sub
    ' This event handler deals with the results of the
    ' background operation.
    Private Sub bgwStartup_RunWorkerCompleted(ByVal sender As System.Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles bgwStartup.RunWorkerCompleted
        startupFileList.Clear()
        ' This uses the same one-past-total marker as the stream worker.
        bgwStreamEmail_Current = bgwStreamEmail_Total + 1

        'Pop this here so it runs only at startup...
        ScanForMissingEmails()


        CurrentInstance.SendMessage(WM_MYMESSAGES34, IntPtr.Zero, IntPtr.Zero)
    End Sub

End Class
