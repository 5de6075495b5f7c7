' Handles one command sent in from another process as a DataSet: the first table's name is the
' command, and its first row holds the arguments. Depending on the command, it builds and sends or
' shows mail items, opens folders or items by entry ID, creates a calendar appointment with a
' rounded start time and records it through DataProvider, or starts the Progress form to import
' and sync contacts. It shares class-level Outlook fields such as olMailItem, olNameSpace,
' olMAPIFolder and userProperties with the rest of the partial class. Once the Try is entered, the
' Finally block turns the security manager back off, disposes the DataSet and releases the COM
' wrappers the command used.
Imports System
Imports System.Windows.Forms
Imports AddinExpress.OL
Imports System.Runtime.InteropServices.Marshal
Imports System.Threading
Imports System.Data.SqlClient
Imports System.Runtime.InteropServices
Imports AddinExpress.MSO
Imports PrivoRio.Debug
Imports Outlook = Microsoft.Office.Interop.Outlook

Partial Public Class AddinModule
	Inherits ADXAddinModule


	''' <summary>
	''' When DSRetry is given, a copy of it is processed. The Finally block disposes DS, so the
	''' caller's own DataSet stays usable for another attempt.
	''' </summary>
	Private Sub HandleIPCCommand(Optional ByVal DSRetry As DataSet = Nothing)

		' This returns before any input is read and before the security manager is switched on, so
		' nothing needs undoing.
		If DialogIsOpen() = True Then Exit Sub

		' The new DataSet is replaced on both branches below.
		Dim DS As New DataSet
		If DSRetry Is Nothing Then
			DS = XMLStringToDS()
		Else
			DS = DSRetry.Copy
		End If
		' This exit comes before the Try, so neither HandleSecurityManager call nor the cleanup
		' runs.
		If DS Is Nothing OrElse DS.Tables.Count = 0 Then Exit Sub 'Nothing came through
		Dim DR As DataRow
		Dim i As Integer
		Dim strCommand As String = ""
		' This is paired with HandleSecurityManager(False) in the Finally block, so it is switched
		' off again on success, on error, and on the early Exit Sub inside the Try.
		HandleSecurityManager(True)
		Dim Recips As Outlook.Recipients = Nothing
		Dim olApp As Outlook._Application = OutlookApp.Application
		Dim tmpitems As Outlook.Items = Nothing
		Dim TmpApptitems As Outlook.Items = Nothing
		' A table name that matches no Case below does nothing and goes straight to cleanup.
		strCommand = DS.Tables(0).TableName
		HandleLogMsg("Message", "HandleIPCCommand", "Handling Command " & strCommand)
		Try
			'handle Global E-Mail
			Select Case strCommand
				Case "NewEmail"
					Dim blnHTml As Boolean = False
					' Only the text "false", in any letter case, hides the form. Any other value,
					' including an empty one, shows it.
					If DS.Tables(0).Rows(0).Item("IsGlobalEmail").ToString.ToLower = "false" Then
						m_HideForm = True
					Else
						m_HideForm = False
					End If
					If DS.Tables(0).Rows(0).Item("body") IsNot Nothing Then
						' Indexing a column that does not exist throws rather than giving Nothing,
						' so this non-empty test is what really decides HTML. A DBNull body gives
						' "" and the mail stays plain text.
						If DS.Tables(0).Rows(0).Item("body").ToString <> "" Then blnHTml = True
					End If
					olMailItem = olApp.CreateItem(Outlook.OlItemType.olMailItem)
					Recips = olMailItem.Recipients
					Dim strRecipients As String = ""
					' Each pass takes one header field, and x is also the recipient type: 1 for
					' To, 2 for CC and 3 for BCC, matching Outlook's recipient-type values.
					For x = 1 To 3
						If x = 1 Then
							strRecipients = DS.Tables(0).Rows(0).Item("To").ToString
						ElseIf x = 2 Then
							strRecipients = DS.Tables(0).Rows(0).Item("cc").ToString
						Else
							strRecipients = DS.Tables(0).Rows(0).Item("Bcc").ToString
						End If

						' Empty pieces from doubled or trailing semicolons are skipped, so "A;;B;"
						' adds two recipients. Pieces are not trimmed.
						For Each Item In strRecipients.Split(";")
							If Item <> "" Then
								Recips.Add(Item).Type = x
							End If
						Next
					Next
					'Add Recipient Here
					olMailItem.Subject = DS.Tables(0).Rows(0).Item("subject").ToString
					' An empty Mode merges the text into the body Outlook made (its default
					' signature) when UseOutlookDefaults is set. If that flag is False, the body
					' is left untouched. Any other Mode replaces the body outright.
					If DS.Tables(0).Rows(0).Item("Mode").ToString = "" Then
						If DS.Tables(0).Rows(0).Item("UseOutlookDefaults") = True Then
							If blnHTml = True Then
								' The body goes just past the ">" that closes the opening body tag,
								' found in any case and with any attributes (Outlook writes
								' <body lang=...>).
								Dim strHtml As String = olMailItem.HTMLBody.ToString()
								' If the body has no "<BODY", Math.Max turns -1 into 0 and the
								' text goes after the first ">" in the document. If there is no
								' ">" at all, -1 + 1 puts it at the very start.
								olMailItem.HTMLBody = strHtml.Insert(strHtml.IndexOf(">", Math.Max(0, strHtml.ToUpper.IndexOf("<BODY"))) + 1, DS.Tables(0).Rows(0).Item("body").ToString)
							Else
								' The plain text is added on a new line after whatever default
								' text Outlook wrote.
								olMailItem.Body += vbCrLf & DS.Tables(0).Rows(0).Item("BodyTextOnly").ToString
							End If
						End If
					Else
						If blnHTml = True Then
							olMailItem.HTMLBody = DS.Tables(0).Rows(0).Item("body").ToString
						Else
							olMailItem.Body = DS.Tables(0).Rows(0).Item("BodyTextOnly").ToString
						End If
					End If
					userProperties = olMailItem.UserProperties
					' Global mails get only a yes/no flag. All other mails carry the
					' ClientActionID in a numeric property named by s_TokenName, plus a signature
					' holding the same ID.
					If DS.Tables(0).Rows(0).Item("IsGlobalEmail") = True Then
						userProperties.Add("GlobalEmail", Outlook.OlUserPropertyType.olYesNo, Type.Missing, Type.Missing)
						userProperty = userProperties.Item("GlobalEmail")
						userProperty.Value = True
					Else
						userProperties.Add(s_TokenName, Outlook.OlUserPropertyType.olNumber, Type.Missing, Type.Missing)
						userProperty = userProperties.Item(s_TokenName)
						userProperty.Value = DS.Tables(0).Rows(0).Item("ClientActionID")
						' Every "xxx" in the template is replaced by the ClientActionID. The match
						' is case-sensitive: start 1, count -1 means all.
						Dim sigString As String = Replace(s_TokenText, "xxx", DS.Tables(0).Rows(0).Item("ClientActionID").ToString, 1, -1, vbBinaryCompare)
						' The signature is added only when neither incoming body field already
						' holds s_TokenLookFor, so a body that already carries it is not tagged
						' twice.
						If ((DS.Tables(0).Rows(0).Item("body").ToString & "") & DS.Tables(0).Rows(0).Item("BodyTextOnly").ToString).Contains(s_TokenLookFor) = False Then 'we need to add signature here all html
							If blnHTml = True Then
								If olMailItem.HTMLBody IsNot Nothing Then
									If InStr(olMailItem.HTMLBody.ToString.ToUpper, "</BODY>") > 0 Then
										' InStr is 1-based, so subtracting 1 gives the 0-based
										' index of the "<" in "</BODY>". For example, a result of
										' 30 inserts at 29, just before the closing tag.
										olMailItem.HTMLBody = olMailItem.HTMLBody.Insert(InStr(olMailItem.HTMLBody.ToString.ToUpper, "</BODY>") - 1, sigString)
									Else
										' Without a closing body tag, the whole HTML body is
										' replaced by the signature.
										olMailItem.HTMLBody = sigString
									End If
								Else
									olMailItem.HTMLBody = sigString
								End If
							Else
								sigString = Replace(s_TokenPlainText, "xxx", DS.Tables(0).Rows(0).Item("ClientActionID").ToString, 1, -1, vbBinaryCompare)
								olMailItem.Body = olMailItem.Body & sigString
							End If
						End If
					End If
					' A second table, when present, lists attachment file paths in its first
					' column, one per row.
					If DS.Tables.Count > 1 Then 'Handle Attachments
						If DS.Tables(1).Rows.Count > 0 Then
							For Each DR In DS.Tables(1).Rows
								olMailItem.Attachments.Add(DR(0).ToString())
								HandleLogMsg("Message", "HandleIPCCommand", "Adding Attachment" & vbCrLf & DR(0).ToString())
							Next
						Else
							HandleLogMsg("Message", "HandleIPCCommand", "No Attachments To Add")
						End If
					End If
					' The flag is read as text and passed to CBool. "True" and "False" convert,
					' but an empty value throws and goes to the outer Catch before the mail is
					' sent or shown.
					If CBool(DS.Tables(0).Rows(0).Item("SendAfterCreate").ToString) = True Then
						olMailItem.Send()
						' After Send, the item is closed and discarded so no inspector is left
						' open for it.
						olMailItem.Close(Outlook.OlInspectorClose.olDiscard)
					Else
						olMailItem.Display()
						OutlookApp.ActiveInspector.Activate()
					End If
					HandleLogMsg("Message", "HandleIPCCommand", "Created Email With ClientActionID = " & DS.Tables(0).Rows(0).Item("ClientActionID").ToString)
				Case "TextMsg"
					' Text messages are marked by adding a numeric JXTextMsg property. No value is
					' set on it.
					olMailItem = olApp.CreateItem(Outlook.OlItemType.olMailItem)
					userProperties = olMailItem.UserProperties
					userProperties.Add("JXTextMsg", Outlook.OlUserPropertyType.olNumber, Type.Missing, Type.Missing)
					Recips = olMailItem.Recipients
					Dim strRecipients As String = ""
					Dim isSupport = False
					For x = 1 To 3
						If x = 1 Then
							strRecipients = DS.Tables(0).Rows(0).Item("To").ToString
							' isSupport is set only when the To field equals one fixed address
							' exactly, with nothing else in it. This switches to the attachment
							' path below.
							If strRecipients = "support@vendor.example" Then isSupport = True
						ElseIf x = 2 Then
							strRecipients = DS.Tables(0).Rows(0).Item("cc").ToString
						Else
							strRecipients = DS.Tables(0).Rows(0).Item("Bcc").ToString
						End If

						For Each Item In strRecipients.Split(";")
							If Item <> "" Then Recips.Add(Item).Type = x
						Next
					Next
					'Add Recipient Here
					olMailItem.Subject = DS.Tables(0).Rows(0).Item("subject").ToString
					If isSupport = True Then
						' The support text is written as an HTML file in a SupportTemp folder
						' under s_FolderWatcherName. Any earlier copy is deleted, and the file is
						' attached below.
						Dim strSupportTempdir As String = s_FolderWatcherName & "\SupportTemp"
						If Not My.Computer.FileSystem.DirectoryExists(strSupportTempdir) Then
							My.Computer.FileSystem.CreateDirectory(strSupportTempdir)
						End If
						strSupportTempdir = strSupportTempdir & "\SupportInfo.htm"
						If My.Computer.FileSystem.FileExists(strSupportTempdir) Then My.Computer.FileSystem.DeleteFile(strSupportTempdir)
						If s_UseSenderEmailAddress = True Then olMailItem.BodyFormat = Outlook.OlBodyFormat.olFormatHTML
						My.Computer.FileSystem.WriteAllText(strSupportTempdir, "<HTML><BODY>" & DS.Tables(0).Rows(0).Item("BodyTextOnly").ToString & "</BODY></HTML>", False)
						' Only the part before the first "<HR>" goes into the visible body. If
						' there is no "<HR>", IndexOf gives -1 and Substring throws, which the
						' outer Catch handles.
						Dim strDetails As String = DS.Tables(0).Rows(0).Item("BodyTextOnly").ToString.Substring(0, DS.Tables(0).Rows(0).Item("BodyTextOnly").ToString.ToUpper.IndexOf("<HR>"))
						' The insertion steps below run only when this returns False.
						Dim WordEditor As Boolean = HasWordAsEmailEditor(olMailItem, strDetails)
						If WordEditor = False Then
							olMailItem.Display()
							Thread.Sleep(100)
							If olMailItem.HTMLBody IsNot Nothing Then
								If InStr(olMailItem.HTMLBody.ToString.ToUpper, "<BODY>") > 0 Then
									' InStr gives the 1-based position p of "<BODY>", and p + 5 is
									' the 0-based index just past that 6-character tag. In
									' "<HTML><BODY>", p = 7, so the text goes at index 12. A body
									' tag with attributes does not match, and the body is replaced
									' instead.
									olMailItem.HTMLBody = olMailItem.HTMLBody.Insert(InStr(olMailItem.HTMLBody.ToString.ToUpper, "<BODY>") + 5, strDetails)
								Else
									olMailItem.HTMLBody = "<HTML><BODY>" & strDetails & "</BODY></HTML>"
								End If
							Else
								olMailItem.Body = strDetails
							End If
						End If
						' The attachment is added by value, so the mail carries a copy of the
						' file.
						olMailItem.Attachments.Add(strSupportTempdir, Outlook.OlAttachmentType.olByValue)
					Else
						' Ordinary text messages are sent at once without being shown.
						olMailItem.Body = DS.Tables(0).Rows(0).Item("BodyTextOnly").ToString
						olMailItem.Send()
					End If
				Case "Configuration"
					HandleLogMsg("Message", "HandleIPCCommand", "Loading Configuration")
					HandleConfiguration()
				Case "ReadQues"
					HandleLogMsg("Message", "HandleIPCCommand", "ReadQues")
					Dim IE As New EmailHandler
					IE.ReadEmailFromQue(olApp)
					' The contact follow-up runs only when a contact folder and its store are set
					' and s_ContactSyncOptionValue is at least 3.
					If s_ContactFolderID <> "" And s_ContactFolderStoreID <> "" And s_ContactSyncOptionValue >= 3 Then
						frmImportRunning = False
						' frmImportRunning is worked out again from the open forms, by looking for
						' a form named "Progress". ScanContacts relies on the value left here or
						' by SyncContacts.
						For Each f As Form In Application.OpenForms
							If f.Name = "Progress" Then
								frmImportRunning = True
								Exit For
							End If
						Next
						olNameSpace = olApp.GetNamespace("MAPI")
						If frmImportRunning = False Then
							' Exit Sub inside the Try still runs the Finally block, so the COM
							' objects are released.
							If Not TestDBConnection(False) Then Exit Sub
							frmImport = New Progress
							frmImport.Text = "Ixrenia Synchronization"
							frmImport.WindowState = FormWindowState.Minimized
							frmImport.SetFolder(olNameSpace.GetFolderFromID(s_ContactFolderID))
							frmImport.SetOlApp(olApp)
							' "ON" runs the queue in a minimized, shown form. Any other value
							' exports by rule, but only when CheckDbForContacts reports more than
							' zero records, and that form is not shown here.
							If s_ContactSyncOption = "ON" Then
								frmImport.SetMode("Que")
								frmImport.GooseQue(False)
								If frmImport IsNot Nothing Then frmImport.Show()
							Else
								If CInt(frmImport.CheckDbForContacts()) > 0 Then 'There are contacts to export by rule
									frmImport.Text = "Ixrenia Automatic Export"
									frmImport.SetMode("ByRule")
									frmImport.CheckForExportByRule()
									frmImport.GooseImportByRule()
								End If
							End If
						End If
					End If
					HandleLogMsg("Message", "HandleIPCCommand", "ReadQues DONE")
				Case "ScanContacts"
					HandleLogMsg("Message", "HandleIPCCommand", "ScanContacts")
					If s_ContactFolderID <> "" And s_ContactFolderStoreID <> "" Then
						olNameSpace = olApp.GetNamespace("MAPI")
						' This uses frmImportRunning as last set, without checking the open forms
						' again.
						If frmImportRunning = False Then
							frmImport = New Progress
							frmImport.Text = "Import Outlook Contacts to Ixrenia"
							frmImport.SetFolder(olNameSpace.GetFolderFromID(s_ContactFolderID))
							frmImport.SetOlApp(olApp)
							frmImport.SetMode("Que")
							frmImport.GooseQue(True)
							frmImport.Show()
						End If
					End If
				Case "BuildFolderTable"
					HandleLogMsg("Message", "HandleIPCCommand", "Building Folders")
					Dim HC As New HandleContacts
					HC.BuildFolderTable(olApp)
					' The completion message is sent only after BuildFolderTable returns. An
					' exception skips it.
					SendMessageToIxrenia("OutlookFoldersDone")
					HandleLogMsg("Message", "HandleIPCCommand", "Building Folders DONE")
				Case "GetItemByID"
					Dim SID As String = DS.Tables(0).Rows(0).Item("StoreID").ToString
					Dim EID As String = DS.Tables(0).Rows(0).Item("EntryID").ToString
					Dim FolderEID As String = DS.Tables(0).Rows(0).Item("FolderEID").ToString
					Dim ItemType As String = DS.Tables(0).Rows(0).Item("Item").ToString
					Dim Reset As Boolean = False
					Try
						olNameSpace = olApp.GetNamespace("MAPI")
						' "Folder" tries the folder's own entry ID first. If that fails, it falls
						' back to the calendar of the mailbox named in the folder's path.
						If ItemType = "Folder" Then
							Dim gotToFolder As Boolean = False
							Try
								' The empty Catch makes a failed lookup fall through to the
								' mailbox fallback.
								olMAPIFolder = olNameSpace.GetFolderFromID(EID)
								olMAPIFolder.Display()
								gotToFolder = True
							Catch ex As Exception
							End Try

							If gotToFolder = False Then
								Dim Rec As Outlook.Recipient = Nothing
								Dim MailBoxName As String = ""
								Try
									Dim strPath As String = GetCalendarFolderPath("", EID, SID)
									' The mailbox name is the first path segment with "Mailbox - "
									' removed, so "Mailbox - Sales\Calendar" gives "Sales". A path
									' with no backslash makes Substring throw, and the message
									' below is shown.
									MailBoxName = Replace(strPath.Substring(0, strPath.IndexOf("\")), "Mailbox - ", "")
									Rec = olNameSpace.CreateRecipient(MailBoxName)
									Rec.Resolve()
									If Rec.Resolved = True Then
										olMAPIFolder = olNameSpace.GetSharedDefaultFolder(Rec, Outlook.OlDefaultFolders.olFolderCalendar)
										olMAPIFolder.Display()
									End If
								Catch ex As Exception
									HandleLogMsg("ERROR", "HandleIPCCommand", "Get Folder ERROR " & ex.Message & vbCrLf & ex.StackTrace)
									MessageBox.Show("Could Not Open Folder For " & MailBoxName, "Ixrenia Outlook Add-in", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
								Finally
									If Rec IsNot Nothing Then ReleaseComObject(Rec)
								End Try
							End If
						ElseIf ItemType = "Mail" Then
							olMailItem = olNameSpace.GetItemFromID(EID, SID)
							olMailItem.Display()
						ElseIf ItemType = "Contact" Then
							olContactItem = olNameSpace.GetItemFromID(EID, SID)
							olContactItem.Display()
						ElseIf ItemType = "Appointment" Then
							Try
								' The appointment is looked up without a store ID. On failure, its
								' folder is searched for an item whose token property equals
								' ActionID.
								olAppointmentItem = olNameSpace.GetItemFromID(EID)
								olAppointmentItem.Display()
							Catch ex As Exception
								Try
									olMAPIFolder = olNameSpace.GetFolderFromID(FolderEID)
									tmpitems = olMAPIFolder.Items
									' The filter reads like "[TokenName] = '42'". The first match
									' is displayed.
									TmpApptitems = tmpitems.Restrict("[" & s_TokenName & "] = '" & DS.Tables(0).Rows(0).Item("ActionID").ToString & "'")
									If TmpApptitems.Count > 0 Then
										olAppointmentItem = TmpApptitems.Item(1)
										olAppointmentItem.Display()
									Else
										Reset = True
									End If
								Catch ex2 As Exception
									Reset = True
								End Try

								' Reset is set when nothing matched or the search threw. The user
								' then chooses, and ResetAppointment is called with True to make a
								' new appointment or False otherwise.
								If Reset = True Then
									PutMeOnTop()
									If MessageBox.Show("Could not find the requested Appointment for Client ActionID " & DS.Tables(0).Rows(0).Item("ActionID").ToString & vbCrLf & "Would you like to create a new appointment?", "Ixrenia Outlook Addin", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
										ResetAppointment(DS.Tables(0).Rows(0).Item("ActionID"), True)
									Else
										ResetAppointment(DS.Tables(0).Rows(0).Item("ActionID"), False)
									End If
								End If
							End Try
						End If
					Catch ex As Exception
						' Errors here are shown and not rethrown, so the outer handler and its
						' m_HideForm reset do not run for this command.
						MsgBox(ex.Message)
					End Try
				Case "MakeAppt"
					Dim SID As String = DS.Tables(0).Rows(0).Item("StoreID").ToString
					Dim FolderID As String = DS.Tables(0).Rows(0).Item("FolderID").ToString
					Dim FolderName As String = DS.Tables(0).Rows(0).Item("OLConfigName").ToString
					Dim gotFolder As Boolean = False
					olNameSpace = olApp.GetNamespace("MAPI")
					' The folder is tried without the store ID and then with it. Both failures are
					' swallowed, and a success on either leaves gotFolder True.
					Try
						olMAPIFolder = olNameSpace.GetFolderFromID(FolderID)
						gotFolder = True
					Catch ex As Exception
					End Try
					Try
						olExplorer = olApp.ActiveExplorer
						olMAPIFolder = olNameSpace.GetFolderFromID(FolderID, SID)
						gotFolder = True
					Catch ex As Exception
					End Try

					' The fallback first resolves OLConfigName as a recipient. It then tries the
					' last segment of the folder path, and then the mailbox segment. For "Mailbox
					' - Sales\Calendar\Team", that is "Team" and then "Sales".
					If gotFolder = False Then
						Dim Rec As Outlook.Recipient = Nothing
						Try
							Rec = olNameSpace.CreateRecipient(FolderName)
							Rec.Resolve()
							If Rec.Resolved = True Then
								olMAPIFolder = olNameSpace.GetSharedDefaultFolder(Rec, Outlook.OlDefaultFolders.olFolderCalendar)
								gotFolder = True
							Else
								Dim strPath As String = GetCalendarFolderPath(FolderName, FolderID, SID)
								If strPath <> "" Then
									FolderName = strPath.Substring(strPath.LastIndexOf("\") + 1)
									Rec = olNameSpace.CreateRecipient(FolderName)
									Rec.Resolve()
									If Rec.Resolved = True Then
										olMAPIFolder = olNameSpace.GetSharedDefaultFolder(Rec, Outlook.OlDefaultFolders.olFolderCalendar)
										gotFolder = True
									Else
										FolderName = Replace(strPath.Substring(0, strPath.IndexOf("\")), "Mailbox - ", "")
										Rec = olNameSpace.CreateRecipient(FolderName)
										Rec.Resolve()
										If Rec.Resolved = True Then
											olMAPIFolder = olNameSpace.GetSharedDefaultFolder(Rec, Outlook.OlDefaultFolders.olFolderCalendar)
											gotFolder = True
										Else
											MessageBox.Show("Could Not Resolve '" & strPath & "'" & vbCrLf & "Verify Your Outlook Folder Setup And Try Again...", "Ixrenia Outlook Add-in", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
										End If
									End If
								End If
							End If
						Catch ex As Exception
							HandleLogMsg("ERROR", "HandleIPCCommand", "Get Folder ERROR " & ex.Message & vbCrLf & ex.StackTrace)
							MessageBox.Show("Could Not Find Requested Outlook Folder!" & vbCrLf & "Verify Your Outlook Folder Setup And Try Again...", "Ixrenia Outlook Add-in", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
						Finally
							If Rec IsNot Nothing Then ReleaseComObject(Rec)
						End Try
					End If

					If gotFolder = True Then
						Dim gotAppointment As Boolean = False
						Try
							' Adding can throw when the user lacks write permission on the folder.
							' The message below covers that case, and the rest is skipped.
							olAppointmentItem = olMAPIFolder.Items.Add(Outlook.OlItemType.olAppointmentItem)
							gotAppointment = True
						Catch ex As Exception
							MsgBox("Could not create calendar item!" & vbCrLf & "Contact your IT professional and have them confirm that you have permissions to add items to this folder and try again...", MsgBoxStyle.Exclamation, "Ixrenia - Create Calendar Item")
						End Try

						If gotAppointment = True Then
							' Saving gives the item an EntryID. The wrapper is then fully released
							' and the item fetched again by that ID, without a store ID, before
							' the fields are set.
							olAppointmentItem.Save()
							Dim eid As String = olAppointmentItem.EntryID
							FinalReleaseComObject(olAppointmentItem)
							olAppointmentItem = Nothing
							olAppointmentItem = olNameSpace.GetItemFromID(eid)
							olAppointmentItem.Subject = DS.Tables(0).Rows(0).Item("Subject").ToString
							olAppointmentItem.Body = DS.Tables(0).Rows(0).Item("Body").ToString
							Dim d As DateTime = Date.Now
							Dim fieldDate As DateTime = DS.Tables(0).Rows(0).Item("DueDate")
							' The start is DueDate moved by the gap between now and the due time
							' of day, taken as absolute hours and minutes. Gap minutes of 0–15 add
							' one more hour, 16–45 add 1h30m, and over 45 add two hours. With a
							' 09:00 due time at 14:20, the gap is 5:20, giving +6h30m and a 15:30
							' start.
							Dim dfull As TimeSpan = d.TimeOfDay.Subtract(fieldDate.TimeOfDay)
							Dim fieldAddhour As Integer = Math.Abs(dfull.Hours)
							Dim fieldAddMinute As Integer = 0
							Dim fieldMinuteCalc As Integer = Math.Abs(dfull.Minutes)
							If fieldMinuteCalc <= 15 Then
								fieldAddhour += 1
							ElseIf fieldMinuteCalc > 15 And fieldMinuteCalc <= 45 Then
								fieldAddMinute = 30
								fieldAddhour += 1
							Else
								fieldAddhour += 2
							End If
							fieldDate = DateAdd(DateInterval.Hour, fieldAddhour, fieldDate)
							fieldDate = DateAdd(DateInterval.Minute, fieldAddMinute, fieldDate)
							Dim fieldAddMinute2 As Integer = 0
							' Minutes are then snapped: 1–29 round down to :00, :30 stays, and
							' 31–59 round up to the next hour. So 15:40 becomes 16:00 and 15:10
							' becomes 15:00.
							If fieldDate.Minute > 0 Then
								If fieldDate.Minute < 30 Then
									fieldAddMinute2 = fieldDate.Minute * -1
								Else
									If fieldDate.Minute = 30 Then
										fieldAddMinute2 = 0
									ElseIf fieldDate.Minute > 30 Then
										fieldAddMinute2 = 60 - fieldDate.Minute
									End If
								End If
							End If
							fieldDate = DateAdd(DateInterval.Minute, fieldAddMinute2, fieldDate)
							' The seconds are then cleared, so the start falls on a whole minute.
							Dim fieldAddSecond As Integer = fieldDate.Second * -1
							fieldDate = DateAdd(DateInterval.Second, fieldAddSecond, fieldDate)
							olAppointmentItem.Start = fieldDate
							If IsNumeric(DS.Tables(0).Rows(0).Item("Duration")) Then
								Dim intDuration As Double = DS.Tables(0).Rows(0).Item("Duration")
								' Duration is in hours, so 1.5 becomes 90 minutes, rounded by
								' CInt. A non-numeric Duration leaves End as Outlook set it.
								intDuration = intDuration * 60
								Dim enddate As DateTime = DateAdd(DateInterval.Minute, CInt(intDuration), fieldDate)
								olAppointmentItem.End = enddate
							End If
							Try
								userProperties = olAppointmentItem.UserProperties
								' The third argument adds the property to the folder's fields. A
								' failure here is swallowed so the appointment is still saved and
								' shown.
								userProperties.Add(s_TokenName, Outlook.OlUserPropertyType.olNumber, True, Type.Missing)
								userProperty = userProperties.Item(s_TokenName)
								userProperty.Value = DS.Tables(0).Rows(0).Item("ClientActionID")
							Catch ex As Exception
							End Try

							olAppointmentItem.Save()
							olAppointmentItem.Display()
							' Single quotes are doubled, so "Team's" becomes "Team''s". The
							' doubled form is what is passed as the @FolderName value.
							Dim strFolderName = olMAPIFolder.Name.Replace("'", "''")

							Dim param As SqlParameterCollection = DataProvider.GetSqlParameterCollection
							param.AddWithValue("@ClientActionID", DS.Tables(0).Rows(0).Item("ClientActionID"))
							param.AddWithValue("@FolderStoreID", SID)
							param.AddWithValue("@FolderEID", FolderID)
							param.AddWithValue("@EntryId", eid)
							param.AddWithValue("@FolderName", strFolderName)
							' The new entry ID, store, folder and ClientActionID are recorded
							' against the action through DataProvider.
							DataProvider.Calendar_RecreateDeletedAppt(param)
						End If
					End If
				Case "SyncContacts"
					'this message comes on connection from ixrenia if it was offline
					If s_ContactFolderID <> "" And s_ContactFolderStoreID <> "" Then
						olNameSpace = olApp.GetNamespace("MAPI")
						HandleLogMsg("Messgage", "HandleIPCCommand", "SyncContacts")
						HandleLogMsg("Messgage", "HandleIPCCommand", "SyncContacts-frmImportRunning = " & frmImportRunning.ToString)
						' As in ReadQues, the running flag is rebuilt from the open forms before a
						' new Progress form is started.
						frmImportRunning = False
						For Each f As Form In Application.OpenForms
							If f.Name = "Progress" Then
								frmImportRunning = True
								HandleLogMsg("Messgage", "HandleIPCCommand", "SyncContacts-frmImportRunning is running ")
								Exit For
							End If
						Next
						If frmImportRunning = False Then
							HandleLogMsg("Messgage", "HandleIPCCommand", "SyncContacts-INIT")
							frmImport = New Progress
							frmImport.SetInitSync("")
							frmImport.SetFolder(olNameSpace.GetFolderFromID(s_ContactFolderID))
							frmImport.SetOlApp(olApp)
							' Only the provider name checked here gets the Normal, InitSync and
							' export branches. Every other provider runs the Essentials import.
							If DataProvider.GetProviderName = "Ixrenia" Then
								If DS.Tables(0).Rows(0).Item("SyncCommand") = SyncCommand.Normal Then
									Dim z As Integer = frmImport.CheckDbForContacts()
									HandleLogMsg("Messgage", "HandleIPCCommand", "CheckDbForContacts Returned " & z.ToString & " records")
									' Normal sync opens the form only when CheckDbForContacts
									' returns more than zero. Both branches differ only in the
									' window title.
									If z > 0 Then
										If s_ContactSyncOption = "ON" Then
											frmImport.Text = "Ixrenia Automatic Synchronization"
											frmImport.SetMode("Default")
											frmImport.Show()
											frmImport.WindowState = FormWindowState.Normal
											frmImport.GooseImport()
										Else 'ON/OFF
											frmImport.Text = "Ixrenia Automatic Export"
											frmImport.SetMode("Default")
											frmImport.Show()
											frmImport.WindowState = FormWindowState.Normal
											frmImport.GooseImport()
										End If
									End If
								ElseIf DS.Tables(0).Rows(0).Item("SyncCommand") = SyncCommand.InitSync Then ' init sync
									If s_ContactSyncOption = "ON" Then
										frmImport.Text = "Initializing Automatic Synchronization"
										frmImport.SetMode("Que")
										frmImport.SetInitSync("Sync")
										frmImport.GooseQue(True)
									Else 'On/Off Sync
										frmImport.Text = "Initializing Automatic Export"
										frmImport.SetMode("ByRule")
										frmImport.CheckForExportByRule()
										frmImport.GooseImportByRule()
									End If
									frmImport.Show()
								Else 'export 
									frmImport.SetMode("ByRule")
									frmImport.CheckForExportByRule()
									frmImport.GooseImportByRule()
									frmImport.Show()
								End If
							Else
								frmImport.SetMode("Essentials")
								frmImport.GooseImportEssentails()
								frmImport.Show()
							End If
						End If
					Else
						HandleLogMsg("Messgage", "HandleIPCCommand", "SyncContacts-Failed running = " & frmImportRunning.ToString)
						' With no contact folder configured and option "3" or "4", the user is
						' told how to set one up, and the folder IDs are cleared and sync set to
						' "OFF".
						If s_ContactSyncOption = "3" Or s_ContactSyncOption = "4" Then
							MsgBox("You do not have a contact folder setup in Ixrenia" & vbCrLf & "To setup your contact folder:" & vbCrLf & "     1) From Ixrenia's Main Menu click Database Tools" & vbCrLf & "     2) Click Update Outlook" & vbCrLf & "     3) Select your contact folder", MsgBoxStyle.Information, "Ixrenia Addin")
							s_ContactFolderID = ""
							s_ContactFolderStoreID = ""
							s_ContactSyncOption = "OFF"
						End If
					End If

			End Select
		Catch ex As Exception
			HandleError(ex, "HandleIPCCommand  ERROR " & ex.Message & vbCrLf & ex.StackTrace)
			HandleLogMsg("ERROR", "HandleIPCCommand", "ERROR " & ex.Message & vbCrLf & ex.StackTrace)
			' After any error the form flag is reset to hidden, whatever the command set earlier.
			m_HideForm = True
		Finally
			' DS is either freshly parsed or a copy, so disposing it never touches the caller's
			' DataSet.
			DS.Dispose()
			HandleSecurityManager(False)
			' These class-level fields are reused across commands, so every runtime-callable
			' wrapper reference to them is dropped here and the field cleared, so a later command
			' that does not set it again does not release it twice. The local wrappers below are
			' released once.
			If olMAPIFolder IsNot Nothing Then Do : Loop While ReleaseComObject(olMAPIFolder) > 0 : olMAPIFolder = Nothing
			If olMailItem IsNot Nothing Then Do : Loop While ReleaseComObject(olMailItem) > 0 : olMailItem = Nothing
			If olContactItem IsNot Nothing Then Do : Loop While ReleaseComObject(olContactItem) > 0 : olContactItem = Nothing
			If olAppointmentItem IsNot Nothing Then Do : Loop While ReleaseComObject(olAppointmentItem) > 0 : olAppointmentItem = Nothing
			If olNameSpace IsNot Nothing Then Do : Loop While ReleaseComObject(olNameSpace) > 0 : olNameSpace = Nothing
			If userProperty IsNot Nothing Then ReleaseComObject(userProperty)
			If userProperties IsNot Nothing Then ReleaseComObject(userProperties)
			If tmpitems IsNot Nothing Then ReleaseComObject(tmpitems)
			If TmpApptitems IsNot Nothing Then ReleaseComObject(TmpApptitems)
			If Recips IsNot Nothing Then ReleaseComObject(Recips)
		End Try
	End Sub

End Class
