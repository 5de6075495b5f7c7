' Handles Outlook explorer, inspector and send events for the add-in, and turns request files
' found in a watched folder into mail items. A folder switch records the folder's name, store ID
' and backslash-joined path in shared fields, then resets the first pane form instance. Inspector
' activation removes merge marker properties from unsent mail. ItemSend holds back flagged mail
' that lacks a token and passes other mail to EmailHandler, arming SentItemsTimer.
' CheckForMissedRequest reads pending XML request files and routes them to HandleIPCCommand or
' HandleFileWatcherCommand, which serialises on lockThis; item-creating paths bracket their work
' with HandleSecurityManager(True) and then (False).
Option Explicit On

Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop
Imports Microsoft.Win32
Imports System.Data.Common
Imports System.IO
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports System.Data.SqlClient
Imports System.Threading
Imports System.Windows.Forms

Imports Outlook = Microsoft.Office.Interop.Outlook


Partial Public Class AddinModule
    Inherits AddinExpress.MSO.ADXAddinModule

#Region " Member Variables "

    '¿FORTEST ONLY
    '<FORTEST ONLY>

#End Region


#Region "Public Properties"

#End Region

#Region "Explorer Selection Change and Inspector Events"
    Private Sub adxOutlookEvents_ExplorerFolderSwitch(ByVal sender As Object, ByVal explorer As Object) _
        Handles adxOutlookEvents.ExplorerFolderSwitch


        ' This variable is reassigned while walking up to parent folders, so the Finally block
        ' releases whichever folder it points to last.
        Dim myMapiFolder As Outlook.MAPIFolder = Nothing
        Try

            ' The explorer arrives as a late-bound Object, so currentfolder is resolved at
            ' runtime. An explorer with no folder leaves all shared fields as the previous switch
            ' set them, and the pane form is not refreshed.
            If explorer.currentfolder Is Nothing Then Exit Sub

            ' Cleared before classification so that a skip set by an earlier non-mail folder does
            ' not carry over to this one.
            s_SkipExpSelectionChange = False
            myMapiFolder = explorer.currentfolder

            ' This name may be replaced below when the folder lies under Sent Items or Sync
            ' Issues.
            s_CurrentFolderName = myMapiFolder.Name
            s_CurrentFolderID = myMapiFolder.StoreID

            ' With contact sync on, SkipEvent is cleared only when the new folder's EntryID
            ' matches the contact folder; other folders leave it unchanged. With sync off, every
            ' switch clears it.
            If s_ContactSyncOption = "ON" Then
                If myMapiFolder.EntryID = s_ContactFolderID Then
                    SkipEvent = False
                    MyDebug.HandleLogMsg("EVENT", "ExplorerFolderSwitch", "SkipEvent = False ")
                End If
            Else
                SkipEvent = False
            End If

            ' Non-mail folders and the three system folders, matched by exact display name, set
            ' the selection-change skip flag and get no full path computed.
            If myMapiFolder.DefaultItemType <> Outlook.OlItemType.olMailItem Then
                s_SkipExpSelectionChange = True
            ElseIf myMapiFolder.Name = "Drafts" Or
                    myMapiFolder.Name = "Deleted Items" Or
                    myMapiFolder.Name = "Outbox" Then
                s_SkipExpSelectionChange = True
            Else
                ' Folder names are collected from this folder up to the top of the hierarchy and
                ' then joined in reverse order.
                Dim folderFullName As String = ""
                Dim folders As Collection = New Collection
                folders.Add(myMapiFolder.Name)
                Do While myMapiFolder.Parent IsNot DBNull.Value
                    ' Any failure while reading or converting a parent ends the walk, keeping the
                    ' names gathered so far.
                    Try
                        Dim parentFolder As Outlook.MAPIFolder = myMapiFolder.Parent
                        ' Each child is released before moving up, so only one folder reference is
                        ' held at a time.
                        Marshal.ReleaseComObject(myMapiFolder)
                        myMapiFolder = parentFolder
                        If myMapiFolder IsNot Nothing Then
                            folders.Add(myMapiFolder.Name)
                        End If
                    Catch ex As Exception
                        Exit Do
                    End Try
                Loop

                Dim folderCount As Integer = 0
                folderCount = folders.Count

                ' Collection is 1-based, so reading from Count down to 1 puts the top folder
                ' first. For example, the collected names Inbox then Mailbox give
                ' "Mailbox\Inbox\".
                Do While folderCount >= 1
                    folderFullName += (folders.Item(folderCount) & "\")
                    folderCount -= 1
                Loop

                s_CurrentFolderFullName = folderFullName
                ' Every segment is followed by a backslash, so "\Sent Items\" only matches a
                ' segment after the first. For example, "Mailbox\Sent Items\Archive\" reports
                ' "Sent Items".
                If folderFullName.Contains("\Sent Items\") Then
                    s_CurrentFolderName = "Sent Items"
                ElseIf folderFullName.Contains("\Sync Issues\") Then
                    s_CurrentFolderName = "Sync Issues"
                End If
            End If

        Catch ex As Exception
            MyDebug.HandleLogMsg("ERROR", "ExplorerFolderSwitch", "ERROR " & ex.Message & vbCrLf & ex.StackTrace)
        Finally
            If myMapiFolder IsNot Nothing Then
                Marshal.ReleaseComObject(myMapiFolder)
            End If
        End Try

        ' This runs in its own Try so a failure in the folder analysis above still lets the pane
        ' reset. Errors here are ignored.
        Try
            Dim AdxOlFormManualDisplay As ADXOlForm1 = Nothing

            ' Only the first form instance is reset. Its placeholder text depends on whether
            ' initialisation has completed.
            If AdxOlFormsCollectionItem3.FormInstanceCount > 0 Then
                AdxOlFormManualDisplay = CType(AdxOlFormsCollectionItem3.FormInstances(0), ADXOlForm1)
                AdxOlFormManualDisplay.HandleManualDisplay(0)
                If s_InitIsComplete = True Then
                    AdxOlFormManualDisplay.HandleDisplay("---", "<No Selection>", False, "0")
                Else
                    AdxOlFormManualDisplay.HandleDisplay("---", "----", False, "0")
                End If
            End If
        Catch ex As Exception
            'just skip the code
        End Try

    End Sub

    ''' <summary>
    ''' Inline responses in the reading pane get no processing here.
    ''' </summary>
    Private Sub adxOutlookEvents_ExplorerInlineResponse(sender As Object, itemObject As Object) _
        Handles adxOutlookEvents.ExplorerInlineResponse
    End Sub

    ''' <summary>
    ''' For an unsent mail item without a WIP user property, deletes the GlobalEmail, email-ID,
    ''' token and ClientID user properties where present. This means ItemSend no longer finds the
    ''' GlobalEmail flag on that item.
    ''' </summary>
    Private Sub adxOutlookEvents_InspectorActivate(ByVal sender As Object, ByVal inspector As Object, ByVal folderName As String) _
        Handles adxOutlookEvents.InspectorActivate

        If inspector Is Nothing Then Exit Sub

        Dim oInsp As Outlook.Inspector = inspector
        Dim currentItem As Outlook.MailItem = Nothing
        Dim currentItemProps As Outlook.UserProperty = Nothing
        Dim currentItemProperties As Outlook.UserProperties = Nothing

        If oInsp IsNot Nothing Then
            Try
                ' TryCast yields Nothing for non-mail items such as meetings, which skip all the
                ' work below.
                currentItem = TryCast(oInsp.CurrentItem, Outlook.MailItem)
                If currentItem IsNot Nothing Then
                    If currentItem.Sent = False Then
                        currentItemProperties = currentItem.UserProperties

                        ' A WIP property keeps all four markers in place.
                        If currentItemProperties.Item("WIP") Is Nothing Then
                            If currentItemProperties.Item("GlobalEmail") IsNot Nothing Then
                                currentItemProps = currentItemProperties.Item("GlobalEmail")
                                currentItemProps.Delete()
                                MyDebug.HandleLogMsg("Message", "InspectorActivate", "Deleted GlobalEmail UP")
                            End If

                            If currentItemProperties.Item(s_JXEmailIDName) IsNot Nothing Then
                                currentItemProps = currentItemProperties.Item(s_JXEmailIDName)
                                currentItemProps.Delete()
                                MyDebug.HandleLogMsg("Message", "InspectorActivate", "Deleted " & s_JXEmailIDName & " UP")
                            End If

                            If currentItemProperties.Item(s_TokenName) IsNot Nothing Then
                                currentItemProps = currentItemProperties.Item(s_TokenName)
                                currentItemProps.Delete()
                                MyDebug.HandleLogMsg("Message", "InspectorActivate", "Deleted " & s_TokenName & " UP")
                            End If

                            If currentItemProperties.Item("ClientID") IsNot Nothing Then
                                currentItemProps = currentItemProperties.Item("ClientID")
                                currentItemProps.Delete()
                                MyDebug.HandleLogMsg("Message", "InspectorActivate", "Deleted ClientID UP")
                            End If
                        End If
                    End If
                End If
            Catch ex As Exception
                MyDebug.HandleLogMsg("Error", "InspectorActivate", ex.Message)
            Finally
                If currentItem IsNot Nothing Then
                    Marshal.ReleaseComObject(currentItem)
                End If

                If currentItemProperties IsNot Nothing Then
                    Marshal.ReleaseComObject(currentItemProperties)
                End If

                If currentItemProps IsNot Nothing Then
                    Marshal.ReleaseComObject(currentItemProps)
                End If
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Finds an open form whose Name is "frmSendEmail". ItemSend calls this so it does not toggle
    ''' the security manager while that form is open.
    ''' </summary>
    Private Function IsfrmSendEmailRunning() As Boolean
        Dim MyForms As IEnumerator = Nothing
        Dim isRunning As Boolean = False

        Try
            MyForms = System.Windows.Forms.Application.OpenForms.GetEnumerator

            While (MyForms.MoveNext)
                If (CType(MyForms.Current, Form).Name = "frmSendEmail") Then
                    isRunning = True
                    Exit While
                End If
            End While
        Finally
            ' The enumerator is disposed only when it implements IDisposable.
            If TypeOf MyForms Is IDisposable Then
                TryCast(MyForms, IDisposable).Dispose()
            End If
        End Try

        Return isRunning
    End Function

    ''' <summary>
    ''' Checks each outgoing mail item before Outlook sends it. Setting e.Cancel keeps the item
    ''' unsent. Items that pass are prepared by EmailHandler, and the sent-items timer is armed.
    ''' </summary>
    Private Sub adxOutlookEvents_ItemSend(sender As Object, e As AddinExpress.MSO.ADXOlItemSendEventArgs) _
        Handles adxOutlookEvents.ItemSend

        ' Warnings are suppressed for the duration of the processing. The Finally block restores
        ' them under the same condition.
        If Not IsfrmSendEmailRunning() Then
            HandleSecurityManager(True)
        End If

        Dim itemPropertys As Outlook.UserProperties = Nothing
        Dim canSendEmail As Boolean = True
        Try

            ' Only mail items are examined; any other item passes through uncancelled.
            If TypeOf e.Item Is Outlook._MailItem Then
                itemPropertys = e.Item.UserProperties

                ' A mail flagged GlobalEmail = True that has no token property is cancelled with a
                ' message.
                If itemPropertys.Item("GlobalEmail") IsNot Nothing Then
                    If itemPropertys.Item("GlobalEmail").Value = True Then
                        If itemPropertys.Item(s_TokenName) Is Nothing Then
                            MsgBox("To send this email please use the 'Merge And Send' button.",
                            vbInformation, "Ixrenia Email Merge")
                            e.Cancel = True
                            canSendEmail = False
                        End If
                    End If
                End If
                ' With an empty connection string and this provider, the mail is still sent but
                ' skips the preparation step below.
                If s_ConnectionString = "" Then
                    If DataProvider.GetProviderName = "Ixrenia" Then
                        canSendEmail = False
                    End If
                End If

                'if userproperty setup do not evaluate this code at all
                If itemPropertys.Item("JXTextMsg") Is Nothing Then
                    ' PrepOutlookSendingEmail runs only when canSendEmail is still True. A True
                    ' result arms SentItemsTimer and marks the sent-items event as not yet
                    ' handled.
                    If canSendEmail AndAlso New EmailHandler().PrepOutlookSendingEmail(e.Item) Then
                        If SentItemsTimer.Enabled = False Then
                            SentItemsTimer.Enabled = True
                        End If

                        s_SentItemsEventHanled = False
                        ' Date.MaxValue serves as "not set", so the time of the first pending send
                        ' is kept until other code resets it.
                        If s_SentItemsEventHanledTime = Date.MaxValue Then
                            s_SentItemsEventHanledTime = Now
                        End If

                    End If
                End If
            End If
        Catch ex As Exception
            MyDebug.HandleLogMsg("ERROR", "ItemSend", "ERROR " & ex.Message & vbCrLf & ex.StackTrace)
            MyDebug.HandleError(ex, "ItemSend")
        Finally
            If itemPropertys IsNot Nothing Then
                Marshal.ReleaseComObject(itemPropertys)
                itemPropertys = Nothing
            End If

            If Not IsfrmSendEmailRunning() Then
                HandleSecurityManager(False)
            End If
        End Try


    End Sub

    ''' <summary>
    ''' Runs before Add-in Express creates a pane form instance. Setting args.Cancel prevents that
    ''' window from opening.
    ''' </summary>
    Private Sub AdxOlFormsManager1_ADXBeforeFormInstanceCreate(sender As Object, args As AddinExpress.OL.BeforeFormInstanceCreateEventArgs) _
        Handles AdxOlFormsManager1.ADXBeforeFormInstanceCreate

        'sender is AdxOlFormsManager1
        'use args.cancel=true to stop them from opening a window

        Try
            If args.Item.FormClassName = "PrivoRio.JXMail" Then
                ' m_HideForm works as a one-shot switch. Its current value decides cancellation,
                ' and it is then set back to True. When HandleFileWatcherCommand sets it False,
                ' only the next JXMail instance is allowed to open.
                args.Cancel = m_HideForm
                m_HideForm = True
            End If

            If args.Item.FormClassName = "PrivoRio.ADXOlfrmCalendarExplorer" Then
                ' The explorer layout is chosen by the host version prefix "14." or "15." versus
                ' any other version.
                If HostVersion.StartsWith("14.") Or HostVersion.StartsWith("15.") Then
                    'Outlook 2010 or 2013
                    args.Item.ExplorerLayout = CType(203, AddinExpress.OL.ADXOlExplorerLayout)
                Else
                    args.Item.ExplorerLayout = CType(3, AddinExpress.OL.ADXOlExplorerLayout)
                End If
            End If
        Catch ex As Exception
            MyDebug.HandleLogMsg("ERROR", "BeforeFormInstanceCreate", "ERROR " & ex.Message & vbCrLf & ex.StackTrace)
            MyDebug.HandleError(ex, "BeforeFormInstanceCreate")
        End Try

    End Sub

#End Region


    ''' <summary>
    ''' Writes a file of random bytes, 1 to 59 MB in size, to My Documents and returns its path,
    ''' replacing any existing file of that name. Each MB is 128 writes of the 8192-byte buffer. For
    ''' example, Fsize 5 gives 640 writes, a 5,242,880-byte file named "5MB_BlockDoc.txt".
    ''' </summary>
    Private Function LoopTestEmail_CreateAttachment() As String
        ' Static keeps one Random across calls so sizes differ between calls. A separate fresh
        ' Random fills the contents.
        Static objRandom As New Random
        Dim TempFN As String, Fsize As Integer
        Dim TempFilePath As String
        Dim ABuffer(8191) As Byte

        'Export Strings to Generate Temp files of various sizes
        Fsize = objRandom.Next(1, 60)
        TempFilePath = IO.Path.Combine(
                Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments),
                Fsize.ToString & "MB_BlockDoc.txt")

        Dim rdm As New System.Random
        If IO.File.Exists(TempFilePath) Then IO.File.Delete(TempFilePath)

        Using fstrm As IO.FileStream = IO.File.OpenWrite(TempFilePath)
            For i As Integer = 0 To Fsize * 128 - 1
                rdm.NextBytes(ABuffer)
                fstrm.Write(ABuffer, 0, ABuffer.Length)
            Next
        End Using

        LoopTestEmail_CreateAttachment = TempFilePath
    End Function

    ''' <summary>
    ''' Sends one numbered test message per call. It does so only when the outbox is empty and the
    ''' cloud save folder holds no .msg files, so repeated calls never queue more than one pending
    ''' message.
    ''' </summary>
    Public Sub LoopTestEmail()
        loadtestcount += 1

        Dim olMailItem As Outlook._MailItem = Nothing
        Try
            Dim Directory As String = s_FolderCloudSaveName
            Dim Info As New DirectoryInfo(Directory)
            Dim oFiles() As FileInfo = Info.GetFiles("*.msg")

            If GetOutboxItemCount() = 0 AndAlso oFiles.Length = 0 Then
                'Get rid of the window while we work
                HandleSecurityManager(True)

                olMailItem = CType(OutlookApp.CreateItem(Outlook.OlItemType.olMailItem), Outlook._MailItem)
                olMailItem.To = LoopTestAddress
                olMailItem.Subject = LoopTestSubject & " - " & loadtestcount.ToString
                olMailItem.Body = LoopTestSubject & " - " & loadtestcount.ToString

                ' The generated attachment file stays in My Documents after sending.
                If LoopTestAddAttachment Then _
                    olMailItem.Attachments.Add(LoopTestEmail_CreateAttachment(),,,)
                olMailItem.Send()

                HandleSecurityManager(False)
            End If
        Catch ex As Exception
            MyDebug.HandleLogMsg("ERROR", "LoopTestEmail", "ERROR " & ex.Message & vbCrLf & ex.StackTrace)
        Finally
            If olMailItem IsNot Nothing Then
                Marshal.ReleaseComObject(olMailItem)
            End If
        End Try

    End Sub


    ''' <summary>
    ''' Builds a one-row DataSet with To, cc, Bcc, subject and body, then creates a mail marked with
    ''' a JXTextMsg property so that ItemSend skips preparation. A recognised To address shows the
    ''' item on screen; otherwise the plain body is sent directly.
    ''' </summary>
    Public Sub TestEmail() 'TextOnlyDS
        '** Create TextOnlyDS -- Email text
        Dim TextOnlyDS As DataSet = New DataSet
        Dim tableTextOnly As DataTable = TextOnlyDS.Tables.Add("TextMsg")
        tableTextOnly.Columns.Add("To", GetType(System.String))
        tableTextOnly.Columns.Add("cc", GetType(System.String))
        tableTextOnly.Columns.Add("Bcc", GetType(System.String))
        tableTextOnly.Columns.Add("subject", GetType(System.String))
        tableTextOnly.Columns.Add("BodyTextOnly", GetType(System.String))
        tableTextOnly.Rows.Add()

        tableTextOnly.Rows(0)("To") = "support@mailtest.example"
        tableTextOnly.Rows(0)("cc") = ""
        tableTextOnly.Rows(0)("Bcc") = ""
        tableTextOnly.Rows(0)("subject") = "Test Email"
        tableTextOnly.Rows(0)("BodyTextOnly") = "Body Text"
        HandleSecurityManager(True)
        Dim newRecipients As Outlook.Recipients = Nothing

        Dim newOutlookApp As Outlook._Application = OutlookApp.Application
        olMailItem = CType(newOutlookApp.CreateItem(Outlook.OlItemType.olMailItem),
                                Outlook._MailItem)
        userProperties = olMailItem.UserProperties

        userProperties.Add("JXTextMsg", Outlook.OlUserPropertyType.olNumber)

        newRecipients = olMailItem.Recipients

        Dim CurrentRecipient As String = ""

        Dim foundAddress As Boolean = False ' for test mode only
        Dim i As Integer
        ' The loop index doubles as the recipient type: 1, 2 and 3 map To, cc and Bcc onto
        ' Outlook's olTo, olCC and olBCC values.
        For i = 1 To 3
            If i = 1 Then
                CurrentRecipient = TextOnlyDS.Tables(0).Rows(0).Item("To").ToString()
                If CurrentRecipient = "support@mailtest.example" Then
                    foundAddress = True
                End If
            ElseIf i = 2 Then
                CurrentRecipient = TextOnlyDS.Tables(0).Rows(0).Item("cc").ToString()
            Else
                CurrentRecipient = TextOnlyDS.Tables(0).Rows(0).Item("Bcc").ToString()
            End If

            ' Addresses are semicolon-separated and empty segments are skipped, so "a@x;;b@x" adds
            ' two recipients.
            Dim _Recipients() As String = CurrentRecipient.Split(";"c)
            For Each element As String In _Recipients
                If Not element = "" Then
                    Dim newRecipient As Outlook.Recipient = newRecipients.Add(element)
                    newRecipient.Type = i
                End If
            Next
        Next

        olMailItem.Subject = TextOnlyDS.Tables(0).Rows(0).Item("subject").ToString()

        If foundAddress Then
            If s_UseSenderEmailAddress Then
                olMailItem.BodyFormat = Outlook.OlBodyFormat.olFormatHTML
            End If
            olMailItem.Display()
            Thread.Sleep(100)
            MsgBox("0")
            If Not olMailItem.HTMLBody Is Nothing Then
                MsgBox("1")
                ' The tag search is case-insensitive because the body is upper-cased before InStr.
                If InStr(olMailItem.HTMLBody.ToString().ToUpper(), "<BODY>") > 0 Then
                    MsgBox("2")
                    olMailItem.HTMLBody = olMailItem.HTMLBody.Insert(InStr(olMailItem.HTMLBody.ToString().ToUpper(), "<BODY>") + 5, _
                                              TextOnlyDS.Tables(0).Rows(0).Item("BodyTextOnly").ToString())

                Else
                    MsgBox("3")
                    Dim idx As Integer = 0
                    Dim Test As String = TextOnlyDS.Tables(0).Rows(0).Item("BodyTextOnly").ToString()

                    ' Each prefix of the body, from empty to the whole text, is written to a
                    ' numbered file and set as the HTML body in turn.
                    For idx = 0 To Test.Length
                        My.Computer.FileSystem.WriteAllText("C:\ixrenia\" & CStr(idx) & ".txt", Test.Substring(0, idx), False)
                        Me.olMailItem.HTMLBody = "<HTML><BODY>" & Test.Substring(0, idx) & "</BODY></HTML>"
                    Next
                    Me.olMailItem.HTMLBody = "<HTML><BODY>Does this work???</BODY></HTML>"
                End If
            Else
                MsgBox("4")
                olMailItem.HTMLBody = "<HTML><BODY>" & TextOnlyDS.Tables(0).Rows(0).Item("BodyTextOnly").ToString() & "</BODY></HTML>"
            End If
        Else
            olMailItem.Body = TextOnlyDS.Tables(0).Rows(0).Item("BodyTextOnly").ToString()
            olMailItem.Send()
        End If

        Exit Sub
    End Sub

#Region "Helper functions"

    ''' <summary>
    ''' Processes request files that may still be waiting in the watched folder. Exceptions are
    ''' swallowed, so a file that fails before its delete stays there for the next call.
    ''' </summary>
    Private Sub CheckForMissedRequest()
        Try

            Dim strIPCFile As String
            strIPCFile = s_FolderWatcherName & "WYWOIPC.xml"

            If My.Computer.FileSystem.FileExists(strIPCFile) = True Then

                Dim IPCDS As DataSet = New DataSet
                ' The IPC file is read whole, handed to HandleIPCCommand, and then deleted.
                IPCDS.ReadXml(strIPCFile, System.Data.XmlReadMode.Auto)

                HandleIPCCommand(IPCDS)
                My.Computer.FileSystem.DeleteFile(strIPCFile)
            End If


            strIPCFile = s_FolderWatcherName & "WYWOFW.xml"

            If My.Computer.FileSystem.FileExists(strIPCFile) = True Then

                Dim ForWatcherDS As DataSet = New DataSet
                ForWatcherDS.ReadXml(strIPCFile, System.Data.XmlReadMode.Auto)


                If ForWatcherDS.Tables.Count > 0 AndAlso ForWatcherDS.Tables(0).Rows.Count > 0 Then
                    ' The first cell of the first row names the file to act on. It is accepted
                    ' only if it has no directory part, so "sub\1.oft" is ignored.
                    Dim requestedName As String = ForWatcherDS.Tables(0).Rows(0).Item(0).ToString()
                    If requestedName = Path.GetFileName(requestedName) Then
                        ' These shared fields are the inputs to HandleFileWatcherCommand, which
                        ' clears them when it finishes.
                        ThisFileFullPath = s_FolderWatcherName & requestedName
                        ThisFileName = requestedName
                        HandleFileWatcherCommand()
                    End If
                    My.Computer.FileSystem.DeleteFile(strIPCFile)
                End If

                ' Removes the request file even when its table was empty and the delete above did
                ' not run.
                If My.Computer.FileSystem.FileExists(strIPCFile) Then
                    My.Computer.FileSystem.DeleteFile(strIPCFile)
                End If
            End If


        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Always returns False, so every caller's check passes.
    ''' </summary>
    Private Function DialogIsOpen() As Boolean
        Return False
    End Function

    ''' <summary>
    ''' Lazily creates the security manager and sets DisableOOMWarnings to the argument, writing
    ''' only when the value differs. True suppresses Outlook object-model security prompts and False
    ''' restores them. Errors are ignored.
    ''' </summary>
    Private Sub HandleSecurityManager(ByVal EnableSecurity As Boolean)

        'Get rid of the Outlook Security dialogs so we can just send the message.
        Try
            If SecurityManager1 Is Nothing Then
                SecurityManager1 = New AddinExpress.Outlook.SecurityManager
            End If

            If Not SecurityManager1.DisableOOMWarnings = EnableSecurity Then
                SecurityManager1.DisableOOMWarnings = EnableSecurity
            End If
        Catch ex As Exception
        End Try
    End Sub


    ''' <summary>
    ''' Acts on ThisFileName. An .oft file builds a GlobalEmail-flagged mail item and displays it;
    ''' an .msg file is opened through the shell; any other file runs HandleConfiguration. If
    ''' lockThis stays busy for more than 100 ms, the command is dropped and the name fields keep
    ''' their values.
    ''' </summary>
    Private Sub HandleFileWatcherCommand()
        If Monitor.TryEnter(lockThis, 100) Then

            Thread.Sleep(200)

            Dim oOlApp As Outlook._Application = OutlookApp.Application

            Dim oMailItem As Outlook._MailItem = Nothing
            Dim currentItemProps As Outlook.UserProperty = Nothing
            Dim currentItemProperties As Outlook.UserProperties = Nothing
            Dim oNewInsp As Outlook.Inspector = Nothing

            Dim ShowFormManually As Boolean = False
            Dim GetOutOfHere As Boolean = False

            Try
                s_EmailHTMLBody = String.Empty

                HandleSecurityManager(True)

                ' Empty names do nothing, but the Finally cleanup still runs.
                If ThisFileFullPath <> "" And ThisFileName <> "" Then
                    If ThisFileName.EndsWith(".oft") Then

                        ' Exit Sub still runs the Finally block, which restores warnings, clears
                        ' the names and releases lockThis.
                        If s_SupportID = "" Then
                            MessageBox.Show("Missing Ixrenia SupportID!" + vbCrLf + _
                                            "Please call Ixrenia Technical Support at 1-800-555-0100" & _
                                            " and request your Ixrenia SupportID.", _
                                            "Ixrenia", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                            Exit Sub
                        End If

                        If Not DialogIsOpen() Then
                            ' The name without its extension is the template ID. "42.oft" opens
                            ' template 42, and "0.oft" creates a blank mail with ID -1. "-7.oft"
                            ' gives ID 7, a blank mail and deletes the file, or exits when the
                            ' file is gone. A non-numeric name throws and is logged.
                            s_EmailTemplateID = CLng(ThisFileName.Substring(0, ThisFileName.LastIndexOf(".")))

                            'Override the HandleForm command to allow us to show the form.
                            m_HideForm = False
                            s_EmailHTMLBody = String.Empty
                            If s_EmailTemplateID = 0 Then
                                s_EmailTemplateID = -1
                                oMailItem = CType(oOlApp.CreateItem(Outlook.OlItemType.olMailItem), Outlook._MailItem)
                            ElseIf s_EmailTemplateID < 0 Then
                                'FYI: If we're here then somehow the file didn't get cleaned up.
                                s_EmailTemplateID = Math.Abs(s_EmailTemplateID)
                                ' Monitor locks are re-entrant, so this SyncLock on the
                                ' already-held lockThis does not block.
                                SyncLock lockThis
                                    If My.Computer.FileSystem.FileExists(ThisFileFullPath) Then
                                        oMailItem = CType(oOlApp.CreateItem(Outlook.OlItemType.olMailItem), Outlook._MailItem)

                                        My.Computer.FileSystem.DeleteFile(ThisFileFullPath)
                                    Else
                                        GetOutOfHere = True
                                    End If
                                End SyncLock
                            Else
                                Dim skipTemplateSignaturesAsString As String = GetConfigValue("SkipTemplateSignatures")
                                Dim skipTemplateSignaturesAsBoolean As Object = False
                                ' Any value starting with "t" or "T", such as "true", turns on
                                ' signature skipping; an empty value leaves it off.
                                If Not String.IsNullOrEmpty(skipTemplateSignaturesAsString) AndAlso skipTemplateSignaturesAsString.ToLower.StartsWith("t") Then
                                    skipTemplateSignaturesAsBoolean = True
                                End If

                                Thread.Sleep(200)
                                oMailItem = CType(oOlApp.CreateItemFromTemplate(ThisFileFullPath), Outlook._MailItem)

                                'Save off current signature so we can use it later in code that Saves the new Inspector
                                If m_Version >= 12 AndAlso Not skipTemplateSignaturesAsBoolean Then
                                    s_EmailHTMLBody = oMailItem.HTMLBody
                                End If
                            End If


                            If GetOutOfHere = False Then
                                currentItemProperties = oMailItem.UserProperties
                                ' The GlobalEmail = True flag makes ItemSend require the token
                                ' property before the item can be sent.
                                currentItemProperties.Add("GlobalEmail", Outlook.OlUserPropertyType.olYesNo)
                                currentItemProps = currentItemProperties.Item("GlobalEmail")
                                currentItemProps.Value = True

                                ' The inspector is obtained before Display so the editor type can
                                ' be checked first. RTF shows a message and sets m_HideForm back
                                ' to True, so the pane form stays hidden.
                                oNewInsp = oMailItem.GetInspector
                                If oNewInsp.EditorType = Outlook.OlEditorType.olEditorRTF Then
                                    MessageBox.Show("Ixrenia Email does not support RTF." & vbCrLf & vbCrLf & _
                                                    "To change your email format:" & vbCrLf _
                                                    & "     1) From the Outlook main menu, click Tools -> Options." & vbCrLf _
                                                    & "     2) The options dialog opens, click on the Mail Format tab." & vbCrLf _
                                                    & "     3) Change your message format to HTML." & vbCrLf _
                                                    & "     4) Click Apply then OK" & vbCrLf & vbCrLf _
                                                    & "Then try again...", _
                                                    "Ixrenia Outlook Add-in", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

                                    m_HideForm = True

                                Else
                                    ' Puts back the HTML body captured from the template, then
                                    ' saves and displays the item.
                                    If String.IsNullOrEmpty(s_EmailHTMLBody) = False Then
                                        oMailItem.HTMLBody = s_EmailHTMLBody
                                        s_EmailHTMLBody = String.Empty
                                    End If
                                    oMailItem.Save()
                                    oMailItem.Display()
                                End If
                            End If
                        End If

                    ElseIf ThisFileName.EndsWith(".msg") Then
                        If Not DialogIsOpen() Then
                            PutMeOnTop()
                            ' The window is brought forward first, then the .msg file is opened
                            ' with its shell association.
                            Process.Start(ThisFileFullPath)
                        End If

                    Else
                        'As we enhance this to handle other type of files, set ShowFormManually as necessary
                        ShowFormManually = True

                        ' ShowFormManually stops the active inspector from being activated below.
                        HandleConfiguration()
                    End If
                End If

                If GetOutOfHere = False Then
                    If OutlookApp.ActiveInspector() IsNot Nothing And ShowFormManually = False Then
                        OutlookApp.ActiveInspector.Activate()
                    End If
                End If

            Catch ex As Exception
                MyDebug.HandleLogMsg("ERROR", "HandleFileWatcherCommand", "ERROR " + ex.Message + vbCrLf + ex.StackTrace)
                ' Re-arming m_HideForm after a failure keeps the next JXMail form instance hidden.
                m_HideForm = True
            Finally
                If oNewInsp IsNot Nothing Then
                    Marshal.ReleaseComObject(oNewInsp)
                End If

                If oMailItem IsNot Nothing Then
                    Marshal.ReleaseComObject(oMailItem)
                End If

                If currentItemProps IsNot Nothing Then
                    Marshal.ReleaseComObject(currentItemProps)
                End If

                If currentItemProperties IsNot Nothing Then
                    Marshal.ReleaseComObject(currentItemProperties)
                End If

                If oOlApp IsNot Nothing Then
                    Marshal.ReleaseComObject(oOlApp)
                End If

                HandleSecurityManager(False)
                ' The names are cleared and the lock released last, so the next request can set
                ' the fields without racing this cleanup.
                ThisFileFullPath = String.Empty
                ThisFileName = String.Empty
                Monitor.Exit(lockThis)
            End Try
        End If
    End Sub

#End Region

End Class
