' Handles the add-in's database-backed email tasks: checking the connection, looking up how many
' emails share a client action, and resolving a calendar folder path, all through DataProvider.
' MoveEmailToNewAction and ScanForMissingEmails combine these lookups with the Outlook object
' model. The first detaches a single selected mail from its action. The second walks emails the
' database lists with a null user state, finds each one in the Inbox or Sent Items, and saves or
' re-handles it. Both release every COM object they acquire in Finally blocks, and the scan
' reports its progress through shared bgwEmailHandling_ fields.
Imports System.Collections.Generic
Imports System.Linq
Imports Microsoft.VisualBasic
Imports AddinExpress.MSO
Imports System.Runtime.InteropServices
Imports Outlook = Microsoft.Office.Interop.Outlook
Imports AddinExpress.OL
Imports System.Security
Imports System.Reflection
Imports System.IO
Imports System.Threading
Imports Microsoft.Win32
Imports SharedInterface
Imports System.Data.SqlClient

Partial Public Class AddinModule
    Inherits AddinExpress.MSO.ADXAddinModule

#Region " DATABASE METHODS"

    ''' <summary>
    ''' Returns the provider's verdict and also copies it into s_DBConnectState. If the first pane
    ''' instance of AdxOlFormsCollectionItem3 exists, it is shown a connecting state before the test
    ''' and the result after it. If anything throws, the result stays False and s_DBConnectState
    ''' keeps its previous value.
    ''' </summary>
    Private Function TestDBConnection(Optional ShowMsg As Boolean = False)
        Dim UpdateState As Boolean = False
        Try
            Dim AdxForm As ADXOlForm1 = Nothing
            If AdxOlFormsCollectionItem3.FormInstanceCount > 0 Then
                AdxForm = CType(AdxOlFormsCollectionItem3.FormInstances(0), ADXOlForm1)
                AdxForm.DBStateConnecting()
            End If

            ' The form is switched to connecting before this call so the pane shows progress while
            ' the test runs.
            UpdateState = DataProvider.TestDBConnection(ShowMsg)
            s_DBConnectState = UpdateState
            If AdxForm IsNot Nothing Then
                AdxForm.DBState(UpdateState)
            End If
        Catch ex As Exception
            MyDebug.HandleLogMsg("Failed to set form state", "TestDBConnection", ex.Message & "" & vbNewLine & "" & ex.StackTrace)
        End Try

        Return UpdateState
    End Function


    ''' <summary>
    ''' Despite the name, this returns the number of emails on the action rather than a yes/no
    ''' answer, and 0 when the lookup throws. MoveEmailToNewAction treats any count above 1 as
    ''' movable.
    ''' </summary>
    Private Function IsSingleEmailOnAction(ClientActionID As Long)
        Dim prmCount As New Data.SqlClient.SqlParameter
        Dim OnCount As Integer = 0
        Try
            prmCount.ParameterName = "@OrigActionID"
            prmCount.Value = ClientActionID
            OnCount = DataProvider.Email_IsSingleEmailOnAction(prmCount)

        Catch ex As Exception
            MyDebug.HandleLogMsg("ERROR", "IsSingleEmailOnAction", ex.Message & vbNewLine & ex.StackTrace)
        End Try
        Return OnCount
    End Function

    ''' <summary>
    ''' Returns an empty string when the lookup fails, so callers cannot tell a failure from a path
    ''' that is genuinely empty.
    ''' </summary>
    Private Function GetCalendarFolderPath(OLConfigName As String, FolderID As String, StoreID As String) As String
        Dim _path As String = ""
        Try
            Dim SqlParam As SqlParameterCollection = DataProvider.GetSqlParameterCollection
            SqlParam.AddWithValue("EmpID", s_EmpID)
            SqlParam.AddWithValue("StoreID", StoreID)
            SqlParam.AddWithValue("FolderID", FolderID)

            ' OLConfigName is passed only when it is non-empty; with "" the query receives just
            ' EmpID, StoreID and FolderID.
            If OLConfigName <> "" Then
                SqlParam.AddWithValue("OLConfigName", OLConfigName)
            End If
            _path = DataProvider.GetCalendarFolderPath(SqlParam)
        Catch ex As Exception
            MyDebug.HandleLogMsg("ERROR", "GetCalendarFolderPAth", ex.Message & vbNewLine & ex.StackTrace)
        End Try
        Return _path
    End Function

    ''' <summary>
    ''' Works only when exactly one item is selected and it is a mail item; anything else falls
    ''' through silently. The mail's s_TokenName user property supplies the client action ID, and
    ''' the number of emails on that action decides the outcome. With a count above 1 and a Yes
    ''' answer, the mail is stripped of its link and passed on to MoveSelectedEmailToJX. Otherwise
    ''' an information box explains why nothing happened.
    ''' </summary>
    Private Sub MoveEmailToNewAction()
        ' Without a working database connection the method returns before it touches Outlook.
        If Not TestDBConnection() Then
            Exit Sub
        Else
            Dim Prop As Outlook.UserProperty = Nothing
            Dim Props As Outlook.UserProperties = Nothing
            Dim JXEmailID As Long = 0
            Dim obj As Object = Nothing
            Dim MItem As Outlook._MailItem = Nothing
            Dim CountOfEmails As Integer = 0
            Dim MFolder As Outlook.MAPIFolder = Nothing

            Dim FromOutlookApp As Outlook._Application = OutlookApp.Application
            Dim OutExplorer As Outlook.Explorer = FromOutlookApp.ActiveExplorer
            Dim OutSelection As Outlook.Selection = OutExplorer.Selection

            Try
                MyDebug.HandleLogMsg("Message", "MoveSelectedEmailToJX", "Checking Selections")
                If OutSelection.Count = 1 Then
                    obj = OutSelection.Item(1)
                    If Not obj Is Nothing Then
                        ' The Class value is read late-bound, so non-mail items are skipped
                        ' without a failed cast.
                        If Convert.ToInt32(obj.GetType().InvokeMember("Class", BindingFlags.GetProperty, Nothing, obj, Nothing)) = Outlook.OlObjectClass.olMail Then

                            MItem = CType(obj, Outlook._MailItem)
                            ' A missing or non-numeric property is swallowed here, which leaves
                            ' JXEmailID at 0 and produces the "not associated" message below.
                            Try
                                Props = MItem.UserProperties
                                If Not Props.Item(s_TokenName) Is Nothing Then
                                    Prop = Props.Item(s_TokenName)
                                    JXEmailID = CLng(Prop.Value)
                                End If
                            Catch ex As Exception

                            End Try

                            ' When the ID is 0 the count query is skipped, so CountOfEmails stays
                            ' 0.
                            If JXEmailID > 0 Then
                                CountOfEmails = IsSingleEmailOnAction(JXEmailID)
                            End If

                            ' Only Yes proceeds; No and Cancel both leave the mail untouched.
                            If CountOfEmails > 1 Then
                                'more then one email to move, 
                                If MessageBox.Show("This will move the selected email to a new action." & vbNewLine & "Are you sure that you want to move this email?",
                                                   "Ixrenia Email",
                                                   MessageBoxButtons.YesNoCancel,
                                                   MessageBoxIcon.Exclamation) = DialogResult.Yes Then
                                    ' Removing the property and rewriting the token text in the
                                    ' HTML body detaches the mail from its old action before it is
                                    ' saved and re-filed. For example, body text containing
                                    ' s_TokenName becomes "Moved From " followed by that same
                                    ' text.
                                    If Not Prop Is Nothing Then Prop.Delete()
                                    Dim TokenPlainText As String = s_TokenName

                                    If Not MItem.HTMLBody Is Nothing AndAlso MItem.HTMLBody.Contains(TokenPlainText) Then
                                        MItem.HTMLBody = MItem.HTMLBody.Replace(TokenPlainText, "Moved From " & TokenPlainText)
                                    End If

                                    MItem.Save()
                                    MoveSelectedEmailToJX(True, 0)
                                End If
                            ElseIf JXEmailID = 0 Then
                                System.Windows.Forms.MessageBox.Show("This email is not associated with a Ixrenia Client Action.",
                                                                     "Ixrenia Email",
                                                                     MessageBoxButtons.OK,
                                                                     MessageBoxIcon.Information)
                            Else
                                System.Windows.Forms.MessageBox.Show("This is the only email associated with Client ActionID '" & JXEmailID.ToString &
                                                                     "'." & vbNewLine & "To move an email to a new Action, there must be more then one email associated to an action.",
                                                                     "Ixrenia Email",
                                                                     MessageBoxButtons.OK,
                                                                     MessageBoxIcon.Information)
                            End If

                        End If
                    End If
                End If
            Catch ex As Exception
                MyDebug.HandleLogMsg("ERROR", "MoveEmailToNewAction", ex.Message & vbNewLine & ex.StackTrace)
                MyDebug.HandleError(ex, "MoveEmailToNewAction")
            Finally
                ' The item-level objects are released until their reference count reaches zero.
                ' Selection, Explorer and Application are released only once each.
                If Not obj Is Nothing Then
                    Do While (Marshal.ReleaseComObject(obj) > 0)
                    Loop
                End If
                If Not MItem Is Nothing Then
                    Do While (Marshal.ReleaseComObject(MItem) > 0)
                    Loop
                End If
                If Not Prop Is Nothing Then
                    Do While (Marshal.ReleaseComObject(Prop) > 0)
                    Loop
                End If
                If Not Props Is Nothing Then
                    Do While (Marshal.ReleaseComObject(Props) > 0)
                    Loop
                End If
                If Not MFolder Is Nothing Then
                    Do While (Marshal.ReleaseComObject(MFolder) > 0)
                    Loop
                End If
                If Not OutSelection Is Nothing Then
                    Marshal.ReleaseComObject(OutSelection)
                End If
                If Not OutExplorer Is Nothing Then
                    Marshal.ReleaseComObject(OutExplorer)
                End If
                If Not FromOutlookApp Is Nothing Then
                    Marshal.ReleaseComObject(FromOutlookApp)
                End If
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Exits at once for one specific provider name. The method brackets its work with
    ''' HandleSecurityManager(True/False) and clears FixedHandledIDs after the loop. Its Finally
    ''' block always sets s_InitIsComplete and reports full progress, even after an early Exit Sub
    ''' or an exception. On a normal finish it restarts HandleEmailTimer with a 5000 ms interval.
    ''' </summary>
    Private Sub ScanForMissingEmails()
        If DataProvider.GetProviderName = "Ixrenia" Then Exit Sub
        Dim outFolderItems As Outlook.Items = Nothing
        Dim outFolderItems_ As Outlook._Items = Nothing
        Dim outInboxentry As Outlook.MAPIFolder = Nothing
        Dim HAiNameSpace As Outlook._NameSpace = Nothing
        Dim HAMItem As Outlook._MailItem = Nothing
        Dim Res As String = ""

        Dim FoundFolder As String = ""

        HandleSecurityManager(True)

        Try

            Dim passthrough As New EssentialsDataProvider
            Dim EmailTbl As Data.DataSet = passthrough.GetNullUserStateEmails
            ' An empty first table ends the method here; the Finally block still runs.
            If EmailTbl.Tables.Count > 0 Then
                If EmailTbl.Tables(0).Rows.Count = 0 Then
                    Exit Sub
                End If
            End If

            'Skip emails that have already been saved
            For Each row As Data.DataRow In EmailTbl.Tables(0).Rows
                ' s_FolderCloudSaveName is joined directly to the name, so it must end in a path
                ' separator. For example, EmailID 42 gives that folder plus "42.msg".
                Dim FileName As String = s_FolderCloudSaveName & row.Item("EmailID").ToString & ".msg"
                If My.Computer.FileSystem.FileExists(FileName) Then
                    ' Clearing InFolder marks the row as already saved, so the second loop skips
                    ' it. AcceptChanges only commits the change within this DataSet.
                    row.Item("InFolder") = ""
                    row.AcceptChanges()
                    EmailTbl.AcceptChanges()
                End If
            Next

            Dim RowCount As Long = EmailTbl.Tables(0).Rows.Count
            Dim RowsDone As Long = 0

            'possible lock here if something is accessing outlook
            If HAiNameSpace Is Nothing Then HAiNameSpace = Me.OutlookApp.GetNamespace("MAPI")

            ' This Inbox handle is released and fetched again by the first row that has an
            ' InFolder value.
            outInboxentry = HAiNameSpace.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderInbox)
            outFolderItems_ = outInboxentry.Items
            FoundFolder = "Inbox"

            ' Shared progress fields are read when the WM_MYMESSAGES32 message sent to the add-in
            ' instance is handled; Total is the row count, including skipped rows.
            bgwEmailHandling_Folder = "processing"

            bgwEmailHandling_Total = EmailTbl.Tables(0).Rows.Count

            For Each row As Data.DataRow In EmailTbl.Tables(0).Rows
                RowsDone += 1
                bgwEmailHandling_Current = RowsDone
                AddinExpress.MSO.ADXAddinModule.CurrentInstance.SendMessage(WM_MYMESSAGES32, IntPtr.Zero, IntPtr.Zero)

                If Not String.IsNullOrEmpty(row.Item("InFolder")) Then
                    ' Inbox rows are matched on the named property s_JXEmailIDName being equal to
                    ' the row's EmailID. Sent Items rows replace this filter below.
                    Res = "@SQL=""" & "http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-C000-000000000046}/" & s_JXEmailIDName & """ = " & row.Item("EmailID")
                    ' The objects from the previous row are released before new ones are fetched,
                    ' so only one set is held at a time.
                    If Not HAMItem Is Nothing Then
                        Marshal.ReleaseComObject(HAMItem)
                        HAMItem = Nothing
                    End If
                    If Not outFolderItems Is Nothing Then
                        Marshal.ReleaseComObject(outFolderItems)
                        outFolderItems = Nothing
                    End If
                    If Not outFolderItems_ Is Nothing Then
                        Marshal.ReleaseComObject(outFolderItems_)
                        outFolderItems_ = Nothing
                    End If
                    If Not outInboxentry Is Nothing Then
                        Marshal.ReleaseComObject(outInboxentry)
                        outInboxentry = Nothing
                    End If
                    If row.Item("InFolder").ToString = "Inbox" Then
                        FoundFolder = "Inbox"
                        outInboxentry = HAiNameSpace.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderInbox)
                        outFolderItems_ = outInboxentry.Items

                    Else
                        'search the sent items for the action's token text
                        FoundFolder = row.Item("InFolder").ToString
                        outInboxentry = HAiNameSpace.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderSentMail)
                        outFolderItems_ = outInboxentry.Items

                        ' Each "xxx" in s_TokenPlainText is replaced by the row's ActionID. With
                        ' ActionID 17, the search looks for the token text containing "17".
                        Dim TokenPlain As String = s_TokenPlainText.Replace("xxx", row.Item("ActionID"))


                        ' The LIKE pattern with % on both sides matches the token anywhere in the
                        ' plain-text body.
                        Res = "@SQL=""" & "urn:schemas:httpmail:textdescription" & """ like '%" + TokenPlain + "%'"
                    End If
                    outFolderItems = outFolderItems_.Restrict(Res)

                    If outFolderItems.Count > 0 Then
                        ' Only the first match is used, even if the filter returns several items.
                        HAMItem = outFolderItems.Item(1)

                        ' EntryIDs already handled during this scan are skipped, so an item that
                        ' matches several rows is processed only once.
                        If FixedHandledIDs.Contains(HAMItem.EntryID) = False Then 'check to make sure we don't already have found this
                            FixedHandledIDs.Add(HAMItem.EntryID)

                            If FoundFolder = "Inbox" Then
                                'failsafe for folder
                                Dim FolderLoc As String = s_FolderCloudSaveName
                                If Not My.Computer.FileSystem.DirectoryExists(FolderLoc) Then
                                    My.Computer.FileSystem.CreateDirectory(FolderLoc)
                                End If
                                ' An existing .msg file is never overwritten, so rerunning the
                                ' scan leaves files that were already saved unchanged.
                                If Not My.Computer.FileSystem.FileExists(FolderLoc & row.Item("EmailID").ToString & ".msg") Then
                                    HAMItem.SaveAs(FolderLoc & row.Item("EmailID").ToString & ".msg", Outlook.OlSaveAsType.olMSG)
                                End If
                            Else
                                ' Sent items are processed through EmailHandler with the
                                ' sent-items store ID and an "OUT" direction rather than being
                                ' saved to a file.
                                Dim emailHandler As New EmailHandler(s_StoreIDSentItems, "OUT", "SentItems", 0)
                                emailHandler.HandleThisEmail(CType(HAMItem, Outlook.MailItem), "BUTTON", False)
                                ' HandleThisEmail releases the item it is given.
                                HAMItem = Nothing
                            End If
                        End If
                    Else
                        ' Only a row whose email was not found is cleared, so it is not searched
                        ' again; a found one keeps its row for the upload of its .msg.
                        passthrough.ClearNullUserState(row.Item("EmailID"), row.Item("ActionID"))
                    End If
                End If

            Next
            ' The list is cleared, so duplicates are suppressed only within one scan.
            FixedHandledIDs.Clear()

            ' Disabling the timer before changing the interval and enabling it again restarts the
            ' countdown from 5000 ms.
            HandleEmailTimer.Enabled = False
            HandleEmailTimer.Interval = 5000
            HandleEmailTimer.Enabled = True

        Catch ex As System.Exception
            MyDebug.HandleLogMsg("ERROR", "ScanForEmails", ex.Message & vbNewLine & ex.StackTrace)
        Finally
            If Not outFolderItems_ Is Nothing Then
                Do While (Marshal.ReleaseComObject(outFolderItems_) > 0)
                Loop
            End If
            If Not outInboxentry Is Nothing Then
                Do While (Marshal.ReleaseComObject(outInboxentry) > 0)
                Loop
            End If
            If Not outFolderItems Is Nothing Then
                Do While (Marshal.ReleaseComObject(outFolderItems) > 0)
                Loop
            End If
            If Not HAiNameSpace Is Nothing Then
                Do While (Marshal.ReleaseComObject(HAiNameSpace) > 0)
                Loop
            End If
            If Not HAMItem Is Nothing Then
                Do While (Marshal.ReleaseComObject(HAMItem) > 0)
                Loop
            End If
            ' This is set in Finally, so initialization counts as complete even when the scan
            ' failed or exited early.
            s_InitIsComplete = True

            'clean up
            HandleSecurityManager(False)
            ' Setting Current equal to Total before the last message shows the progress as
            ' finished in every exit path.
            bgwEmailHandling_Current = bgwEmailHandling_Total
            AddinExpress.MSO.ADXAddinModule.CurrentInstance.SendMessage(WM_MYMESSAGES32, IntPtr.Zero, IntPtr.Zero)

        End Try

    End Sub

#End Region

End Class
