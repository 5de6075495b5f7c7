' Runs the add-in's global-email bookkeeping and several Outlook and timer handlers.
' HandleGloblaEmailCall reads the shared counters s_GlobalEmailCount, s_GlobalEmailCountProcessed
' and s_GlobalEmailCountSent and calls HandleGlobalEmails. HandleGlobalEmails counts matching
' Outbox and sent-folder items, passes untagged sent mail to an EmailHandler, and recounts the
' tagged ones. From the result, HandleGloblaEmailCall either warns of a shortfall and resets
' everything or arms TimerGlobalEmail, whose tick posts WM_MYMESSAGES13. CheckingGlobalEmail keeps
' the two from overlapping. Timer1 sequences startup, and the register and unregister methods
' write and remove per-user COM registry entries listed in manifest files, sharing
' registeredFiles.
Imports System.Configuration
Imports System.Data.SqlClient
Imports System.Diagnostics
Imports System.IO
Imports System.Management
Imports AddinExpress.OL
Imports System.Threading
Imports System.Web
Imports System.Xml.Serialization
Imports Microsoft.Office.Interop
Imports Microsoft.Win32
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports System.Xml
Imports SharedInterface
Imports jxOutlookCore

Partial Public Class AddinModule
    Inherits AddinExpress.MSO.ADXAddinModule

    ''' <summary>
    ''' Does nothing while CheckingGlobalEmail is set, which HandleGlobalEmails keeps set for its
    ''' whole run. It also does nothing unless a positive count was requested.
    ''' </summary>
    Private Sub HandleGloblaEmailCall()
        If Not CheckingGlobalEmail Then
            MyDebug.HandleLogMsg("EVENT", "HandleGloblaEmailCall", "Count " & s_GlobalEmailCount.ToString & vbCrLf & "Processed " & s_GlobalEmailCountProcessed.ToString & vbCrLf & "Sent " & s_GlobalEmailCountSent)
            Dim theNum As Long = 0
            If s_GlobalEmailCount > 0 Then
                ' Rescans while not every requested mail is processed, or while none is known to
                ' be sent. With Count 5, Processed 5 and Sent 0 it rescans. With Count 5,
                ' Processed 5 and Sent 5 it skips, and theNum stays 0.
                If s_GlobalEmailCountProcessed < s_GlobalEmailCount Or s_GlobalEmailCountSent = 0 Then
                    WriteGlobalEmailVaribles()
                    ' theNum is -999 when HandleGlobalEmails skipped its body or threw before
                    ' counting. Otherwise it is the number of matching Outbox items, so 0 means
                    ' the Outbox held none.
                    theNum = HandleGlobalEmails()
                End If
                If Not HandleGlobalEmailCleanUp() Then
                    ' A skipped rescan also leaves theNum at 0. Count 5, Processed 5, Sent 3
                    ' therefore shows the warning without rescanning. Count 10 with an empty
                    ' Outbox and Sent 7 shows it after a rescan.
                    If theNum = 0 And s_GlobalEmailCount > s_GlobalEmailCountSent Then
                        MessageBox.Show("You had requested " & s_GlobalEmailCount.ToString & " global emails and the Ixrenia Outlook addin detected that only " & CStr(s_GlobalEmailCountSent) & " where created and sent!", "Ixrenia Global Email", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        ' Clearing the count makes every later call fall through at the
                        ' s_GlobalEmailCount > 0 test until a new request sets it again.
                        s_GlobalEmailCount = 0
                        s_GlobalEmailCountProcessed = 0
                        s_GlobalEmailCountSent = 0
                        s_GlobalEmailSubject = ""
                        TimerGlobalEmail.Enabled = False
                        ' The CSV name is appended straight onto s_FolderWatcherName, so that
                        ' value has to end with a path separator. Any failure while deleting the
                        ' file is ignored.
                        Dim fileName As String = s_FolderWatcherName & "GlobalEmail.csv"
                        Try
                            If My.Computer.FileSystem.FileExists(fileName) Then
                                My.Computer.FileSystem.DeleteFile(fileName)
                            End If
                        Catch ex As Exception
                        End Try
                    Else
                        ' Reached when mail still waits in the Outbox or the sent count has met
                        ' the request. The check keeps an already running countdown and its log
                        ' line from being set up again.
                        If Not TimerGlobalEmail.Enabled Then
                            MyDebug.HandleLogMsg("EVENT", "Set Global Email Timer", "Count " & s_GlobalEmailCount.ToString & vbCrLf & "Processed " & s_GlobalEmailCountProcessed.ToString & vbCrLf & "Sent " & s_GlobalEmailCountSent.ToString)
                            TimerGlobalEmail.Enabled = True
                            TimerGlobalEmail.Interval = 10000
                        End If
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Deletes the item named by s_DraftEmailEntryID and always clears that ID in Finally, so each
    ''' ID is handled by one call. The first Delete moves the item to Deleted Items. The item is
    ''' then looked up and deleted again by the same ID. If that throws, it falls back to searching
    ''' Deleted Items for a mail with the same To and ReceivedTime.
    ''' </summary>
    Public Sub DeleteDraft()
        Dim mailItem As Outlook._MailItem = Nothing
        Dim myItems As Outlook.Items = Nothing
        Dim objItems As Outlook.Items = Nothing
        Dim nameSpaceObj As Outlook._NameSpace = Nothing
        Dim theTo As String = ""
        Dim theDateTime As Date
        Dim DraftFolder As Outlook.MAPIFolder = Nothing
        Dim successfullyDeleted As Boolean = True
        Try
            If s_DraftEmailEntryID <> "" Then
                nameSpaceObj = OutlookApp.GetNamespace("MAPI")
                mailItem = nameSpaceObj.GetItemFromID(s_DraftEmailEntryID)
                If mailItem IsNot Nothing Then
                    theTo = mailItem.To
                    ' To and ReceivedTime are saved before the item is deleted and released. They
                    ' are the only keys the Deleted Items search has later.
                    theDateTime = mailItem.ReceivedTime
                    mailItem.Delete()
                    If mailItem IsNot Nothing Then
                        Marshal.ReleaseComObject(mailItem)
                    End If
                    Try
                        mailItem = nameSpaceObj.GetItemFromID(s_DraftEmailEntryID)
                        If mailItem IsNot Nothing Then
                            mailItem.Delete()
                        End If
                    Catch ex As Exception
                        successfullyDeleted = False
                    End Try
                    If Not successfullyDeleted Then
                        DraftFolder = nameSpaceObj.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderDeletedItems)
                        objItems = DraftFolder.Items
                        ' Single quotes are doubled so a recipient such as O'Brien becomes
                        ' 'O''Brien' and does not end the filter string early.
                        myItems = objItems.Restrict("[To] = '" & theTo.Replace("'", "''") & "'")
                        Dim theCount As Integer = myItems.Count
                        ' Outlook Items collections are 1-based. The loop stops at the first mail
                        ' whose ReceivedTime equals the saved one, so at most one item is deleted.
                        For i As Integer = 1 To theCount Step 1
                            ' Deleted Items can hold non-mail items. The type test keeps them from
                            ' being assigned to a mail variable.
                            If TypeOf myItems.Item(i) Is Outlook._MailItem Then
                                mailItem = myItems.Item(i)
                                If mailItem.ReceivedTime = theDateTime Then
                                    mailItem.Delete()
                                    Exit For
                                End If
                            End If
                        Next
                    End If
                End If
            End If
        Catch ex As Exception
            ' Failures are only logged; callers never see an exception from this method.
            MyDebug.HandleLogMsg("ERROR", "DeleteDraft", ex.Message & vbCrLf & ex.StackTrace)
        Finally
            If mailItem IsNot Nothing Then
                Marshal.ReleaseComObject(mailItem)
            End If
            If nameSpaceObj IsNot Nothing Then
                Marshal.ReleaseComObject(nameSpaceObj)
            End If
            If mailItem IsNot Nothing Then
                Marshal.ReleaseComObject(mailItem)
            End If
            If DraftFolder IsNot Nothing Then
                Marshal.ReleaseComObject(DraftFolder)
            End If
            If objItems IsNot Nothing Then
                Marshal.ReleaseComObject(objItems)
            End If
            If myItems IsNot Nothing Then
                Marshal.ReleaseComObject(myItems)
            End If
            s_DraftEmailEntryID = ""
        End Try
    End Sub

    ''' <summary>
    ''' Parses s_IPCXMLString with DataSet.ReadXml and returns Nothing if reading throws.
    ''' </summary>
    Private Function XMLStringToDS() As DataSet
        Dim ds As New DataSet
        Dim sr As StringReader = Nothing
        Try
            sr = New StringReader(s_IPCXMLString)
            ds.ReadXml(sr)
            Return ds
        Catch ex As Exception
            Return Nothing
        Finally
            If sr IsNot Nothing Then
                sr.Close()
            End If
            ds.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' The entry IDs passed in are not used. The timer's handler has to find new mail on its own.
    ''' Events are ignored when s_EmailHandling is exactly "OFF" or before s_InitIsComplete is set
    ''' by Timer1.
    ''' </summary>
    Private Sub adxOutlookEvents_NewMailEx(ByVal sender As Object, ByVal entryIDCollection As String) Handles _
        adxOutlookEvents.NewMailEx
        Try
            If s_EmailHandling <> "OFF" Then
                If s_InitIsComplete Then
                    'Set up a timer so that their messages are batched together.
                    TimerOutlookNewEmailEvent.Enabled = False
                    ' Switching Enabled off and on restarts the countdown. Every arrival in a
                    ' burst pushes the tick 10 seconds later, so the burst produces a single tick.
                    TimerOutlookNewEmailEvent.Enabled = True
                    TimerOutlookNewEmailEvent.Interval = 10000
                End If
            End If
        Catch ex As Exception
            MyDebug.HandleLogMsg("ERROR", "NewMailEx", ex.Message & vbCrLf & ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' CancelAsync only requests cancellation, and each worker must notice it. The message appears
    ''' if any of the three workers was busy, and KillThis runs in every case.
    ''' </summary>
    Private Sub adxOutlookEvents_Quit(ByVal sender As Object, ByVal e As EventArgs) Handles adxOutlookEvents.Quit
        Dim cancelledProcessing = False
        If Me.bgwStreamEmail.IsBusy Then
            bgwStreamEmail.CancelAsync()
            cancelledProcessing = True
        End If
        If Me.bgwEmailHandling.IsBusy Then
            bgwEmailHandling.CancelAsync()
            cancelledProcessing = True
        End If
        If Me.bgwStartup.IsBusy Then
            bgwStartup.CancelAsync()
            cancelledProcessing = True
        End If
        If cancelledProcessing Then
            MessageBox.Show("Ixrenia has not completely processed all captured emails" & vbCrLf & "and will resume on your next Outlook session.  Until then," & vbCrLf & "these emails will not be available on Ixrenia Cloud.", "Ixrenia",
            MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
        End If
        KillThis()
    End Sub

    ''' <summary>
    ''' Drives startup over several ticks, using RunManualCount as the step counter, and skips any
    ''' tick while oIntManReadRunning is set. The first provider branch reads manually and drains
    ''' the email queue on its first tick. Its next tick stops the timer, restores global-email
    ''' state, marks init complete and checks the version. The other branch starts streaming and
    ''' scanning first, then reads manually and hands off to TimerEssentialsSubscribe.
    ''' </summary>
    Private Sub Timer1_Tick1(sender As Object, e As EventArgs) Handles Timer1.Tick
        If Not oIntManReadRunning Then
            ' The provider name is compared in lower case, so "Ixrenia" and "IXRENIA" take
            ' the same branch.
            If GetConfigValue("OutlookDataProvider").ToLower = "ixrenia" Then
                ' Incrementing RunManualCount here sends every later tick to the Else branch.
                If RunManualCount = 0 Then
                    RunManualCount += 1
                    MyDebug.HandleLogMsg("EVENT", "Timer", "Interval = " & Timer1.Interval.ToString)
                    IntManualRead()
                    MyDebug.HandleLogMsg("Message", "Configuration", "Read Email Que")
                    Dim eho As New EmailHandler("", "", "", 0)
                    eho.ReadEmailFromQue(OutlookApp.Application)
                Else
                    Timer1.Enabled = False
                    ' s_InitIsComplete is set only after the global-email variables are restored.
                    ' NewMailEx keeps ignoring mail until then.
                    CheckForGlobalEmailVaribles()
                    s_InitIsComplete = True
                    AddinVersionCheck()
                End If
            Else
                If RunManualCount = 0 Then
                    Dim di As DirectoryInfo = New DirectoryInfo(s_FolderCloudSaveName)
                    ' Only the number of .msg files is used, as the total in
                    ' bgwEmailHandling_Total. startupFileList is left holding one placeholder
                    ' entry.
                    Dim aryFi As FileInfo() = di.GetFiles("*.msg")
                    startupFileList.Clear()
                    startupFileList.Add("dummy")
                    bgwEmailHandling_Total = aryFi.Length
                    ' The worker is started only if idle, because RunWorkerAsync throws on a
                    ' worker that is already busy.
                    If Not Me.bgwStreamEmail.IsBusy Then
                        bgwStreamEmail.RunWorkerAsync()
                    End If
                    ScanForMissingEmails()
                    s_InitIsComplete = True
                    RunManualCount += 1
                    MyDebug.HandleLogMsg("EVENT", "Timer", "Interval = " & Timer1.Interval.ToString)
                Else
                    ' The first tick of this branch already set s_InitIsComplete, so this normally
                    ' runs on the next tick. Otherwise Timer1 stays enabled and tries again.
                    If s_InitIsComplete Then
                        IntManualRead()  'Get messages that were sent when Outlook was closed.
                        Timer1.Enabled = False
                        ' The interval is set before enabling, so the first subscription tick
                        ' comes 60 seconds later.
                        TimerEssentialsSubscribe.Interval = 60000
                        TimerEssentialsSubscribe.Enabled = True
                        AddinVersionCheck()
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Runs at most once per add-in instance. RanCheckForUpdate is set before anything else, so a
    ''' skip file or a failure also ends further attempts. It sends Outlook's version, Outlook's
    ''' bitness and the add-in version to DataProvider. If the returned MinVersion is higher than
    ''' the add-in version, it shows frmNewVersion as a modal dialog.
    ''' </summary>
    Private Sub AddinVersionCheck()
        Try
            If Me.RanCheckForUpdate Then
                Exit Sub
            End If
            RanCheckForUpdate = True
            ' The skip file sits beside the add-in's DLL.
            Dim theFile As String = Path.Combine(Path.GetDirectoryName(New Uri(System.Reflection.Assembly.GetExecutingAssembly.CodeBase).LocalPath), "skipversioncheck.txt")
            ' The file only has to exist; its contents are never read.
            If My.Computer.FileSystem.FileExists(theFile) Then
                Exit Sub
            End If
            Dim BitValue As Long = 32
            If Is64BitOutlook Then
                BitValue = 64
            End If

            Dim params As SqlParameterCollection = DataProvider.GetSqlParameterCollection
            params.AddWithValue("@OLVersion", OutlookApp.Version.ToString)
            params.AddWithValue("@OLBitness", BitValue)
            params.AddWithValue("@OLAddinVersion", My.Application.Info.Version.ToString)
            Dim ds As DataSet = DataProvider.AddinVersionCheck(params)
            If ds.Tables.Count > 0 Then
                If ds.Tables(0).Rows.Count > 0 Then
                    Dim MinVersion As Version = New Version(ds.Tables(0).Rows(0).Item("MinVersion").ToString)
                    Dim VersionHelpURL As String = ds.Tables(0).Rows(0).Item("VersionHelpURL").ToString
                    If MinVersion > My.Application.Info.Version Then
                        Dim frm As New frmNewVersion
                        frm.URLInfo = VersionHelpURL
                        frm.ShowDialog()
                    End If
                End If
            End If
        Catch ex As Exception
            MyDebug.HandleLogMsg("ERROR", "AddinVersionCheck", ex.Message & vbCrLf & ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Reads the manifest beside the add-in DLL and registers type libraries and COM classes under
    ''' HKEY_CURRENT_USER\Software\Classes. Writing there needs no administrator rights. Each file
    ''' element that has a typelib not already visible under HKEY_CLASSES_ROOT\TypeLib is recorded
    ''' in registeredFiles. Its type library is then registered, and each of its comClass children
    ''' is registered as well.
    ''' </summary>
    Private Sub RegisterCOMComponents()
        Try
            ' First, check the current assembly directory.
            Dim uriBase As Uri = New Uri(Me.GetType().Assembly.CodeBase)
            Dim filePath As String = Path.GetDirectoryName(uriBase.LocalPath)

            ' GetFileNameWithoutExtension drops the last dotted part of the assembly name. An
            ' assembly named Foo.Bar therefore looks for Foo.manifest.
            Dim manifestFileName As String = Path.GetFileNameWithoutExtension(Me.GetType().Assembly.GetName().Name) + ".manifest"
            filePath = Path.Combine(filePath, manifestFileName)

            If File.Exists(filePath) Then

                Dim xmlTextReader As XmlTextReader = Nothing
                ' Only in this case process the manifest file and extract the COM component information
                Dim xmlDocument As XmlDocument = New XmlDocument

                Try
                    xmlTextReader = New XmlTextReader(filePath)
                    xmlDocument.Load(xmlTextReader)
                Finally
                    If xmlTextReader IsNot Nothing Then
                        xmlTextReader.Close()
                    End If
                End Try

                Dim xmlRootElement As XmlElement = xmlDocument.DocumentElement
                If xmlRootElement IsNot Nothing Then
                    Dim xmlNodes As XmlNodeList = xmlRootElement.ChildNodes
                    For Each xmlNode As XmlNode In xmlNodes
                        ' Only direct children of the root element are examined, and the name must
                        ' be exactly "file".
                        If xmlNode.Name = "file" Then
                            Dim xmlNameAttribute As XmlAttribute = xmlNode.Attributes("name")
                            If xmlNameAttribute IsNot Nothing Then
                                Dim name As String = xmlNameAttribute.Value
                                ' Only register
                                ' - the type libraries
                                Dim xmlTypeLibraryNode As XmlNode = xmlNode("typelib")
                                ' A file with no typelib child is skipped entirely, and its
                                ' comClass children are skipped too, because they are only handled
                                ' inside this branch.
                                If xmlTypeLibraryNode IsNot Nothing Then
                                    ' A typelib without tlbid throws here. The outer Catch then
                                    ' ends registration, and any keys already written remain.
                                    Dim tlbid As String = xmlTypeLibraryNode.Attributes("tlbid").Value

                                    ' Do not register the interop libraries (such as Microsoft.Office.Interop.Outlook,
                                    ' if their type libraries are already added to the system
                                    Using typeLibraryKey As RegistryKey = Registry.ClassesRoot.OpenSubKey(("TypeLib\" + tlbid.ToUpper))
                                        ' HKEY_CLASSES_ROOT combines machine-wide and per-user
                                        ' classes, so an existing key means the library is already
                                        ' registered somewhere. The file is skipped with its
                                        ' classes and is not added to registeredFiles, so
                                        ' unregistering leaves it alone.
                                        If typeLibraryKey IsNot Nothing Then
                                            Continue For
                                        End If
                                    End Using

                                    ' registeredFiles records what this instance wrote.
                                    ' UnregisterCOMComponents removes only names found in it.
                                    registeredFiles(name) = 1

                                    ' Register the current type library under the HKEY_CURRENT_USER
                                    Using typeLibraryKey As RegistryKey = Registry.CurrentUser.CreateSubKey(("Software\Classes\TypeLib\" + tlbid.ToUpper))
                                        If typeLibraryKey IsNot Nothing Then
                                            Dim verAttribute As XmlAttribute = xmlTypeLibraryNode.Attributes("version")
                                            Dim ver As String = verAttribute.Value
                                            Using verKey As RegistryKey = typeLibraryKey.CreateSubKey(ver)
                                                If verKey IsNot Nothing Then
                                                    ' Sets the default value to name, version and "Type
                                                    ' Library". For a file Foo.tlb at version 1.0 this
                                                    ' is "Foo.tlb 1.0 Type Library".
                                                    verKey.SetValue("", name + " " + ver + " Type Library")

                                                    Dim resIDAttribute As XmlAttribute = xmlTypeLibraryNode.Attributes("resourceid")
                                                    Dim resID As String = resIDAttribute.Value

                                                    Using rsKey As RegistryKey = verKey.CreateSubKey(resID)
                                                        If rsKey IsNot Nothing Then
                                                            Using w32Key As RegistryKey = rsKey.CreateSubKey("win32")
                                                                If w32Key IsNot Nothing Then
                                                                    ' The path is the manifest's directory plus the file
                                                                    ' name, so the registered file is expected to sit
                                                                    ' beside the manifest.
                                                                    w32Key.SetValue("", Path.Combine(Path.GetDirectoryName(filePath), name))
                                                                End If
                                                            End Using
                                                        End If
                                                    End Using

                                                    Using flagsKey As RegistryKey = verKey.CreateSubKey("FLAGS")
                                                        If flagsKey IsNot Nothing Then
                                                            flagsKey.SetValue("", "0")
                                                        End If
                                                    End Using

                                                    Using hDirKey As RegistryKey = verKey.CreateSubKey("HELPDIR")
                                                    End Using
                                                End If
                                            End Using
                                        End If

                                        ' - the COM classes
                                        For Each childXmlNode As XmlNode In xmlNode.ChildNodes
                                            ' This loop runs inside the typelib key's Using, so
                                            ' classes are written only for files whose type
                                            ' library was just registered.
                                            If childXmlNode.Name = "comClass" Then
                                                Dim comClassNode As XmlNode = childXmlNode

                                                Dim clsid As String = comClassNode.Attributes("clsid").Value
                                                Using classKey As RegistryKey = Registry.CurrentUser.CreateSubKey(("Software\Classes\CLSID\" + clsid.ToUpper))
                                                    If classKey IsNot Nothing Then
                                                        xmlNameAttribute = comClassNode.Attributes("description")
                                                        If xmlNameAttribute IsNot Nothing Then
                                                            ' A description is optional. Without one, the class
                                                            ' key keeps no default value.
                                                            Dim description As String = comClassNode.Attributes("description").Value
                                                            classKey.SetValue("", description)
                                                        End If

                                                        Using regKey As RegistryKey = classKey.CreateSubKey("InprocServer32")
                                                            If regKey IsNot Nothing Then
                                                                ' InprocServer32 points at the same file beside the
                                                                ' manifest, and ThreadingModel is written only when
                                                                ' the manifest gives one.
                                                                regKey.SetValue("", Path.Combine(Path.GetDirectoryName(filePath), name))
                                                                xmlNameAttribute = comClassNode.Attributes("threadingModel")
                                                                If xmlNameAttribute IsNot Nothing Then
                                                                    Dim threadingModel As String = comClassNode.Attributes("threadingModel").Value
                                                                    regKey.SetValue("ThreadingModel", threadingModel)
                                                                End If
                                                            End If
                                                        End Using

                                                        Using progIDKey As RegistryKey = classKey.CreateSubKey("ProgID")
                                                            If progIDKey IsNot Nothing Then
                                                                ' progid is required. A comClass without it throws,
                                                                ' and the keys already written for that class
                                                                ' remain.
                                                                Dim progID As String = comClassNode.Attributes("progid").Value
                                                                progIDKey.SetValue("", progID)
                                                            End If
                                                        End Using

                                                        Using programmableKey As RegistryKey = classKey.CreateSubKey("Programmable")
                                                        End Using

                                                        Using classTypeLibKey As RegistryKey = classKey.CreateSubKey("TypeLib")
                                                            If classTypeLibKey IsNot Nothing Then
                                                                Dim classTlbid As String = comClassNode.Attributes("tlbid").Value
                                                                ' The class's TypeLib value is upper-cased, matching
                                                                ' the case used for the TypeLib key names above.
                                                                classTypeLibKey.SetValue("", classTlbid.ToUpper)
                                                            End If
                                                        End Using
                                                    End If
                                                End Using
                                            End If
                                        Next ' For Each childXmlNode ...
                                    End Using
                                End If
                            End If
                        End If
                    Next ' For Each xmlNode ...
                End If
            End If
        Catch ex As Exception
            ' Errors are logged and passed to HandleError under the startup label. Registration
            ' stops at the failing node.
            MyDebug.HandleLogMsg("ERROR", "StartUp", ex.Message & vbCrLf & ex.StackTrace)
            MyDebug.HandleError(ex, "AddinModule_AddinStartupComplete")
        End Try
    End Sub

    ''' <summary>
    ''' Has no Try, so a missing or malformed manifest raises to the caller. It reads
    ''' Native.&lt;name&gt;.manifest, which is a different file from the one RegisterCOMComponents
    ''' reads. For every file name in registeredFiles it deletes the per-user TypeLib and CLSID
    ''' trees listed in that manifest.
    ''' </summary>
    Private Sub UnregisterCOMComponents()
        ' First, check the current assembly directory.
        Dim uriBase As Uri = New Uri(Me.GetType().Assembly.CodeBase)
        Dim filePath As String = Path.GetDirectoryName(uriBase.LocalPath)

        Dim manifestFileName As String = "Native." + Path.GetFileNameWithoutExtension(Me.GetType().Assembly.GetName().Name) + ".manifest"
        filePath = Path.Combine(filePath, manifestFileName)

        If File.Exists(filePath) Then
            Dim xmlTextReader As XmlTextReader = Nothing
            ' Only in this case process the manifest file and extract the COM component information
            Dim xmlDocument As XmlDocument = New XmlDocument

            Try
                xmlTextReader = New XmlTextReader(filePath)
                xmlDocument.Load(xmlTextReader)
            Finally
                If xmlTextReader IsNot Nothing Then
                    xmlTextReader.Close()
                End If
            End Try

            Dim xmlRootElement As XmlElement = xmlDocument.DocumentElement
            If xmlRootElement IsNot Nothing Then
                Dim xmlNodes As XmlNodeList = xmlRootElement.ChildNodes
                For Each xmlNode As XmlNode In xmlNodes
                    If xmlNode.Name = "file" Then
                        Dim xmlNameAttribute As XmlAttribute = xmlNode.Attributes("name")
                        If xmlNameAttribute IsNot Nothing Then
                            Dim name As String = xmlNameAttribute.Value
                            If registeredFiles.ContainsKey(name) Then
                                For Each childXmlNode As XmlNode In xmlNode.ChildNodes
                                    If childXmlNode.Name = "typelib" Then
                                        Dim typeLibNode As XmlNode = childXmlNode
                                        Dim tlbid As String = typeLibNode.Attributes("tlbid").Value
                                        Using regKey As RegistryKey = Registry.CurrentUser.OpenSubKey("Software\Classes\TypeLib", True)
                                            If regKey IsNot Nothing Then
                                                Try
                                                    ' DeleteSubKeyTree throws when the key is absent.
                                                    ' The error is ignored so one missing entry does not
                                                    ' stop removal of the rest.
                                                    regKey.DeleteSubKeyTree(tlbid.ToUpper)
                                                Catch
                                                End Try
                                                Continue For
                                            End If
                                        End Using
                                    ElseIf childXmlNode.Name = "comClass" Then
                                        Dim comClassNode As XmlNode = childXmlNode
                                        Dim clsid As String = comClassNode.Attributes("clsid").Value
                                        Using regKey As RegistryKey = Registry.CurrentUser.OpenSubKey("Software\Classes\CLSID", True)
                                            If regKey IsNot Nothing Then
                                                Try
                                                    regKey.DeleteSubKeyTree(clsid.ToUpper)
                                                Catch
                                                End Try
                                                ' Continue For disposes the parent key and moves on
                                                ' to the next child node.
                                                Continue For
                                            End If
                                        End Using
                                    End If
                                Next ' For Each childXmlNode ...
                            End If
                        End If
                    End If
                Next ' For Each xmlNode ...
            End If
        End If
    End Sub

    Private Sub AdxOlFormsManager1_ADXNavigationPaneShow(sender As Object, args As NavigationPaneShowEventArgs) Handles AdxOlFormsManager1.ADXNavigationPaneShow

    End Sub

    Private Sub AdxOlFormsManager1_ADXReadingPaneShow(sender As Object, args As ReadingPaneShowEventArgs) Handles AdxOlFormsManager1.ADXReadingPaneShow

    End Sub

    ''' <summary>
    ''' Returns -999 if the guard or an empty subject skips the work, or if it throws before the
    ''' count. Otherwise it returns the number of Outbox items matching s_GlobalEmailSubject, and if
    ''' any exist it stops there. Otherwise it updates progress and opens folder
    ''' s_GlobalEmailSentFolderID. There it refreshes the sent count, hands each matching item
    ''' without the s_TokenName property to HandleThisEmail, and recounts the items that have it.
    ''' </summary>
    Private Function HandleGlobalEmails() As Long
        Dim theFolder As Outlook.MAPIFolder = Nothing
        Dim objItems As Outlook.Items = Nothing
        Dim myItems As Outlook.Items = Nothing
        Dim up As Outlook.UserProperties = Nothing
        Dim oMailItem As Outlook._MailItem = Nothing
        Dim theItemObj As Object = Nothing
        ' Paired with the HandleSecurityManager(False) call in Finally, which runs even when the
        ' body throws.
        HandleSecurityManager(True)
        Dim theNum As Long = -999
        Dim outboxEmailsExists As Boolean = False
        Try
            If Not CheckingGlobalEmail Then
                ' Re-entry guard, cleared in Finally, so an exception cannot leave it stuck on.
                CheckingGlobalEmail = True

                MyDebug.HandleLogMsg("Event", "HandleGlobalEmails", "Subject = " & s_GlobalEmailSubject & " Count = " & s_GlobalEmailCount.ToString)
                If s_GlobalEmailSubject <> "" And s_GlobalEmailCount > 0 Then
                    MyDebug.HandleLogMsg("Message", "HandleGlobalEmails ", "set sessionObj")
                    ' sessionObj is cached across calls and is not released in Finally.
                    If sessionObj Is Nothing Then
                        sessionObj = OutlookApp.GetNamespace("MAPI")
                    End If
                    theFolder = sessionObj.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderOutbox)
                    MyDebug.HandleLogMsg("Message", "HandleGlobalEmails ", "set sessionObj end")
                    objItems = theFolder.Items
                    ' Single quotes are doubled, so a subject such as Bob's news becomes 'Bob''s
                    ' news' inside the filter.
                    Dim filterStr As String = "@SQL=""http://schemas.microsoft.com/mapi/proptag/0x0037001f"" = '" & s_GlobalEmailSubject.Replace("'", "''") & "'"
                    myItems = objItems.Restrict(filterStr)
                    theNum = myItems.Count
                    ' Matching mail still in the Outbox means sending is not finished. The
                    ' non-zero return then makes HandleGloblaEmailCall arm the retry timer instead
                    ' of warning.
                    If theNum > 0 Then
                        outboxEmailsExists = True
                        MyDebug.HandleLogMsg("SKIP", "OutboxCount", theNum.ToString)
                    End If
                    If Not outboxEmailsExists Then
                        Dim currentform As ADXOlForm1 = Nothing

                        Try
                            ' If no form instance exists, the exception is ignored and currentform
                            ' stays Nothing. Every later progress call checks for that.
                            currentform = AdxOlFormsCollectionItem3.FormInstances(0)
                            currentform.SetProgress(s_GlobalEmailCount, "Verifying Global Emails ")
                            currentform.HandleProgress(s_GlobalEmailCountProcessed, "Verifying Global Emails ")
                        Catch ex As Exception
                        End Try
                        ' The Outbox objects are released before these variables are reused for
                        ' the sent folder. Otherwise Finally would release only the last objects
                        ' assigned.
                        Marshal.ReleaseComObject(myItems)
                        myItems = Nothing
                        Marshal.ReleaseComObject(objItems)
                        objItems = Nothing
                        Marshal.ReleaseComObject(theFolder)
                        theFolder = Nothing
                        theFolder = sessionObj.GetFolderFromID(s_GlobalEmailSentFolderID)
                        Dim eh As New EmailHandler(s_StoreIDSentItems, "OUT", "SentItems", 0)
                        objItems = theFolder.Items
                        ' The sent count is refreshed only while it is below the request. Once
                        ' reached, it is not recounted.
                        If s_GlobalEmailCountSent < s_GlobalEmailCount Then
                            myItems = objItems.Restrict(filterStr)
                            s_GlobalEmailCountSent = myItems.Count
                            MyDebug.HandleLogMsg("Message", "HandleGlobalEmails Getting Sent Count", "Sent = " & s_GlobalEmailCountSent.ToString)
                        End If
                        ' Matching items that lack the named property s_TokenName are treated as
                        ' not yet handled. Find and FindNext then walk them one at a time.
                        filterStr = "@SQL=""http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-C000-000000000046}/" & s_TokenName & """ IS NULL"
                        filterStr &= " AND ""http://schemas.microsoft.com/mapi/proptag/0x0037001f"" = '" & s_GlobalEmailSubject.Replace("'", "''") & "'"
                        theItemObj = objItems.Find(filterStr)
                        eh = New EmailHandler(s_StoreIDSentItems, "OUT", "SentItems", 0)
                        Do While Not theItemObj Is Nothing
                            ' Keeps the global-email timer off while items are being handed on.
                            Me.TimerGlobalEmail.Enabled = False
                            If currentform IsNot Nothing Then
                                currentform.HandleProgress(s_GlobalEmailCountProcessed, "Verifying Global Emails ")
                            End If
                            If theItemObj Is Nothing Then Exit Do

                            ' Class is read late-bound so reports and meeting items can be
                            ' told apart without a failing cast.
                            Dim newClass As Integer = Convert.ToInt32(theItemObj.GetType().InvokeMember("Class", BindingFlags.GetProperty, Nothing, theItemObj, Nothing))
                            If newClass = Outlook.OlObjectClass.olMail Then
                                Try
                                    oMailItem = theItemObj
                                    MyDebug.HandleLogMsg("Message", "HandleGlobalEmails Handle Global Email", s_GlobalEmailCountProcessed.ToString)
                                    eh.HandleThisEmail(oMailItem, "EVENT", False)
                                Catch ex As Exception
                                    MyDebug.HandleLogMsg("ERROR", "HandleGlobalEmails", ex.ToString & vbCrLf & ex.StackTrace)
                                End Try
                            End If
                            oMailItem = Nothing
                            ' HandleThisEmail releases the mail it is given.
                            If newClass <> Outlook.OlObjectClass.olMail Then Marshal.ReleaseComObject(theItemObj)
                            theItemObj = Nothing
                            ' FindNext continues with the same filter on objItems. The loop ends
                            ' when it returns Nothing.
                            theItemObj = objItems.FindNext()
                        Loop
                        filterStr = "@SQL=""http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-C000-000000000046}/" & s_TokenName & """ IS NOT NULL"
                        filterStr &= " AND ""http://schemas.microsoft.com/mapi/proptag/0x0037001E"" = '" & s_GlobalEmailSubject.Replace("'", "''") & "'"
                        If myItems IsNot Nothing Then Marshal.ReleaseComObject(myItems)
                        myItems = objItems.Restrict(filterStr)
                        ' The processed count is recalculated from the folder rather than
                        ' incremented. With 10 requested and 8 tagged, it becomes 8, and the next
                        ' HandleGloblaEmailCall rescans because 8 < 10.
                        s_GlobalEmailCountProcessed = myItems.Count
                        If currentform IsNot Nothing Then
                            currentform.HandleProgress(s_GlobalEmailCount, "")

                        End If
                        MyDebug.HandleLogMsg("Message", "HandleGlobalEmails Ending", "Sent = " & s_GlobalEmailCountSent.ToString & vbCrLf & "Processed = " & s_GlobalEmailCountProcessed.ToString)
                    End If

                End If
            End If
        Catch ex As Exception
            MyDebug.HandleLogMsg("ERROR", "HandleGlobalEmails", ex.Message & vbCrLf & ex.StackTrace)
        Finally
            HandleSecurityManager(False)
            If myItems IsNot Nothing Then
                ' Each remaining COM reference is released until its count reaches zero, fully
                ' detaching it from Outlook. sessionObj is left alone because it is cached.
                Do While Marshal.ReleaseComObject(myItems) > 0
                Loop
            End If
            If objItems IsNot Nothing Then
                Do While Marshal.ReleaseComObject(objItems) > 0
                Loop
            End If
            If up IsNot Nothing Then
                Do While Marshal.ReleaseComObject(up) > 0
                Loop
            End If
            If oMailItem IsNot Nothing Then
                Do While Marshal.ReleaseComObject(oMailItem) > 0
                Loop
            End If
            If theItemObj IsNot Nothing Then
                Do While Marshal.ReleaseComObject(theItemObj) > 0
                Loop
            End If
            If theFolder IsNot Nothing Then
                Do While Marshal.ReleaseComObject(theFolder) > 0
                Loop
            End If
            CheckingGlobalEmail = False
        End Try
        Return theNum
    End Function

    ''' <summary>
    ''' Works as a one-shot: it disables itself before sending WM_MYMESSAGES13 and fires again only
    ''' when HandleGloblaEmailCall re-enables it.
    ''' </summary>
    Private Sub TimerGlobalEmail_Tick(sender As Object, e As EventArgs) Handles TimerGlobalEmail.Tick
        Me.TimerGlobalEmail.Enabled = False
        Me.SendMessage(WM_MYMESSAGES13, IntPtr.Zero, IntPtr.Zero) 'GlobalEmail message
    End Sub

End Class
