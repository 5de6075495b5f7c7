' Scans an Outlook folder for mail newer than a time stored in a per-profile CSV file and passes
' each message to EmailHandler. The rest of the add-in module records the Outlook version, brings
' windows to the front, reads app settings, and picks a data provider once and caches it. It also
' sets up a folder watcher whose rename events are stored in module fields and then signalled with
' WM_MYMESSAGES2. The CSV path is built from s_FolderLastTS, which is filled by the
' FolderWatcherName getter or setter. GetIxreniaPath and ProcessOpenByUser fill IxreniaPID and
' s_IxreniaPath, which SendMessageToIxrenia reads before it starts the executable.
Imports System.IO
Imports AddinExpress.MSO
Imports AddinExpress.OL
Imports System.Runtime.InteropServices
Imports Outlook = Microsoft.Office.Interop.Outlook
Imports System.Threading
Imports SharedInterface
Imports mshtml
Imports Microsoft.Office.Interop.Word
Imports PrivoRio.OutlookStuff
Imports System.ServiceModel
Imports System.Configuration
Imports PrivoRio.IxreniaServiceReference
Imports System.Timers
Imports PrivoRio.IxreniaSecurityServReference
Imports System.Data.SqlServerCe
Imports PrivoRio.SharedConstants
Imports Microsoft.Win32
Imports PrivoRio.CommonFunctions
Imports System.Reflection

Partial Class AddinModule
    Inherits AddinExpress.MSO.ADXAddinModule

#Region "Handle Outlook Events"

#Region "Email Handling"

    ''' <summary>
    ''' Scans olFolder in ascending time order, starting one minute before the first CSV field, and
    ''' gives each mail item to a fresh EmailHandler. Any TimeColumn other than "[ReceivedTime]"
    ''' selects sent-mail mode, which means the "Sent" file suffix, the sent-items store and SentOn
    ''' for skipped items. The security manager is on for the whole scan, and the COM references are
    ''' released in the Finally block.
    ''' </summary>
    Private Sub GetEmailsForTerminalServer(ByRef olFolder As Outlook.MAPIFolder, Optional ByVal TimeColumn As String = "[ReceivedTime]")
        'This is the approved way to process emails as we can run into the issue where some sent emails fail to download with IMAP accounts
        If AppIsLoading Then Exit Sub

        ' t becomes the file-name suffix, so Inbox scans and sent scans keep separate
        ' last-processed files.
        Dim t As String = ""
        If TimeColumn <> "[ReceivedTime]" Then t = "Sent"
        MyDebug.HandleLogMsg("Event", "GetEmailsForTerminalServer For " & TimeColumn, "Email Handling is " & s_EmailHandling)

        ' The flag is raised before any work. It is cleared on every exit below, including the
        ' missing-file exit, the Finally block and the path where the branch is skipped.
        oIntManReadRunning = True
        Dim UserName As String = ""
        ' A sent scan runs even when s_EmailHandling is "OFF". Only the Inbox scan is switched off
        ' by that value.
        If s_EmailHandling <> "OFF" Or t = "Sent" Then
            UserName = AddinExpress.MSO.ADXAddinModule.CurrentInstance.OutlookProfileName
            Dim oEmailHandler As New EmailHandler
            ' For example, profile "Main" in a sent scan with s_FolderLastTS "C:\X\" gives
            ' "C:\X\MainTSLastProcessedSent.csv". s_FolderLastTS must already end with a
            ' backslash, which the FolderWatcherName getter guarantees.
            Dim sFileName As String = s_FolderLastTS & UserName & "TSLastProcessed" & t & ".csv"
            MyDebug.HandleLogMsg("Message", "GetEmailsForTerminalServer For " & TimeColumn, "Looking For " & sFileName)

            ' With this set to 1, the outer J loop runs exactly once.
            Dim ItemsToProcessToSize As Integer = 1
            Dim HandlingMsg As String = ""
            If TimeColumn <> "[ReceivedTime]" Then
                ' This handler is used only to seed a missing file. A new handler for the same
                ' store is created for each item inside the loop.
                oEmailHandler = New EmailHandler(s_StoreIDSentItems, "OUT", "SentItems", 0)
                HandlingMsg = "Processing Sent Items "
            Else
                oEmailHandler = New EmailHandler(s_StoreIDInbox, "IN", "Inbox", 0)
                HandlingMsg = "Processing Inbox "
            End If

            ' When the file is missing, ManualReadUpdateLastProcessed is called with the current
            ' time and the existence check is repeated. If the file is still absent, the scan
            ' stops before touching Outlook.
            If Not My.Computer.FileSystem.FileExists(sFileName) Then
                oEmailHandler.ManualReadUpdateLastProcessed(Now(), "1234")
                If Not My.Computer.FileSystem.FileExists(sFileName) Then
                    MyDebug.HandleLogMsg("EXIT", "GetEmailsForTerminalServer For " & TimeColumn, "File Not Found " & sFileName)
                    oIntManReadRunning = False
                    Exit Sub
                End If
            End If
            MyDebug.HandleLogMsg("Message", "GetEmailsForTerminalServer For " & TimeColumn, "Reading " & sFileName)

            Dim olItems As Outlook.Items = Nothing
            Dim olallItems As Outlook.Items = Nothing
            Dim olItemProps As Outlook.UserProperties = Nothing
            Dim Mi As Outlook._MailItem = Nothing
            Dim o As Object = Nothing
            ' The security manager is switched on here, and the outer Finally switches it off, so
            ' every path past this point restores it.
            HandleSecurityManager(True)

            Dim fr As StreamReader = Nothing
            Try
                Dim s As String = ""
                Try
                    ' Only the first line is read. The inner Finally closes the reader even when
                    ' reading throws, and in that case s stays "" and the method logs that no data
                    ' was found.
                    fr = New StreamReader(sFileName)
                    s = fr.ReadLine()
                Catch ex As Exception
                    MyDebug.HandleLogMsg("ERROR", "GetEmailsForTerminalServer For " & TimeColumn, "Reading " & sFileName & vbCrLf & "Exception Message: " & ex.Message)
                Finally
                    If fr IsNot Nothing Then
                        fr.Close()
                        fr.Dispose()
                    End If
                End Try
                ' ReadLine returns Nothing for an empty file, so an empty file and a failed read
                ' both end in the "No Data Found" log.
                If s IsNot Nothing AndAlso s <> "" Then
                    MyDebug.HandleLogMsg("Message", "GetEmailsForTerminalServer For " & TimeColumn, "Loading " & sFileName)
                    ' A first line without a comma is ignored silently and no items are processed.
                    If s.Contains(",") Then
                        Dim FirstItm As String = Split(s, ",")(0)
                        ' The first field is parsed with CDate, moved back one minute and
                        ' formatted without seconds. For example, a stored time of 10:30:45 AM
                        ' gives a filter of ">= '… 10:29 AM'". A field that CDate cannot parse
                        ' throws, and the outer Catch logs it.
                        Dim sFilter As String = TimeColumn & " >= '" & Format(CDate(FirstItm).AddMinutes(-1), "M/d/yyyy h:mm tt").ToString & "'"
                        For J As Integer = 1 To ItemsToProcessToSize
                            Dim readItemCount As Integer
                            Dim frmProg As ADXOlForm1
                            Try
                                ' If reading Items throws, olallItems is still Nothing on this
                                ' first pass, and the next line leaves the loop.
                                olallItems = olFolder.Items
                            Catch ex2 As Exception
                                MyDebug.HandleLogMsg("ERROR", "GetEmailsForTerminalServer For " & TimeColumn, "Error getting folder items:" & ex2.Message)
                            End Try
                            If olallItems Is Nothing Then Exit For
                            ' Restrict keeps only items at or after the filter time. Sort on the
                            ' same column is ascending by default, so the oldest items are handled
                            ' first.
                            olItems = olallItems.Restrict(sFilter)
                            olItems.Sort(TimeColumn)
                            readItemCount = olItems.Count
                            MyDebug.HandleLogMsg("Message", "GetEmailsForTerminalServer For " & TimeColumn, "Found " & readItemCount.ToString & " Items with " & sFilter)

                            frmProg = Nothing
                            Try
                                ' The progress form is optional. When no instance exists, indexing
                                ' throws, the exception is swallowed and frmProg stays Nothing, so
                                ' the progress calls below are skipped.
                                frmProg = AdxOlFormsCollectionItem3.FormInstances(0)
                                frmProg.SetProgress(readItemCount, "Processing ")
                            Catch ex As Exception

                            End Try

                            For i As Integer = 1 To readItemCount
                                Dim timer2 As Stopwatch = New Stopwatch()
                                timer2.Start() 'Start the timer
                                ' If the provider status leaves MS_OK partway through, the
                                ' progress bar is set to full and the loop stops. The remaining
                                ' items are left for a later scan.
                                If s_AddinDataProviderStatus <> AddinDataProviderStatusCode.MS_OK Then
                                    If frmProg Is Nothing Then Exit For
                                    frmProg.HandleProgress(readItemCount, HandlingMsg)
                                    Exit For
                                Else
                                    If frmProg IsNot Nothing Then
                                        frmProg.HandleProgress(i, HandlingMsg)
                                    End If
                                End If

                                Dim HasUserProperty As Boolean = False
                                o = Nothing
                                ' Outlook Items collections are 1-based, which is why i runs from
                                ' 1 to Count.
                                o = olItems.Item(i)
                                If o IsNot Nothing Then

                                    If TimeColumn = "[ReceivedTime]" Then
                                        ' A new handler is created for each item, so no
                                        ' per-message state carries over between items.
                                        oEmailHandler = New EmailHandler(s_StoreIDInbox, "IN", "Inbox", 0)
                                    Else
                                        oEmailHandler = New EmailHandler(s_StoreIDSentItems, "OUT", "SentItems", 0)
                                    End If
                                    ' Non-mail items, such as meeting requests or reports, are not
                                    ' handled. They only record the CSV's original first time with
                                    ' the marker "nonolMailItem".
                                    If TypeOf o Is Outlook._MailItem Then
                                        Try
                                            Mi = DirectCast(o, Outlook.MailItem)
                                            Try
                                                ' HasUserProperty becomes True only when reading
                                                ' UserProperties throws. Such an item is not
                                                ' handled; its own time and EntryID are written as
                                                ' last processed so that the scan moves past it.
                                                olItemProps = Mi.UserProperties
                                            Catch ex7 As Exception
                                                HasUserProperty = True
                                            End Try

                                            If HasUserProperty = False Then
                                                oEmailHandler.HandleThisEmail(CType(Mi, Outlook.MailItem), "EVENT", True)
                                                ' HandleThisEmail releases the item it is given.
                                                o = Nothing
                                            Else
                                                If TimeColumn = "[ReceivedTime]" Then
                                                    oEmailHandler.ManualReadUpdateLastProcessed(Mi.ReceivedTime, Mi.EntryID)
                                                    MyDebug.HandleLogMsg("Message", "GetEmailsForTerminalServer - Inbox", "Item " & i.ToString & " of " & readItemCount.ToString & " Has user property " & s_TokenName & vbCrLf & "Skipping this email...")
                                                Else
                                                    oEmailHandler.ManualReadUpdateLastProcessed(Mi.SentOn, Mi.EntryID)
                                                    MyDebug.HandleLogMsg("Message", "GetEmailsForTerminalServer - SentItems", "Item " & i.ToString & " of " & readItemCount.ToString & " Has user property " & s_TokenName & vbCrLf & "Skipping this email...")
                                                End If
                                            End If
                                        Catch ex3 As Exception
                                            MyDebug.HandleLogMsg("ERROR", "GetEmailsForTerminalServer Handling Email For " & TimeColumn, ex3.Message)
                                        End Try
                                    Else
                                        ' This records FirstItm, the time originally read from the
                                        ' file, not the time of the current item.
                                        oEmailHandler.ManualReadUpdateLastProcessed(CType(FirstItm, Date), "nonolMailItem")
                                    End If

                                    timer2.Stop()
                                    Trace.WriteLine("Handle Time: " & CStr(timer2.ElapsedMilliseconds))
                                    ' Each per-item COM reference is released until its count
                                    ' reaches zero. This stops Outlook objects from building up
                                    ' while a large folder is walked.
                                    If olItemProps IsNot Nothing Then
                                        Do While Marshal.ReleaseComObject(olItemProps) > 0
                                        Loop
                                        olItemProps = Nothing
                                    End If
                                    If o IsNot Nothing Then
                                        Do While Marshal.ReleaseComObject(o) > 0
                                        Loop
                                    End If
                                    o = Nothing
                                    Mi = Nothing
                                End If
                            Next
                        Next
                    End If
                Else
                    MyDebug.HandleLogMsg("Event", "GetEmailsForTerminalServer For " & TimeColumn, "No Data Found in " & sFileName)
                End If

            Catch ex As Exception
                MyDebug.HandleError(ex, "GetEmailsForTerminalServer")
                MyDebug.HandleLogMsg("ERROR", "GetEmailsForTerminalServer For " & TimeColumn, ex.Message & vbCrLf & ex.StackTrace)
            Finally
                ' Switching off the security manager first pairs it with the call made before the
                ' Try. The loops below release whatever collection or item references are still
                ' held, including when an exception left the item loop partway through.
                HandleSecurityManager(False)
                If olItems IsNot Nothing Then
                    Do While Marshal.ReleaseComObject(olItems) > 0
                    Loop
                End If
                If olallItems IsNot Nothing Then
                    Do While Marshal.ReleaseComObject(olallItems) > 0
                    Loop
                End If

                If olItemProps IsNot Nothing Then
                    Do While Marshal.ReleaseComObject(olItemProps) > 0
                    Loop
                End If

                If Mi IsNot Nothing Then
                    Do While Marshal.ReleaseComObject(Mi) > 0
                    Loop
                End If

                If o IsNot Nothing Then
                    Do While Marshal.ReleaseComObject(o) > 0
                    Loop
                End If

                oIntManReadRunning = False

            End Try

        End If
        ' This also clears the flag when the email-handling branch was skipped entirely.
        oIntManReadRunning = False

    End Sub

#End Region

#End Region

    ''' <summary>
    ''' CheckForUpdates is only called when the add-in reports that it is network-deployed.
    ''' Otherwise the call does nothing.
    ''' </summary>
    Public Sub CheckForAddinUpdateUpdate()
        If IsNetworkDeployed Then
            CheckForUpdates()
        End If
    End Sub


    ''' <summary>
    ''' Sets m_Version from the major-version prefix of OutlookApp.Version, for example "16.0…"
    ''' gives 16. It sets s_UseSenderEmailAddress for majors 11, 12, 14, 15 and 16. A version not
    ''' listed leaves m_Version unchanged, and any exception is swallowed.
    ''' </summary>
    Private Sub MailEditorType()
        Try
            'determine Outlook's version
            If OutlookApp.Version.StartsWith("9") Then

                'Should Check to see if the mail editor is Microsoft Word
                If CStr(My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\Microsoft\Office\9.0\Outlook\Options\Mail", "EditorPreference", "")) = "131073" Then
                    ' The warning appears only when the registry value equals the compared string.
                    ' m_Version is still set to 9 afterwards.
                    MessageBox.Show("The Ixrenia add-in does not support Microsoft Word 2000 as your email editor." & vbCrLf & vbCrLf & "To enable the email merge features for Outlook 2000:" & vbCrLf & "     1) In Outlook select Tools -> Options" & vbCrLf & "     2) Click on the Mail Format tab and uncheck 'use Microsoft Word to edit e-mail messages'" & vbCrLf & "     3) Click Apply" & vbCrLf & "     4) Click OK" & vbCrLf, "Ixrenia", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End If
                m_Version = 9

            ElseIf OutlookApp.Version.StartsWith("11") Or OutlookApp.Version.StartsWith("12") Or OutlookApp.Version.StartsWith("14") _
                    Or OutlookApp.Version.StartsWith("15") Or OutlookApp.Version.StartsWith("16") Then
                s_UseSenderEmailAddress = True
            End If

            ' These are separate If tests, but the two-character prefixes are distinct, so at most
            ' one of them matches.
            If OutlookApp.Version.StartsWith("11") Then
                m_Version = 11
            End If
            If OutlookApp.Version.StartsWith("10") Then
                m_Version = 10
            End If
            If OutlookApp.Version.StartsWith("12") Then
                m_Version = 12
            End If
            If OutlookApp.Version.StartsWith("14") Then
                m_Version = 14
            End If
            If OutlookApp.Version.StartsWith("15") Then
                m_Version = 15
            End If
            If OutlookApp.Version.StartsWith("16") Then
                m_Version = 16
            End If
        Catch ex As Exception

        End Try
    End Sub


    ''' <summary>
    ''' Finds a top-level window by class name: "OpusApp" titled "Untitled Message" when Caption is
    ''' "email", otherwise "rctrl_renwnd32" with the given caption. It then brings that window
    ''' forward. Any exception is swallowed.
    ''' </summary>
    Public Shared Sub SetToForGround(ByVal hwnd As IntPtr, ByVal Caption As String)
        Const SW_SHOW As Long = 5
        Const SW_RESTORE As Long = 9

        'Following code comes from Microsoft Knowledge Base. http://support.microsoft.com/kb/q304328/
        Try
            Dim myWndHandle As Long
            Dim foreThread As Long
            Dim appThread As Long

            If Caption = "email" Then
                MyDebug.HandleLogMsg("Event", "Finding Word Window SetToForGround ", Caption)
                myWndHandle = FindWindow("OpusApp", "Untitled Message")
            Else
                MyDebug.HandleLogMsg("Event", "Finding Outlook Window SetToForGround ", Caption)
                myWndHandle = FindWindow("rctrl_renwnd32", Caption)
            End If

            ' Nothing is done when the window is not found or is already in the foreground.
            If myWndHandle = 0 Or myWndHandle = GetForegroundWindow() Then
                MyDebug.HandleLogMsg("Event", "Exit SetToForGround ", Caption)
                Exit Sub
            End If
            foreThread = GetWindowThreadProcessId(GetForegroundWindow(), 0)
            appThread = GetWindowThreadProcessId(myWndHandle, 0)


            ' When the foreground window belongs to another thread, the two input queues are
            ' attached while SetForegroundWindow runs and detached afterwards. This is what lets a
            ' background thread take the foreground.
            If foreThread <> appThread Then
                AttachThreadInput(foreThread, appThread, True)
                SetForegroundWindow(myWndHandle)
                BringWindowToTop(myWndHandle)
                AttachThreadInput(foreThread, appThread, False)
            Else
                SetForegroundWindow(myWndHandle)
                BringWindowToTop(myWndHandle)
            End If

            ' 9 is the ShowWindow restore command and 5 is the show command. A minimized window is
            ' restored rather than just shown.
            If IsIconic(myWndHandle) Then
                ShowWindow(myWndHandle, SW_RESTORE)
            Else
                ShowWindow(myWndHandle, SW_SHOW)
            End If

        Catch ex As Exception

        End Try
    End Sub

    Public Sub PutMeOnTop()
        ' Targets the window whose caption matches the active Explorer.
        SetToForGround(System.Diagnostics.Process.GetCurrentProcess().MainWindowHandle, OutlookApp.ActiveExplorer.Caption)
    End Sub

    ''' <summary>
    ''' Gets the inspector for a given appointment item
    ''' </summary>
    Default Public ReadOnly Property OutlookInsA(ByVal obj As Outlook._AppointmentItem) _
        As Outlook._Inspector
        Get
            ' Because this is the Default property, indexing the module with an appointment item
            ' returns that item's inspector.
            Return obj.GetInspector
        End Get
    End Property
    ''' <summary>
    ''' For "ViewURLBase", a non-empty s_UrlBase is returned without reading the file. Other keys
    ''' are read from the appSettings of the configuration file that belongs to the executing
    ''' assembly's own path. A missing key makes Settings(key) Nothing, the exception is caught, and
    ''' the result is String.Empty.
    ''' </summary>
    Public Shared ReadOnly Property GetConfigValue(ByVal AppSetting As String) As String
        Get
            Dim configvalue As String = String.Empty
            Try
                If AppSetting = "ViewURLBase" AndAlso s_UrlBase <> "" Then Return s_UrlBase
                configvalue = ConfigurationManager.OpenExeConfiguration(New Uri(Assembly.GetExecutingAssembly.CodeBase).LocalPath).AppSettings.Settings(AppSetting).Value
            Catch ex As Exception
            End Try
            Return configvalue
        End Get
    End Property
    Public Shared ReadOnly Property DataProvider() As IOutlookDataProvider
        Get
            ' The provider is created once and cached. Any OutlookDataProvider value other than
            ' "ixrenia" (any case), including a missing one, selects the Essentials provider.
            If s_IOutlookDataProvider Is Nothing Then
                ' The comparison ignores case, so "Ixrenia" and "IXRENIA" both select
                ' IxreniaDataProvider.
                Dim AppSetting As String = GetConfigValue("OutlookDataProvider")
                If AppSetting.ToLower = "ixrenia" Then
                    s_IOutlookDataProvider = New IxreniaDataProvider
                Else
                    s_IOutlookDataProvider = New EssentialsDataProvider
                End If

                ' InitDataProvider runs before any authorization dialog. The cached field is
                ' already set at this point, so a reentrant read of DataProvider returns this
                ' instance and does not create another one.
                s_IOutlookDataProvider.InitDataProvider()

                ' For the other provider with no WCF endpoint, the authorization form is shown.
                ' Only when it returns OK and SQLCompact reports no stored options is the options
                ' dialog shown. All of this happens only on the first read.
                If AppSetting.ToLower <> "ixrenia" AndAlso s_WCFEndpoint = "" Then

                    Dim afrm As New frmAuthorize
                    Dim sdf As New SQLCompact
                    If afrm.ShowDialog = DialogResult.OK Then
                        If sdf.EssentialsDataProviderHasOptions = False Then
                            Dim oseo As New EssentialsOptions
                            oseo.ShowDialog()
                        End If
                    End If

                End If

            End If
            Return s_IOutlookDataProvider
        End Get
    End Property
    Public Property EssentialsSDFConnection() As String
        Get
            Return _EssentialsSDFConnection
        End Get
        Set(ByVal value As String)
            _EssentialsSDFConnection = value
        End Set
    End Property
    Public Property ConnectionString() As String
        Get
            Return s_ConnectionString
        End Get
        Set(ByVal value As String)
            s_ConnectionString = value
        End Set
    End Property

    Public Property EmailMergeRunning() As Boolean
        Get
            Return s_EmailMergeRunning
        End Get
        Set(ByVal value As Boolean)
            s_EmailMergeRunning = value
        End Set
    End Property

    Public Property TokenPlainText() As String
        Get
            Return s_TokenPlainText
        End Get
        Set(ByVal value As String)
            s_TokenPlainText = value
        End Set
    End Property


    Public Property DraftEmailEntryID() As String
        Get
            Return s_DraftEmailEntryID
        End Get
        Set(ByVal value As String)
            s_DraftEmailEntryID = value
        End Set
    End Property

    Public Property TokenName() As String
        Get
            Return s_TokenName
        End Get
        Set(ByVal value As String)
            s_TokenName = value
        End Set
    End Property

    Public Property EmailHandling() As String
        Get
            Return s_EmailHandling
        End Get
        Set(ByVal value As String)
            s_EmailHandling = value
        End Set
    End Property

    Public Shared ReadOnly Property IsMinimumVersion(ByVal ReqVersion As String) As Boolean
        Get
            Dim IsMinimum As Boolean = False

            Dim addReq As New System.Version(ReqVersion)
            Dim addInfo As Object = My.Application.Info.Version

            If CType(addInfo, System.Version) >= addReq Then
                IsMinimum = True
            ElseIf addInfo.ToString.Split("."c).Length > addReq.ToString.Split("."c).Length Then
                'Add in .0 to the Required version number
                ReqVersion &= ".0"
                addReq = New System.Version(ReqVersion)
                If CType(addInfo, System.Version) >= addReq Then
                    IsMinimum = True
                Else
                    MyDebug.HandleLogMsg("Error", "IsMinimumVersion", "Required Version: " & ReqVersion & " Current Version: " & addInfo.ToString)
                    IsMinimum = False
                End If
            End If
            Return IsMinimum
        End Get
    End Property

    ''' <summary>
    ''' Computed only while s_FolderWatcherName is empty. It derives the base folder, creates the
    ''' watched folder, and sets s_FolderLastTS (with a trailing backslash) for the CSV files read
    ''' by GetEmailsForTerminalServer.
    ''' </summary>
    Public Property FolderWatcherName() As String
        Get
            If String.IsNullOrEmpty(s_FolderWatcherName) Then
                Dim s As String = ""
                Dim newIndex As Integer = 0

                s = My.Computer.FileSystem.SpecialDirectories.CurrentUserApplicationData

                'Remember this value so wrong paths don't get remembered in Ixrenia startup code
                If s.ToLower.Contains("roaming") Then
                    newIndex = s.ToLower.IndexOf("roaming")
                    s = s.Substring(0, newIndex + 7) & "\CRM Software\Ixrenia\Outlook"
                End If
                If s.ToLower.Contains("application data") Then
                    newIndex = s.ToLower.IndexOf("application data")
                    ' Adding 16 keeps the whole "application data" segment, which handles older
                    ' profile layouts in the same way.
                    s = s.Substring(0, newIndex + 16) & "\CRM Software\Ixrenia\Outlook"
                End If

                ' When neither pattern produced an existing folder ending in the subpath, the path
                ' is rebuilt from the APPDATA environment variable instead.
                If My.Computer.FileSystem.DirectoryExists(s) = False Or s.EndsWith("\CRM Software\Ixrenia\Outlook") = False Then
                    s = Environment.GetEnvironmentVariable("APPDATA") & "\CRM Software\Ixrenia\Outlook"
                End If

                ' For providers other than "ixrenia", the base folder becomes the cloud save
                ' folder (with a trailing "\") and the watched folder is its InQue subfolder.
                If GetConfigValue("OutlookDataProvider").ToLower <> "ixrenia" Then
                    s_FolderCloudSaveName = s
                    If s_FolderCloudSaveName.EndsWith("\") = False Then s_FolderCloudSaveName &= "\"
                    s &= "\InQue"
                    s_CommonFolder = s
                End If

                ' The folder is created here, so the watcher set up by WatchFolderInit always gets
                ' a path that exists.
                If My.Computer.FileSystem.DirectoryExists(s) = False Then
                    My.Computer.FileSystem.CreateDirectory(s)
                End If

                s_FolderWatcherName = s & "\"
                ' When MoveLastTSFileToLocalAppData is "true" in any case, the CSV files live
                ' under local application data. Otherwise they sit in the watched folder itself.
                If GetConfigValue("MoveLastTSFileToLocalAppData").ToLower = "true" Then
                    s_FolderLastTS = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) & "\CRM Software\Ixrenia\Outlook"
                    If My.Computer.FileSystem.DirectoryExists(s_FolderLastTS) = False Then
                        My.Computer.FileSystem.CreateDirectory(s_FolderLastTS)
                    End If
                Else
                    s_FolderLastTS = s_FolderWatcherName
                End If
                If s_FolderLastTS.EndsWith("\") = False Then s_FolderLastTS &= "\"

            End If

            Return s_FolderWatcherName
        End Get
        Set(ByVal value As String)
            ' The setter stores value unchanged in both fields, without adding a trailing
            ' backslash. Because the field is then non-empty, later reads return it as given.
            s_FolderWatcherName = value
            s_FolderLastTS = value
        End Set
    End Property



    Public Property EmailHTMLBody() As String
        Get
            Return s_EmailHTMLBody
        End Get
        Set(ByVal value As String)
            s_EmailHTMLBody = value
        End Set
    End Property

    Public Function GetSharedValue(ByVal varibleName As String) As String
        Return s_ConnectionString
    End Function

    Public ReadOnly Property OutlookApp() As Outlook._Application
        Get
            ' HostApplication is the hosting Office application. DirectCast throws if that host is
            ' not Outlook.
            Return DirectCast(HostApplication, Outlook._Application)
        End Get
    End Property

    Private Property ThisFileName() As String
        Get
            ' Holds the name of the last file reported by WatchFolderRename. It is written before
            ' WM_MYMESSAGES2 is sent.
            Return m_fwName
        End Get
        Set(ByVal value As String)
            m_fwName = value
        End Set
    End Property
    Private Property ThisFileFullPath() As String
        Get
            Return m_fwPath
        End Get
        Set(ByVal value As String)
            m_fwPath = value
        End Set
    End Property

    ''' <summary>
    ''' Creates the watcher only once; later calls do nothing while m_objFolderWatcher is set.
    ''' Reading FolderWatcherName here also triggers its folder setup and sets s_FolderLastTS.
    ''' </summary>
    Public Sub WatchFolderInit()
        Try
            If m_objFolderWatcher Is Nothing Then
                MyDebug.HandleLogMsg("Event", "WatchFolderInit", "start")

                m_objFolderWatcher = New System.IO.FileSystemWatcher()
                MyDebug.HandleLogMsg("Event", "WatchFolderInit", "Got object")
                ' The watcher needs the platform's separators; the rest of the code joins with "\".
                m_objFolderWatcher.Path = FolderWatcherName.Replace("\"c, Path.DirectorySeparatorChar)
                MyDebug.HandleLogMsg("Event", "WatchFolderInit path", FolderWatcherName)

                ' Watch for directory or file name changes.
                m_objFolderWatcher.NotifyFilter = IO.NotifyFilters.DirectoryName
                m_objFolderWatcher.NotifyFilter = m_objFolderWatcher.NotifyFilter Or IO.NotifyFilters.FileName
                m_objFolderWatcher.NotifyFilter = m_objFolderWatcher.NotifyFilter Or IO.NotifyFilters.Attributes
                m_objFolderWatcher.NotifyFilter = IO.NotifyFilters.FileName

                ' Add event handlers.
                AddHandler m_objFolderWatcher.Renamed, AddressOf WatchFolderRename
                ' Renamed is always handled. Created is added only when Mono.Runtime is present,
                ' as the WatchFolderCreated summary explains.
                If Type.GetType("Mono.Runtime") IsNot Nothing Then AddHandler m_objFolderWatcher.Created, AddressOf WatchFolderCreated
                MyDebug.HandleLogMsg("Event", "WatchFolderInit ", "events added")
                ' Begin watching SharedMessage Folder
                m_objFolderWatcher.EnableRaisingEvents = True
                MyDebug.HandleLogMsg("Event", "WatchFolderInit ", "EnableRaisingEventsd")

                ' Subfolders are included, so events also arrive for files written below the
                ' watched folder. WatchFolderCreated filters those out by directory.
                m_objFolderWatcher.IncludeSubdirectories = True
                MyDebug.HandleLogMsg("Event", "WatchFolderInit ", "IncludeSubdirectories")

            End If
        Catch ex As Exception
            MyDebug.HandleError(ex, "WatchFolderInit")
            MyDebug.HandleLogMsg("ERROR", "WatchFolderInit", ex.Message & vbCrLf & ex.StackTrace)
        End Try
    End Sub

    Public Sub WatchFolderChange(ByVal source As Object, ByVal e As System.IO.FileSystemEventArgs)
        Try
            MyDebug.HandleLogMsg("Event", "WatchFolderChange", "Start")

        Catch ex As Exception
            MyDebug.HandleError(ex, "WatchFolderChange")
            MyDebug.HandleLogMsg("ERROR", "WatchFolderChange", ex.Message & vbCrLf & ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Under Mono, File.Move (and so RenameFile) links the new name and drops the old one, so a file
    ''' renamed into the folder comes as Created. The names renamed into the watched folder itself go
    ''' on as a rename; files written in its subfolders (templates, merge copies) are not renames.
    ''' </summary>
    Private Sub WatchFolderCreated(ByVal source As Object, ByVal e As System.IO.FileSystemEventArgs)
        Dim sName As String = Path.GetFileName(e.FullPath)
        ' Compares the full directory of the new file with the watcher path, with trailing
        ' separators trimmed. For example, ".../InQue/a.msg" passes, while
        ' ".../InQue/Templates/a.oft" exits here.
        If Path.GetFullPath(Path.GetDirectoryName(e.FullPath)).TrimEnd(Path.DirectorySeparatorChar) <> Path.GetFullPath(m_objFolderWatcher.Path).TrimEnd(Path.DirectorySeparatorChar) Then Exit Sub
        If sName = "Configuration.xml" OrElse sName.EndsWith(".oft") OrElse sName.EndsWith(".msg") Then
            ' The synthetic rename has an empty old name. WatchFolderRename only reads Name and
            ' FullPath, which both describe the new file.
            WatchFolderRename(source, New System.IO.RenamedEventArgs(e.ChangeType, Path.GetDirectoryName(e.FullPath), sName, ""))
        End If
    End Sub

    Public Sub WatchFolderRename(ByVal source As Object, ByVal e As System.IO.RenamedEventArgs)
        Try
            MyDebug.HandleLogMsg("Event", "WatchFolderRename", "Start")
            ' With the "Ixrenia" provider every rename except Recipients.xml is passed on;
            ' otherwise only a rename to Configuration.xml is.
            If DataProvider.GetProviderName = "Ixrenia" Then
                ' InStr matches anywhere in the name, so a name such as "Old_Recipients.xml" is
                ' skipped too.
                If InStr(e.Name, "Recipients.xml") > 0 Then
                    Exit Sub
                End If

                ' Path and name are stored in the module before the message is sent, so the
                ' handler of WM_MYMESSAGES2 can read them through ThisFileFullPath and
                ' ThisFileName.
                ThisFileFullPath = e.FullPath
                ThisFileName = e.Name
                AddinExpress.MSO.ADXAddinModule.CurrentInstance.SendMessage(WM_MYMESSAGES2, IntPtr.Zero, IntPtr.Zero)
            Else
                ThisFileFullPath = e.FullPath
                ThisFileName = e.Name
                ' This is an exact, case-sensitive match on the bare file name.
                If ThisFileName = "Configuration.xml" Then
                    AddinExpress.MSO.ADXAddinModule.CurrentInstance.SendMessage(WM_MYMESSAGES2, IntPtr.Zero, IntPtr.Zero)
                End If
            End If
        Catch ex As Exception
            MyDebug.HandleError(ex, "WatchFolderRename")
            MyDebug.HandleLogMsg("ERROR", "WatchFolderRename", ex.Message & vbCrLf & ex.StackTrace)
        End Try
    End Sub

    Public Sub SendMessageToIxrenia(ByVal WithValue As String)
        'Sends Ixrenia a message by launching Ixrenia executable with specific parameters
        'Supplant PostThreadMessage as it does not handle multiple instances of Ixrenia.
        Dim oJXProc As Process
        Dim AddinSaved As Boolean = False
        Try
            'Is the Ixrenia Program Running?
            If AddinSaved = False Then
                ' A PID of 0 means GetIxreniaPath found no matching process, so nothing is sent.
                ' If the remembered process no longer exists, GetProcessById throws, the exception
                ' is swallowed, and nothing is sent.
                If IxreniaPID <> 0 Then
                    oJXProc = Process.GetProcessById(IxreniaPID)
                    If oJXProc IsNot Nothing Then
                        ' This check also refreshes s_IxreniaPath from the running process before
                        ' Process.Start uses it.
                        If ProcessOpenByUser(IxreniaPID) = True Then
                            If oJXProc.HasExited = False And oJXProc.MainWindowTitle <> "" Then
                                ' The message is delivered by starting Ixrenia with WithValue as
                                ' its arguments. This happens only when the remembered PID is
                                ' still running, belongs to this user and has a main window title.
                                System.Diagnostics.Process.Start(s_IxreniaPath, WithValue)
                                MyDebug.HandleLogMsg("EVENT", "SendMessageToIxrenia", "Message=" & WithValue & vbCrLf & "Ixrenia Path =" & s_IxreniaPath & vbCrLf & "PID=" & IxreniaPID.ToString)
                            End If
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
        End Try

    End Sub

    Private Sub DisableOLSecurity()
        ' This is the same security-manager call that GetEmailsForTerminalServer makes before it
        ' scans.
        HandleSecurityManager(True)
    End Sub

    Private Function GetIxreniaPath()
        Dim ProcPath As String = ""
        Try
            ' This takes the first "Ixrenia" process owned by the current user and remembers its
            ' PID and path. It returns "" when none is found or reading MainModule fails.
            Dim oProcToFind() As Process = System.Diagnostics.Process.GetProcessesByName("Ixrenia")

            For Each oProc In oProcToFind
                If ProcessOpenByUser(oProc.Id) = True Then
                    IxreniaPID = oProc.Id
                    ProcPath = oProc.MainModule.FileName
                    s_IxreniaPath = ProcPath
                    Exit For
                End If
            Next

        Catch ex As Exception

        End Try
        GetIxreniaPath = ProcPath
    End Function

    ''' <summary>
    ''' Returns True only when WINSTATIONNAME is unset or empty and SESSIONNAME is non-empty and not
    ''' "console" in any case. For example, SESSIONNAME "RDP-Tcp#3" gives True, while "Console" or
    ''' an unset value gives False.
    ''' </summary>
    Private Function InTermServOrCitrix() As Boolean
        Dim InTS As Boolean = False
        Try
            Dim WINSTATIONNAME As String = Environment.GetEnvironmentVariable("WINSTATIONNAME")
            If WINSTATIONNAME Is Nothing Then WINSTATIONNAME = ""
            Dim sSessionName As String = Environment.GetEnvironmentVariable("SESSIONNAME")
            If sSessionName Is Nothing Then sSessionName = ""
            If WINSTATIONNAME = "" AndAlso sSessionName.ToLower <> "console" AndAlso sSessionName <> "" Then
                InTS = True
            End If
        Catch ex As Exception
            MyDebug.HandleLogMsg("Error", "InTermServOrCitrix", ex.Message & vbCrLf & ex.StackTrace)
        End Try
        Return InTS
    End Function
    Private Function ProcessOpenByUser(ByVal handle As Integer) As Boolean
        Dim bIsSessionOpenByUser As Boolean = False
        Try
            ' Outside a remote session, every process counts as the user's own. Inside one, WMI
            ' GetOwner is asked for the owner of the process id.
            If InTermServOrCitrix() Then
                Dim oc As System.Management.ManagementObject = New System.Management.ManagementObject("Win32_Process.Handle='" & handle.ToString() & "'")
                oc.Get()


                Dim ores(1) As String
                ' GetOwner fills the array with the user name at index 0 and the domain at index
                ' 1. Only the user name is compared with Environment.UserName, case-sensitively,
                ' and the domain is ignored.
                oc.InvokeMethod("GetOwner", ores)
                Console.WriteLine("User: " & ores(1) & "\" & ores(0))
                If ores(0) = Environment.UserName Then
                    bIsSessionOpenByUser = True
                End If
            Else
                bIsSessionOpenByUser = True
            End If

            ' Under Mono a program's main module is the runtime, so the path is kept as configured.
            If bIsSessionOpenByUser AndAlso Type.GetType("Mono.Runtime") Is Nothing Then
                ' A match also refreshes s_IxreniaPath. Any failure returns False.
                s_IxreniaPath = System.Diagnostics.Process.GetProcessById(handle).MainModule.FileName
            End If

        Catch ex As Exception

        End Try

        ' The result is decided before the path refresh. An exception while refreshing the path
        ' therefore still returns True, while an exception during the WMI query returns False.
        Return bIsSessionOpenByUser
    End Function

End Class
