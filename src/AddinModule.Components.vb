' Part of the Outlook add-in module: it builds the form regions, task pane, timers and background
' workers, registers the add-in with COM, and holds the module's shared state fields. TestOffline
' flips the shared s_RunningInTS flag, either dropping the inbox event connection or reading the
' inbox through GetEmailsForTerminalServer, and reports what happened in a message box.
' FixNullEmails takes the rows DataProvider returns for the current employee and resolves each
' EntryID to an Outlook item. It saves each item as a .msg file and records its folder, dates and
' sender in the local tblHandleEmailMoves table. Rows it cannot resolve are reported back through
' Email_FixNullEmails_NotFound, and ScanForMissingEmails runs afterwards.
Imports AddinExpress.MSO
Imports System.Runtime.InteropServices
Imports System.Data.SqlClient

Partial Public Class AddinModule
    Inherits ADXAddinModule


#Region " Component Designer generated code "

    ''' <summary>
    ''' InitializeComponent must run here, before any other member touches the timers, workers or
    ''' form items, since they are all created there.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Component Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
    End Sub

    'Required by the Component Designer

    Private m_fwPath As String = ""
    Private m_fwName As String = ""

    Private bgwEmailHandling_Total As Long = 0
    Private bgwEmailHandling_Folder As String = ""
    Private bgwEmailHandling_Current As Long = 0
    Private bgwStreamEmail_Current As Long = 0
    Dim m_Version As Integer = 0
    Dim startup_IntMAPI_hasRan As Boolean = False
    Dim m_HideForm As Boolean = True
    Dim SkipEvent As Boolean = False
    Private _EssentialsSDFConnection As String = ""
    Private m_ClientActionID As Long = 0
    Private CheckingGlobalEmail As Boolean = False
    Private AppIsLoading As Boolean = True
    ''' <summary>
    ''' Rebuilt at the start of every FixNullEmails run. It holds the EntryIDs already handled in
    ''' that run, so a second row with the same EntryID leaves isOK False and is reported as not
    ''' found.
    ''' </summary>
    Private FixedHandledIDs As List(Of String) = New List(Of String)
    Private runningInitMap As Boolean = False
    Private SMThreadRunning As Boolean = False
    Private JXMessageImUpSent As Boolean = False
    Private RanCheckForUpdate As Boolean = False
    Private NewMailEvent As Boolean = False
    Private SkipThisEmail As String = ""
    Private LastContact As String = ""
    Private RunManualCount As Integer = 0

    Private parent As ParentWindow = New ParentWindow()

    Private loadtestcount As Long = 0
    Private lockThis As [Object] = New [Object]()

    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(AddinModule))
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.adxOutlookEvents = New AddinExpress.MSO.ADXOutlookAppEvents(Me.components)
        Me.AdxOlFormsManager1 = New AddinExpress.OL.ADXOlFormsManager(Me.components)
        Me.AdxOlFormsCollectionItem1 = New AddinExpress.OL.ADXOlFormsCollectionItem(Me.components)
        Me.AdxOlFormsCollectionItem3 = New AddinExpress.OL.ADXOlFormsCollectionItem(Me.components)
        Me.AdxOlFormsCollectionItem4 = New AddinExpress.OL.ADXOlFormsCollectionItem(Me.components)
        Me.AdxOlFormsCollectionItem2 = New AddinExpress.OL.ADXOlFormsCollectionItem(Me.components)
        Me.AdxBuiltInControl1 = New AddinExpress.MSO.ADXBuiltInControl(Me.components)
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.AdxTaskPane1 = New AddinExpress.MSO.ADXTaskPane(Me.components)
        Me.TimerGlobalEmail = New System.Windows.Forms.Timer(Me.components)
        Me.TimerOutlookNewEmailEvent = New System.Windows.Forms.Timer(Me.components)
        Me.SecurityManager1 = New AddinExpress.Outlook.SecurityManager
        Me.TimerEssentialsSubscribe = New System.Windows.Forms.Timer(Me.components)
        Me.Timer_Init = New System.Windows.Forms.Timer(Me.components)
        Me.SentItemsTimer = New System.Windows.Forms.Timer(Me.components)
        Me.HandleEmailTimer = New System.Windows.Forms.Timer(Me.components)
        Me.bgwStreamEmail = New System.ComponentModel.BackgroundWorker
        Me.TimerOutlookSentItemsEvent = New System.Windows.Forms.Timer(Me.components)
        Me.bgwEmailHandling = New System.ComponentModel.BackgroundWorker
        Me.bgwStartup = New System.ComponentModel.BackgroundWorker
        '
        'ImageList1
        '
        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList1.Images.SetKeyName(0, "ixrenia.ico")
        '
        'adxOutlookEvents
        '
        '
        'AdxOlFormsManager1
        '
        Me.AdxOlFormsManager1.Items.Add(Me.AdxOlFormsCollectionItem1)
        Me.AdxOlFormsManager1.Items.Add(Me.AdxOlFormsCollectionItem3)
        Me.AdxOlFormsManager1.Items.Add(Me.AdxOlFormsCollectionItem4)
        Me.AdxOlFormsManager1.Items.Add(Me.AdxOlFormsCollectionItem2)
        Me.AdxOlFormsManager1.VisualStyle = AddinExpress.OL.ADXOlVisualStyle.olcxVS2010
        Me.AdxOlFormsManager1.SetOwner(Me)
        '
        'AdxOlFormsCollectionItem1
        '
        Me.AdxOlFormsCollectionItem1.AlwaysShowHeader = True
        Me.AdxOlFormsCollectionItem1.FormClassName = "PrivoRio.JXMail"
        Me.AdxOlFormsCollectionItem1.InspectorItemTypes = AddinExpress.OL.ADXOlInspectorItemTypes.olMail
        Me.AdxOlFormsCollectionItem1.InspectorLayout = AddinExpress.OL.ADXOlInspectorLayout.FormArea
        Me.AdxOlFormsCollectionItem1.IsHiddenStateAllowed = False
        Me.AdxOlFormsCollectionItem1.RestoreFromMinimizedState = True
        '
        'AdxOlFormsCollectionItem3
        '
        Me.AdxOlFormsCollectionItem3.AlwaysShowHeader = True
        Me.AdxOlFormsCollectionItem3.Cached = AddinExpress.OL.ADXOlCachingStrategy.CacheInstances
        Me.AdxOlFormsCollectionItem3.ExplorerItemTypes = AddinExpress.OL.ADXOlExplorerItemTypes.olMail
        Me.AdxOlFormsCollectionItem3.ExplorerLayout = AddinExpress.OL.ADXOlExplorerLayout.ModuleArea
        Me.AdxOlFormsCollectionItem3.FormClassName = "PrivoRio.ADXOlForm1"
        Me.AdxOlFormsCollectionItem3.IsHiddenStateAllowed = False
        '
        'AdxOlFormsCollectionItem4
        '
        Me.AdxOlFormsCollectionItem4.AlwaysShowHeader = True
        Me.AdxOlFormsCollectionItem4.FormClassName = "PrivoRio.ADXOlfrmCalendarItem"
        Me.AdxOlFormsCollectionItem4.InspectorItemTypes = AddinExpress.OL.ADXOlInspectorItemTypes.olAppointment
        Me.AdxOlFormsCollectionItem4.InspectorLayout = CType(1, AddinExpress.OL.ADXOlInspectorLayout)
        Me.AdxOlFormsCollectionItem4.IsHiddenStateAllowed = False
        Me.AdxOlFormsCollectionItem4.RestoreFromMinimizedState = True
        '
        'AdxOlFormsCollectionItem2
        '
        Me.AdxOlFormsCollectionItem2.AlwaysShowHeader = True
        Me.AdxOlFormsCollectionItem2.CloseButton = True
        Me.AdxOlFormsCollectionItem2.ExplorerItemTypes = AddinExpress.OL.ADXOlExplorerItemTypes.olAppointment
        Me.AdxOlFormsCollectionItem2.ExplorerLayout = CType((((AddinExpress.OL.ADXOlExplorerLayout.FormArea Or AddinExpress.OL.ADXOlExplorerLayout.Center) _
                    Or AddinExpress.OL.ADXOlExplorerLayout.NoWrappedFormIcon) _
                    Or AddinExpress.OL.ADXOlExplorerLayout.NoWrappedFormDescription), AddinExpress.OL.ADXOlExplorerLayout)
        Me.AdxOlFormsCollectionItem2.FormClassName = "PrivoRio.ADXOlfrmCalendarExplorer"
        Me.AdxOlFormsCollectionItem2.RestoreFromMinimizedState = True
        '
        'AdxBuiltInControl1
        '
        Me.AdxBuiltInControl1.CommandBar = Nothing
        Me.AdxBuiltInControl1.ControlTag = "d3389730-8bf3-4086-975b-35edee97e9ef"
        '
        'AdxTaskPane1
        '
        Me.AdxTaskPane1.ControlProgID = "PrivoRio.ucCalendarExplorer"
        Me.AdxTaskPane1.DockPositionRestrict = AddinExpress.MSO.ADXCTPDockPositionRestrict.ctpDockPositionRestrictNoChange
        Me.AdxTaskPane1.OutlookWindows = AddinExpress.MSO.ADXCTPOutlookWindow.olcwExplorer
        Me.AdxTaskPane1.SupportedApps = AddinExpress.MSO.ADXOfficeHostApp.ohaOutlook
        Me.AdxTaskPane1.Title = "Ixrenia Calendar Grid"
        Me.AdxTaskPane1.Visible = False
        '
        'SentItemsTimer
        '
        Me.SentItemsTimer.Interval = 300000
        '
        'HandleEmailTimer
        '
        Me.HandleEmailTimer.Interval = 10000
        '
        'bgwStreamEmail
        '
        Me.bgwStreamEmail.WorkerReportsProgress = True
        Me.bgwStreamEmail.WorkerSupportsCancellation = True
        '
        'bgwEmailHandling
        '
        Me.bgwEmailHandling.WorkerReportsProgress = True
        Me.bgwEmailHandling.WorkerSupportsCancellation = True
        '
        'bgwStartup
        '
        Me.bgwStartup.WorkerReportsProgress = True
        Me.bgwStartup.WorkerSupportsCancellation = True
        '
        'AddinModule
        '
        Me.AddinName = "PrivoRio"
        Me.RegisterForAllUsers = True
        Me.SupportedApps = AddinExpress.MSO.ADXOfficeHostApp.ohaOutlook
        Me.TaskPanes.Add(Me.AdxTaskPane1)

    End Sub
    ''' <summary>
    ''' Creates the container on demand, so callers get an object even if InitializeComponent has
    ''' not run yet.
    ''' </summary>
    Public Overrides Function GetContainer() As System.ComponentModel.IContainer
        If components Is Nothing Then
            components = New System.ComponentModel.Container
        End If
        GetContainer = components
    End Function

    ''' <summary>
    ''' COM registration calls this with the add-in type, and the work is handed to ADXRegister.
    ''' </summary>
    <ComRegisterFunctionAttribute()> _
    Public Shared Sub AddinRegister(ByVal t As Type)
        ADXAddinModule.ADXRegister(t)

    End Sub

    ''' <summary>
    ''' The unregistration counterpart of AddinRegister, handing the type to ADXUnregister.
    ''' </summary>
    <ComUnregisterFunctionAttribute()> _
    Public Shared Sub AddinUnregister(ByVal t As Type)
        ADXAddinModule.ADXUnregister(t)

    End Sub

    Public Overrides Sub UninstallControls()
        MyBase.UninstallControls()
    End Sub

#End Region

    ''' <summary>
    ''' Copies the Windows TerminalServerSession flag into the shared s_RunningInTS and returns it
    ''' boxed as Object.
    ''' </summary>
    Private Function SetTerminalServer() As Object
        s_RunningInTS = System.Windows.Forms.SystemInformation.TerminalServerSession
        Return s_RunningInTS
    End Function

    ''' <summary>
    ''' Toggles s_RunningInTS. When it is True, the inbox event connection is removed. When it is
    ''' False, the inbox is read through GetEmailsForTerminalServer. In both cases the result is
    ''' shown to the user.
    ''' </summary>
    Private Sub TestOffline()
        ' The message records the old value first, so a full run reads like "MAPI changed from
        ' True to False" followed by connection details.
        Dim sMessage As String = "MAPI changed from " & s_RunningInTS.ToString()

        If s_RunningInTS Then
            s_RunningInTS = False
            sMessage = sMessage & " to " & s_RunningInTS.ToString()
            If Not objInboxEvent Is Nothing Then
                sMessage = sMessage & vbCrLf & "Inbox object is set..."
                ' The connection is removed only if it is live, and the second IsConnected check
                ' reports whether RemoveConnection actually took effect.
                If objInboxEvent.IsConnected Then
                    sMessage = sMessage & vbCrLf & "Inbox object is Connected..."
                    objInboxEvent.RemoveConnection()
                    If objInboxEvent.IsConnected Then
                        sMessage = sMessage & vbCrLf & "Inbox object connection still active."
                    Else
                        sMessage = sMessage & vbCrLf & "Inbox object connection removed."
                    End If
                End If
            End If
        Else
            Dim olInboxFolder As Outlook.MAPIFolder = Nothing
            Dim objNameSpace As Outlook._NameSpace = Nothing
            Dim objApplication As Outlook._Application = OutlookApp.Application
            Try
                ' The flag is set before any Outlook call. If a later call throws, the flag still
                ' reads True, but the message stops after "to True" with no "Inbox event
                ' connected" line.
                s_RunningInTS = True
                sMessage = sMessage & " to " & s_RunningInTS.ToString()
                objNameSpace = objApplication.GetNamespace("MAPI")
                olInboxFolder = objNameSpace.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderInbox)
                ' The inbox StoreID is kept in shared state before GetEmailsForTerminalServer
                ' runs, passing the inbox and the string "[ReceivedTime]".
                s_StoreIDInbox = olInboxFolder.StoreID
                GetEmailsForTerminalServer(olInboxFolder, "[ReceivedTime]")
                sMessage = sMessage & vbCrLf & "Inbox event connected"
            Catch
            Finally
                ' Only the folder and namespace are released here. The Application reference taken
                ' from OutlookApp is left as it is.
                If Not olInboxFolder Is Nothing Then
                    Marshal.ReleaseComObject(olInboxFolder)
                End If
                If Not objNameSpace Is Nothing Then
                    Marshal.ReleaseComObject(objNameSpace)
                End If
            End Try
        End If

        ' Shown in both branches, and also after a swallowed error, so the text shows how far the
        ' steps got.
        MsgBox(sMessage, MsgBoxStyle.OkOnly)
    End Sub

    Private Sub FixNullEmails()
        Dim i As Long
        Dim objNameSpace As Outlook._NameSpace = Nothing
        Dim myItem As Outlook._MailItem = Nothing
        Dim _recipients As Outlook.Recipients = Nothing
        Dim _reply As Outlook.Recipients = Nothing
        Dim oSqlCompact As New SQLCompact

        Dim _InFolder As String = "Inbox"

        ' 1900-01-01 marks the date that does not apply. Received mail keeps it as SentOn, and
        ' sent mail keeps it as ReceivedOn.
        Dim _SentOn As DateTime = New DateTime(1900, 01, 01)
        Dim _ReceivedOn As DateTime = New DateTime(1900, 01, 01)
        Dim sSenderEmailAddress As String = ""
        Dim oEmailHandler As New EmailHandler
        Dim _total As Long = 0
        Dim frmProgress As ADXOlForm1 = Nothing

        Try

            'Try this for Emails
            FixedHandledIDs = New List(Of String)

            ' The lookup is scoped to the current employee through @EmpID.
            Dim _SqlParameterCollection As SqlParameterCollection = DataProvider.GetSqlParameterCollection
            _SqlParameterCollection.AddWithValue("@EmpID", s_EmpID)
            Dim _DataSet As DataSet = DataProvider.Email_FixNullEmails(_SqlParameterCollection)
            ' With no table or no rows, only the Finally block and ScanForMissingEmails run.
            If _DataSet.Tables.Count > 0 Then
                If _DataSet.Tables(0).Rows.Count > 0 Then
                    'Progress Bar
                    Try

                        ' The progress form is the first instance of form item 3. If that instance
                        ' or the call fails, frmProgress stays Nothing and progress updates are
                        ' skipped.
                        frmProgress = AdxOlFormsCollectionItem3.FormInstances(0)
                        _total = _DataSet.Tables(0).Rows.Count
                        frmProgress.SetProgress(_total, "Processing ")
                    Catch

                    End Try

                    ' The security manager is switched on before any Outlook item is opened and
                    ' switched off in Finally.
                    HandleSecurityManager(True)


                    objNameSpace = OutlookApp.GetNamespace("MAPI")
                    i = 0
                    For Each _DataRow As DataRow In _DataSet.Tables(0).Rows
                        Dim isOK As Boolean = False
                        ' The counter starts at 1 for progress. With 5 rows, HandleProgress
                        ' receives 1 through 5, and Finally sends 5 once more.
                        i = i + 1
                        ' Nothing the last row held is carried on: its item, recipients and reply
                        ' are released, and its sender is cleared.
                        If Not myItem Is Nothing Then Marshal.ReleaseComObject(myItem)
                        If Not _recipients Is Nothing Then Marshal.ReleaseComObject(_recipients)
                        If Not _reply Is Nothing Then Marshal.ReleaseComObject(_reply)
                        myItem = Nothing : _recipients = Nothing : _reply = Nothing : sSenderEmailAddress = ""
                        If Not frmProgress Is Nothing Then
                            frmProgress.HandleProgress(i, "Synchronizing ")
                        End If

                        Try
                            ' A failed lookup is swallowed, and myItem stays Nothing. The row then
                            ' falls through to the not-found report.
                            myItem = objNameSpace.GetItemFromID(_DataRow("EntryID"), System.Reflection.Missing.Value)

                            If Not FixedHandledIDs.Contains(myItem.EntryID) Then
                                isOK = True
                                FixedHandledIDs.Add(myItem.EntryID)
                            End If


                        Catch

                        End Try

                        If Not myItem Is Nothing Then

                            If isOK = True Then

                                ' The file name is the row's UIEmailID plus ".msg", so UIEmailID
                                ' 42 becomes "42.msg". It is appended directly to
                                ' s_FolderCloudSaveName, so that path must already end with a
                                ' separator.
                                Dim _MyFileName As String = _DataRow("UIEmailID") & ".msg"


                                'save as needs to have the complete path. 
                                'Cant use environ$("userprofile")

                                myItem.SaveAs(s_FolderCloudSaveName & _MyFileName, Outlook.OlSaveAsType.olMSG) 'save item to folder
                                _recipients = myItem.Recipients
                                ' Reply recipients are needed only when the sender address is not
                                ' read directly. If Reply fails, _reply stays Nothing.
                                If s_UseSenderEmailAddress = False Then
                                    Try
                                        _reply = myItem.Reply.Recipients
                                    Catch
                                    End Try


                                End If


                                'Test if sent item is sent item: the item itself tells, in
                                'whatever folder it lies and whatever that folder is called

                                If Not New clsPropAccessor().IsSentItem(myItem) Then


                                    ' This is the received-mail branch: ReceivedOn comes from the
                                    ' item, SentOn keeps the 1900 marker, and the folder is
                                    ' recorded as "Inbox".
                                    _SentOn = New DateTime(1900, 01, 01)
                                    _ReceivedOn = myItem.ReceivedTime
                                    _InFolder = "Inbox"


                                    ' The sender comes from the first reply recipient. If there is
                                    ' none, the address stays empty, because this branch has no
                                    ' fallback.
                                    If s_UseSenderEmailAddress = False Then

                                        If Not _reply Is Nothing Then
                                            If _reply.Count > 0 Then
                                                sSenderEmailAddress = oEmailHandler.SMTPAddress(_reply.Item(1).AddressEntry)
                                            End If
                                        End If

                                    Else
                                        ' For Outlook 2007 the address is taken from the
                                        ' SenderEmailAddress string through SMTPAddressOld. Other
                                        ' versions pass the Sender object to SMTPAddress. In both
                                        ' cases Nothing is turned into "".
                                        If s_OutlookVersionYear = "2007" Then
                                            sSenderEmailAddress = oEmailHandler.SMTPAddressOld(CObj(myItem).SenderEmailAddress) ' if there is a temp sender email address get it first
                                            If sSenderEmailAddress Is Nothing Then
                                                sSenderEmailAddress = ""
                                            End If
                                        Else
                                            sSenderEmailAddress = oEmailHandler.SMTPAddress(CObj(myItem).Sender)
                                            If sSenderEmailAddress Is Nothing Then
                                                sSenderEmailAddress = ""
                                            End If
                                        End If

                                    End If
                                Else
                                    'is sent
                                    _ReceivedOn = New DateTime(1900, 01, 01)
                                    ' This is the sent-mail branch: SentOn comes from the item,
                                    ' ReceivedOn keeps the 1900 marker, and the folder is recorded
                                    ' as "Sent Items".
                                    _SentOn = myItem.SentOn
                                    _InFolder = "Sent Items"

                                    If s_UseSenderEmailAddress = False Then
                                        If Not _reply Is Nothing AndAlso _reply.Count > 0 Then
                                            sSenderEmailAddress = oEmailHandler.SMTPAddress(_reply.Item(1).AddressEntry)

                                        Else
                                            sSenderEmailAddress = ""
                                        End If
                                    Else

                                        If s_OutlookVersionYear = "2007" Then
                                            sSenderEmailAddress = oEmailHandler.SMTPAddressOld(CObj(myItem).SenderEmailAddress) ' if there is a temp sender email address get it first
                                            If sSenderEmailAddress Is Nothing Then
                                                sSenderEmailAddress = ""
                                            End If

                                        Else
                                            sSenderEmailAddress = oEmailHandler.SMTPAddress(CObj(myItem).Sender)
                                            If sSenderEmailAddress Is Nothing Then
                                                sSenderEmailAddress = ""
                                            End If
                                        End If
                                    End If
                                    ' Only sent mail falls back to s_CurrentUserAddress when no
                                    ' sender address was found.
                                    If sSenderEmailAddress = "" Then
                                        sSenderEmailAddress = s_CurrentUserAddress
                                    End If
                                End If
                                ' A row is inserted only if the local store has no entry for this
                                ' UIEmailID, so rerunning the method adds no duplicates.
                                ' UIRecordID is stored as ClientID.
                                If Not oSqlCompact.EmailExistsByEmailID(_DataRow("UIEmailID")) Then
                                    Dim _SQL As String
                                    _SQL = "Insert Into tblHandleEmailMoves (EmailID, ActionID, ClientID, EmpID, ReceivedOn, InFolder, SentOn, Senderemailaddress)"
                                    _SQL = _SQL & " Values (@EmailID, @ActionID, @ClientID, @EmpID, @ReceivedOn, @InFolder, @SentOn, @Senderemailaddress)"
                                    Dim _InsertParameters As SqlParameterCollection = DataProvider.GetSqlParameterCollection
                                    With _InsertParameters
                                        .AddWithValue("@EmailID", _DataRow("UIEmailID"))
                                        .AddWithValue("@ActionID", _DataRow("UIActionID"))
                                        .AddWithValue("@ClientID", _DataRow("UIRecordID"))
                                        .AddWithValue("@EmpID", _DataRow("UIEmpID"))
                                        .AddWithValue("@ReceivedOn", _ReceivedOn)
                                        .AddWithValue("@InFolder", _InFolder)
                                        .AddWithValue("@SentOn", _SentOn)
                                        .AddWithValue("@Senderemailaddress", sSenderEmailAddress)
                                    End With

                                    oSqlCompact.ExecuteSQL(_SQL, _InsertParameters)

                                End If
                                isOK = True
                            End If
                        End If

                        ' Rows whose item could not be opened, or whose EntryID was already
                        ' handled in this run, are sent back by EntryID.
                        If isOK = False Then


                            Dim _NotFoundParameters As SqlParameterCollection = DataProvider.GetSqlParameterCollection
                            With _NotFoundParameters
                                .AddWithValue("@EntryID", _DataRow("EntryID"))

                            End With
                            DataProvider.Email_FixNullEmails_NotFound(_NotFoundParameters)

                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            ' Any exception ends the whole loop, so later rows are neither processed nor reported.
            ' The error is only logged, and Finally still runs.
            MyDebug.HandleLogMsg("ERROR", "FixNullEmails", ex.Message & vbCrLf & ex.StackTrace)
        Finally
            HandleSecurityManager(False)
            If Not objNameSpace Is Nothing Then
                ' Unlike the single release per row inside the loop, each remaining reference here
                ' is released until its count reaches zero.
                While (Marshal.ReleaseComObject(objNameSpace) > 0)
                End While
            End If
            If Not myItem Is Nothing Then
                While (Marshal.ReleaseComObject(myItem) > 0)
                End While
            End If
            If Not _recipients Is Nothing Then
                While (Marshal.ReleaseComObject(_recipients) > 0)
                End While
            End If
            If Not _reply Is Nothing Then
                While (Marshal.ReleaseComObject(_reply) > 0)
                End While
            End If
            If Not frmProgress Is Nothing Then
                ' The bar is set to the total, so it shows completion even when the loop stopped
                ' early.
                frmProgress.HandleProgress(_total, "Synchronizing ")
            End If

        End Try
        ' This call is outside the Try block, so it runs after every outcome, including a logged
        ' error.
        ScanForMissingEmails()
    End Sub
End Class
