' Debugging and maintenance tools for the Outlook add-in, run from this form's menus and buttons.
' Many handlers do no Outlook work themselves: they post a ConstantsIPC value through the add-in
' module's SendMessage, or start Timer1 or Timer2, whose ticks post messages again and again.
' Values the module needs, such as s_IPCXMLString, the LoopTest fields and the s_GlobalEmail
' counters, are stored in shared variables before the message or timer is started. tsbFixEmails
' fills m_DT, which UltraGrid2 shows and reopens by EntryID on double-click. ToolStripButton2
' times a walk of the global address list with the performance counter and fills DataGridView1,
' whose double-click writes to a shared calendar.
Imports System.ServiceModel
Imports System.Xml.Serialization
Imports System.IO
Imports System.Reflection
Imports System.Xml
Imports System.Security.Cryptography
Imports PrivoRio.AddinModule

Partial Public Class frmAdvanced
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Each constant aliases a ConstantsIPC value that the handlers below pass to the add-in
    ''' module's SendMessage with both parameters zero, so the module's message handler chooses the
    ''' action from the value alone.
    ''' </summary>
    Const WM_MYMESSAGES10 = ConstantsIPC.WmSendCheckEmail  '//2034 Create test email subject=Seas, Body=Ind, From=Minn, categories=UW.., Assign property Key=Rome, value=Bur
    ''' <summary>
    ''' The messages the handler of SendMessage in the add-in module takes.
    ''' </summary>
    Const WM_MYMESSAGES1 = ConstantsIPC.WMSendSetMessage
    ''' <summary>
    ''' Sent on every Timer2 tick while a loop email test is running.
    ''' </summary>
    Const WM_MYMESSAGES24 = ConstantsIPC.WmSendCheckLoopEmail
    Const WM_MYMESSAGES27 = ConstantsIPC.WmSendFixNullEmails  '//2051  Handle Empty emails
    Const WM_MYMESSAGES33 = ConstantsIPC.WmSendClearUserProperties  '//2057 Clear selected User Properties

    'Used for speed Checking
    'This declares BOTH functions!
    Declare Function QueryPerformanceCounter Lib "Kernel32" (ByRef X As Long) As Short
    ''' <summary>
    ''' Both calls fill their ByRef argument: the counter with a raw tick count, the frequency with
    ''' ticks per second. Elapsed seconds are therefore (end - start) / frequency; for example,
    ''' 3,000,000 ticks at 10,000,000 per second is 0.3 s.
    ''' </summary>
    Declare Function QueryPerformanceFrequency Lib "Kernel32" (ByRef X As Long) As Short

    ''' <summary>
    ''' Builds the security manager and switches DisableOOMWarnings on and then off, to check that
    ''' the component loads and responds on the UI thread, and shows the outcome. It then starts
    ''' BackgroundWorker1 to run the same check on a worker thread.
    ''' </summary>
    Private Sub TestSecmandllToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TestSecmandllToolStripMenuItem.Click
        Dim strReturn As String = "Secman.dll called from Outlook Main Thread "
        Try
            '--Secman.dll
            Dim mySB As New AddinExpress.Outlook.SecurityManager
            mySB.DisableOOMWarnings = True
            mySB.DisableOOMWarnings = False
            strReturn = strReturn & " was Successfull"
        Catch ex As Exception
            strReturn = strReturn & " Failed with the following message:" & vbNewLine & ex.Message
        End Try
        MsgBox(strReturn)
        ' MsgBox is modal, so the worker starts only after the dialog is closed; RunWorkerAsync
        ' throws if the worker is still busy from an earlier click.
        BackgroundWorker1.RunWorkerAsync()
    End Sub

    Private Sub RegisterSecmandllToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RegisterSecmandllToolStripMenuItem.Click
    End Sub

    ''' <summary>
    ''' Show is non-modal, so Close runs at once and this form goes away while frmClickOnce stays
    ''' open.
    ''' </summary>
    Private Sub UpdateFormToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim f As New frmClickOnce
        f.Show()
        Me.Close()
    End Sub

    Private Sub CheckForUpdateToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckForUpdateToolStripMenuItem.Click
        AddinExpress.MSO.ADXAddinModule.CurrentInstance.CheckForUpdates()
    End Sub

    Private Sub BackgroundWorker1_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundWorker1.DoWork
        Dim strReturn As String = " Secman.dll called from New Thread"
        Try
            '--Secman.dll
            Dim mySB As New AddinExpress.Outlook.SecurityManager
            mySB.DisableOOMWarnings = True
            mySB.DisableOOMWarnings = False
            strReturn = strReturn & " was Successfull"
        Catch ex As Exception
            ' On failure the text is replaced rather than appended, so the thread prefix is
            ' dropped and the registration hint is shown instead.
            strReturn = " Failed with the following message:" & vbNewLine & ex.Message & vbNewLine & "Run regsvr32.exe c:\Program Files\Common Files\secman.dll to fix."
        End Try
        MsgBox(strReturn)
    End Sub

    Private Sub CreateTestEmailToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CreateTestEmailToolStripMenuItem.Click
        ' The add-in module builds the test email; the form passes no data with the message.
        AddinExpress.MSO.ADXAddinModule.CurrentInstance.SendMessage(WM_MYMESSAGES10, IntPtr.Zero, IntPtr.Zero)
    End Sub

    ''' <summary>
    ''' Fetches the host application from the add-in module on every access; nothing is cached on
    ''' the form.
    ''' </summary>
    Private ReadOnly Property olApp() As Outlook._Application
        Get
            Return AddinExpress.MSO.ADXAddinModule.CurrentInstance.HostApplication
        End Get

    End Property

    Private Sub GetFolders()
    End Sub

    Private Sub FoldersToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FoldersToolStripMenuItem.Click
        GetFolders()
    End Sub

    Private Sub tsbGetFolders_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        GetFolders()
    End Sub

    ''' <summary>
    ''' Reads the database rows returned by GetNullUserStateEmails, searches the selected Outlook
    ''' folder for a mail item carrying each row's EmailID, and saves each match as
    ''' &lt;EmailID&gt;.msg in s_FolderCloudSaveName. It then uploads every .msg file in that folder
    ''' through Email_Stream and binds the matches to UltraGrid2. Object-model warnings are switched
    ''' off for the whole run and switched back on in Finally.
    ''' </summary>
    Private Sub tsbFixEmails_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbFixEmails.Click
        Dim oResults1 As Outlook.Items = Nothing
        Dim oResults As Outlook._Items = Nothing
        Dim oProperty As Outlook.UserProperty = Nothing
        Dim oProperties As Outlook.UserProperties = Nothing
        Dim oFolder As Outlook.MAPIFolder = Nothing
        Dim oNS As Outlook._NameSpace = Nothing
        Dim oMail As Outlook._MailItem = Nothing
        Dim tSaveStartTime As Long = 0
        Dim HowManyFolders As Integer = 0
        Dim security As New AddinExpress.Outlook.SecurityManager
        security.DisableOOMWarnings = True '--Secman.dll
        Dim FolderName As String = ""
        m_DT = New DataTable
        m_DT.Columns.Add("Subject", GetType(String))
        m_DT.Columns.Add("ActionID", GetType(Integer))
        m_DT.Columns.Add("EmailID", GetType(Integer))
        m_DT.Columns.Add("EntryID", GetType(String))
        Try

            Dim DP As EssentialsDataProvider = New EssentialsDataProvider
            'Read data from db
            Dim results As DataSet = DP.GetNullUserStateEmails

            ' Stops early only when the first table exists and has no rows.
            If results.Tables.Count > 0 AndAlso results.Tables(0).Rows.Count = 0 Then
                MsgBox("No emails found")
                Exit Sub
            End If

            If oNS Is Nothing Then
                oNS = Me.olApp.GetNamespace("MAPI")
            End If
            ' Works on whatever folder is selected in the active explorer; if there is no explorer
            ' or folder, the exception goes to the Catch block.
            oFolder = Me.olApp.ActiveExplorer().CurrentFolder()
            FolderName = oFolder.Name
            Dim EmailCount As Integer = 0
            ' A non-mail folder, such as Contacts, ends with a message; otherwise the import runs
            ' only when the user answers Yes.
            If oFolder.DefaultItemType <> Outlook.OlItemType.olMailItem Then
                MsgBox(FolderName & " does not have a default item type of Mail." & vbCrLf & "Select a folder (like the Inbox) and try again.")
            ElseIf MessageBox.Show("This will import all emails that have an EmailID but are not in the database from " & _
                oFolder.Name & "." & vbCrLf & "Are you sure you want to do this?", "Ixrenia Outlook Add-in", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes AndAlso oFolder.DefaultItemType = Outlook.OlItemType.olMailItem Then
                HowManyFolders += 1
                oResults = oFolder.Items

                'Loop to all the emails and fix it if found
                Dim strSql As String
                Dim strTemporaryPath As String
                For Each curRow As System.Data.DataRow In results.Tables(0).Rows
                    ' Builds a DASL restriction on the named property s_JXEmailIDName, compared as
                    ' a number without quotes; for an EmailID of 42 the text ends in = 42.
                    strSql = "@SQL=" & Chr(34) & "http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-C000-000000000046}/" & s_JXEmailIDName & Chr(34) & " = " & curRow.Item("EmailID")
                    oResults1 = oResults.Restrict(strSql)
                    If oResults1.Count > 0 Then
                        '--High level folder 
                        strTemporaryPath = s_FolderCloudSaveName

                        'Save as a .msg format                   
                        If My.Computer.FileSystem.DirectoryExists(strTemporaryPath) = False Then
                            ' File paths are joined with no separator, so s_FolderCloudSaveName
                            ' must end in one; "C:\Save\" with EmailID 42 gives "C:\Save\42.msg".
                            My.Computer.FileSystem.CreateDirectory(strTemporaryPath)
                        End If

                        '--     Make sure file is deleted before overwriting it.
                        If My.Computer.FileSystem.FileExists(strTemporaryPath & curRow.Item("EmailID").ToString & ".msg") Then
                            ' The old file is deleted first so that SaveAs writes a fresh copy
                            ' under the same name.
                            My.Computer.FileSystem.DeleteFile(strTemporaryPath & curRow.Item("EmailID").ToString & ".msg")
                        End If
                        ' If the first match is not a mail item, DirectCast throws, and the Catch
                        ' block ends the whole loop, not just this row.
                        oMail = DirectCast(oResults1.Item(1), Outlook._MailItem)
                        oMail.SaveAs(strTemporaryPath & curRow.Item("EmailID").ToString & ".msg", Outlook.OlSaveAsType.olMSG)
                        ' The EntryID is kept so that UltraGrid2_DoubleClickCell can reopen this
                        ' item later.
                        m_DT.Rows.Add(New Object() {oMail.Subject, curRow.Item("ActionID"), curRow.Item("EmailID"), oMail.EntryID})
                        EmailCount += 1

                    End If
                Next
                ' Uploads every .msg file in the folder, including files left by earlier runs, so
                ' the number uploaded can differ from EmailCount.
                Dim entries() As String = Directory.GetFiles(s_FolderCloudSaveName, "*.msg")

                For Each sFile As String In entries
                    Dim oFile As System.IO.FileInfo
                    oFile = New System.IO.FileInfo(sFile)
                    ' Email_Stream receives the bare file name (for example 42.msg) together with
                    ' its full path.
                    DP.Email_Stream(oFile.Name, sFile)
                Next
                MsgBox("Uploaded " & EmailCount.ToString & " Total Emails")
            End If
        Catch ex As Exception
            ' An error stops the processing, but Finally still releases the objects and the grid
            ' below is still bound with the rows gathered so far.
            MsgBox(ex.Message & vbCrLf & ex.StackTrace)
        Finally
            If Not oResults Is Nothing Then
                ' Calling ReleaseComObject until it returns zero drops every reference the runtime
                ' wrapper holds, so the object must not be used after this point.
                While Marshal.ReleaseComObject(oResults) > 0
                End While
            End If
            If Not oProperty Is Nothing Then
                While Marshal.ReleaseComObject(oProperty) > 0
                End While
            End If
            If Not oProperties Is Nothing Then
                While Marshal.ReleaseComObject(oProperties) > 0
                End While
            End If
            If Not oFolder Is Nothing Then
                While Marshal.ReleaseComObject(oFolder) > 0
                End While
            End If
            If Not oResults1 Is Nothing Then
                While Marshal.ReleaseComObject(oResults1) > 0
                End While
            End If
            If Not oNS Is Nothing Then
                While Marshal.ReleaseComObject(oNS) > 0
                End While
            End If
            If Not oMail Is Nothing Then
                While Marshal.ReleaseComObject(oMail) > 0
                End While
            End If
            ' Restores the warnings even when the run failed or exited early.
            security.DisableOOMWarnings = False
        End Try

        UltraGrid2.DataSource = m_DT
        UltraGrid2.DisplayLayout.CaptionVisible = Infragistics.Win.DefaultableBoolean.True
        UltraGrid2.Text = "Fixed " & m_DT.Rows.Count.ToString & " Emails.  Double Click To View The Email"
        MsgBox("Fixed " & m_DT.Rows.Count.ToString & " Emails")

    End Sub

    ''' <summary>
    ''' Runs a select on tblClientActionsEmails for the given EmailID and returns True when at least
    ''' one row comes back. Any exception is swallowed, so a connection failure also returns False.
    ''' </summary>
    Private Function IsEmailInDatabase(ByVal ThisEmailID As Long) As Boolean
        Dim sqlAdapter As New SqlClient.SqlDataAdapter
        Dim sqlDs As New DataSet()
        Dim sqlCmd As SqlClient.SqlCommand = Nothing
        Dim sqlConn As New SqlClient.SqlConnection(s_ConnectionString)
        Dim result As Boolean = False

        Try
            sqlConn.Open()
            Dim strsql As String = "Select EmailID From tblClientActionsEmails  WHERE EmailID = " & ThisEmailID.ToString

            sqlCmd = New SqlClient.SqlCommand(strsql, sqlConn)
            sqlCmd.CommandType = CommandType.Text
            sqlAdapter.SelectCommand = sqlCmd
            sqlAdapter.Fill(sqlDs)
            If sqlDs.Tables.Count > 0 AndAlso sqlDs.Tables(0).Rows.Count > 0 Then
                result = True
            End If

        Catch ex As Exception
        Finally
            ' Close and Dispose run on every path, including after a failed Open.
            sqlConn.Close()
            If sqlCmd IsNot Nothing Then
                sqlCmd.Dispose()
            End If
            sqlConn.Dispose()
        End Try
        Return result
    End Function


    ''' <summary>
    ''' Reopens the email in the active row by looking up its stored EntryID through the MAPI
    ''' namespace and displaying it; a missing item or a non-mail item shows the error text.
    ''' </summary>
    Private Sub UltraGrid2_DoubleClickCell(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.DoubleClickCellEventArgs) Handles UltraGrid2.DoubleClickCell
        Dim oMail As Outlook._MailItem = Nothing
        Dim oNs As Outlook._NameSpace = Nothing
        Try
            If Not UltraGrid2.ActiveRow Is Nothing AndAlso Not UltraGrid2.ActiveRow.Cells("EntryID") Is Nothing Then
                oNs = olApp.GetNamespace("MAPI")
                oMail = DirectCast(oNs.GetItemFromID(UltraGrid2.ActiveRow.Cells("EntryID").Value), Outlook._MailItem)
                oMail.Display()
            End If
        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & ex.StackTrace)
        Finally
            If Not oMail Is Nothing Then
                While Marshal.ReleaseComObject(oMail) > 0
                End While
            End If
            If Not oNs Is Nothing Then
                While Marshal.ReleaseComObject(oNs) > 0
                End While
            End If
        End Try

    End Sub


    Private Sub UltraGrid2_InitializeLayout(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.InitializeLayoutEventArgs) Handles UltraGrid2.InitializeLayout

    End Sub

    ''' <summary>
    ''' Toggles the contact sync test; the interval is 1000 * 100 = 100,000 ms, which is 100
    ''' seconds.
    ''' </summary>
    Private Sub TestContactSyncToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TestContactSyncToolStripMenuItem.Click
        If Not Timer1.Enabled Then
            MsgBox("This will set the timer and sync contacts every 100 seconds")
            Timer1.Interval = 1000 * 100
            Timer1.Enabled = True
        Else
            MsgBox("Turned sync test off")
            Timer1.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Each tick writes a contact last-modified value of five years before today for
    ''' s_ContactFolderID, then sends a placeholder DataSet to the add-in module. Today has no time
    ''' part, so the formatted time is always 12:00 AM.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        Dim HC As New HandleContacts
        HC.WriteContactLMT(Format(DateAdd(DateInterval.Year, -5, Today.Date), "M/d/yyyy h:mm tt"), s_ContactFolderID, "11111111")
        Dim dsXferDataContact As New DataSet
        Dim dtXfer1 As DataTable
        dtXfer1 = dsXferDataContact.Tables.Add("ReadQues")
        dtXfer1.Columns.Add("VaribleName", GetType(System.String))
        dtXfer1.Columns.Add("Value", GetType(System.String))
        dtXfer1.Rows.Add(New Object() {"VaribleName", "NotImplemented"})
        dtXfer1.Rows.Add(New Object() {"Value", "NotImplemented"})

        'Add the Questions and get a Xml string to send back from Mainaddin
        s_IPCXMLString = dsXferDataContact.GetXml

        ' s_IPCXMLString must be set before this call, since the message carries no data and the
        ' module has to read the XML from the shared variable.
        AddinExpress.MSO.ADXAddinModule.CurrentInstance.SendMessage(WM_MYMESSAGES1, IntPtr.Zero, IntPtr.Zero)
    End Sub

    ''' <summary>
    ''' Finds the address list named exactly "Global Address List" and walks its entries, skipping
    ''' the current user. It adds a row for each entry with its name, class, display type, type and
    ''' member count, plus timings taken with the performance counter. Totals are written to txtC,
    ''' txtG, txtT and txtI.
    ''' </summary>
    Private Sub ToolStripButton2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton2.Click
        Dim dt As DataTable
        dt = New DataTable
        dt.Columns.Add("Name", GetType(System.String))
        dt.Columns.Add("Class", GetType(System.String))
        dt.Columns.Add("CalendarName", GetType(System.String))
        dt.Columns.Add("GAB Time", GetType(System.Double))
        dt.Columns.Add("Get Calendar Time", GetType(System.Double))
        dt.Columns.Add("Display Type", GetType(System.String))
        dt.Columns.Add("AEClass", GetType(System.String))
        dt.Columns.Add("Type", GetType(System.String))
        dt.Columns.Add("MemberCount", GetType(System.String))
        Dim oGAB As Outlook.AddressList = Nothing
        Dim oAE As Outlook.AddressEntry = Nothing
        Dim oNS As Outlook._NameSpace = Nothing
        Dim oCalendarFolder As Outlook.MAPIFolder = Nothing
        Dim oRecipient As Outlook.Recipient = Nothing
        Dim iABStartTime As Long = 0
        Dim tGABStartTime As Long = 0
        Dim tCalendarStartTime As Long = 0
        Dim iCalendarStartTime As Long = 0
        Dim i_Frequency As Long = 0
        Dim iStartTime As Long = 0
        Dim iEndTime As Long = 0
        Dim gABSeconds As Double = 0
        Dim cSeconds As Double = 0
        Try
            QueryPerformanceFrequency(i_Frequency)
            QueryPerformanceCounter(iStartTime)

            oNS = olApp.GetNamespace("MAPI")

            ' Outlook collections are 1-based, so both loops run from 1 to Count; a list with a
            ' different display name yields no rows.
            For iCount As Integer = 1 To oNS.AddressLists.Count
                If oNS.AddressLists.Item(iCount).Name = "Global Address List" Then
                    oGAB = oNS.AddressLists.Item(iCount)
                    For iCount2 As Integer = 1 To oGAB.AddressEntries.Count
                        oAE = oGAB.AddressEntries.Item(iCount2)
                        QueryPerformanceCounter(iABStartTime)
                        Dim strEntryName As String = oGAB.AddressEntries.Item(iCount2).Name
                        QueryPerformanceCounter(tGABStartTime)
                        If strEntryName <> oNS.CurrentUser.Name Then
                            QueryPerformanceCounter(tCalendarStartTime)

                            Dim strCalendarName As String = ""

                            QueryPerformanceCounter(iCalendarStartTime)

                            Dim strAEAddress As String = ""
                            Dim strAEClass As String = ""
                            Dim strAEDisplayType As String = ""
                            Dim strAEType As String = ""
                            Dim strAEMembersCount As String = ""
                            ' Each property read has its own Try, so one failing read (for example
                            ' Members on an entry that is not a list) leaves just that column
                            ' empty.
                            Try
                                strAEAddress = oAE.Name
                            Catch ex As Exception
                            End Try
                            Try
                                strAEClass = oAE.Class
                            Catch ex As Exception
                            End Try
                            Try
                                strAEDisplayType = oAE.DisplayType
                            Catch ex As Exception
                            End Try
                            Try
                                strAEType = oAE.Type
                            Catch ex As Exception
                            End Try
                            Try
                                strAEMembersCount = oAE.Members.Count.ToString
                            Catch ex As Exception
                            End Try
                            dt.Rows.Add(New Object() {strAEAddress, strAEClass, strCalendarName, (tGABStartTime - iABStartTime) / i_Frequency, (iCalendarStartTime - tCalendarStartTime) / i_Frequency, strAEDisplayType, strAEClass, strAEType, strAEMembersCount})
                        End If
                        ' Converts ticks to seconds; a 25,000-tick gap at 10,000,000 ticks per
                        ' second adds 0.0025 s.
                        gABSeconds += (tGABStartTime - iABStartTime) / i_Frequency
                        cSeconds += (iCalendarStartTime - tCalendarStartTime) / i_Frequency
                    Next
                End If
            Next
            QueryPerformanceCounter(iEndTime)
            txtC.Text = cSeconds
            txtG.Text = gABSeconds
            txtT.Text = (iEndTime - iStartTime) / i_Frequency
            ' Time not covered by the two measured parts; a 2.0 s total with 0.5 s GAB and 0.1 s
            ' calendar time shows 1.4.
            txtI.Text = ((iEndTime - iStartTime) / i_Frequency) - (cSeconds + gABSeconds)
        Catch ex As Exception
            MsgBox(ex.Message)
        Finally
            If Not oGAB Is Nothing Then
                Marshal.ReleaseComObject(oGAB)
            End If
            If Not oAE Is Nothing Then
                Marshal.ReleaseComObject(oAE)
            End If
            If Not oNS Is Nothing Then
                Marshal.ReleaseComObject(oNS)
            End If
            If Not oCalendarFolder Is Nothing Then
                Marshal.ReleaseComObject(oCalendarFolder)
            End If
            If Not oRecipient Is Nothing Then
                Marshal.ReleaseComObject(oRecipient)
            End If
        End Try

        ' Bound after Finally, so rows added before an error still appear.
        Me.DataGridView1.DataSource = dt
    End Sub

    ''' <summary>
    ''' Acts only on a row whose CalendarName cell is not empty. It resolves the row's Name as a
    ''' recipient, opens that user's shared calendar, then saves and displays a test appointment in
    ''' it.
    ''' </summary>
    Private Sub DataGridView1_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles DataGridView1.DoubleClick
        Dim oNs As Outlook._NameSpace = Nothing
        Dim oFolder As Outlook.MAPIFolder = Nothing
        Dim oRecipient As Outlook.Recipient = Nothing
        Dim oAppoinment As Outlook._AppointmentItem = Nothing

        Try
            If Not DataGridView1.CurrentRow Is Nothing AndAlso DataGridView1.CurrentRow.Cells("CalendarName").Value <> "" Then
                Dim strUser As String = CType(DataGridView1.CurrentRow.Cells("Name").Value, String)
                oNs = olApp.GetNamespace("MAPI")
                oRecipient = oNs.CreateRecipient(strUser)
                oRecipient.Resolve()
                ' A name that does not resolve does nothing and shows no message.
                If oRecipient.Resolved Then
                    oFolder = oNs.GetSharedDefaultFolder(oRecipient, Outlook.OlDefaultFolders.olFolderCalendar)
                    ' Items.Add creates the appointment in the shared calendar itself, and Save
                    ' stores it there before the window opens.
                    oAppoinment = oFolder.Items.Add(Outlook.OlItemType.olAppointmentItem)
                    oAppoinment.Subject = "Test Made From Add-in"
                    oAppoinment.Save()
                    oAppoinment.Display()
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
        Finally
            If Not oNs Is Nothing Then
                Marshal.ReleaseComObject(oNs)
            End If
            If Not oFolder Is Nothing Then
                Marshal.ReleaseComObject(oFolder)
            End If
            If Not oRecipient Is Nothing Then
                Marshal.ReleaseComObject(oRecipient)
            End If
            If Not oAppoinment Is Nothing Then
                Marshal.ReleaseComObject(oAppoinment)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Stores the subject, resets the processed and sent counters, and sets the target count before
    ''' restarting the add-in module's TimerGlobalEmail, so any tick that reads these shared values
    ''' sees the new run. CLng throws if txtCount is not numeric.
    ''' </summary>
    Private Sub cmdGlobalEmail_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdGlobalEmail.Click
        s_GlobalEmailSubject = Me.txtSubject.Text
        s_GlobalEmailCountProcessed = 0
        s_GlobalEmailCountSent = 0
        s_GlobalEmailCount = CLng(Me.txtCount.Text)
        With CType(AddinExpress.MSO.ADXAddinModule.CurrentInstance, AddinModule)
            ' Disabling and then enabling restarts the timer even if it was already running.
            .TimerGlobalEmail.Enabled = False
            .TimerGlobalEmail.Enabled = True
            .TimerGlobalEmail.Interval = 100
        End With
    End Sub

    Private Sub EssentialsSubscribeToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EssentialsSubscribeToolStripMenuItem.Click
        ' Any current subscription is aborted before a new one is sent; the order matters.
        DuplexSyncProxy.ForceAbort()
        DuplexSyncProxy.SendSubscribtion()
        MsgBox("Done")
    End Sub

    Private Sub EssentialsTestConnectionToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EssentialsTestConnectionToolStripMenuItem.Click
        DuplexSyncProxy.TestService()
    End Sub

    Private Sub ConnectionStringToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ConnectionStringToolStripMenuItem.Click
        MsgBox(s_ConnectionString)
    End Sub
    ''' <summary>
    ''' Collects the target and subject and starts Timer2 with a 100 ms first interval (1000 * 0.1).
    ''' Cancelling the address prompt returns an empty string, so the test does not start.
    ''' </summary>
    Private Sub LoopEmailTestToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LoopEmailTestToolStripMenuItem.Click
        LoopTestAddress = InputBox("Loop email test", "Enter an email address to send to", "loopmailbox@mail.example")
        LoopTestSubject = InputBox("Loop email test", "Enter a subject for you emails", "Loop Test Email ")
        LoopTestAddAttachment = False
        If Not String.IsNullOrEmpty(LoopTestAddress) Then
            Timer2.Interval = 1000 * 0.1
            Timer2.Enabled = True
        End If
    End Sub

    Private Sub ToolStripButton3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub UltraGrid4_InitializeLayout(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.InitializeLayoutEventArgs) Handles UltraGrid4.InitializeLayout

    End Sub


    ''' <summary>
    ''' Uploads every .msg file already in s_FolderCloudSaveName without searching Outlook; it
    ''' throws if the folder does not exist.
    ''' </summary>
    Private Sub ToolStripButton4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton4.Click
        Dim DP As EssentialsDataProvider
        DP = New EssentialsDataProvider
        Dim entries() As String = Directory.GetFiles(s_FolderCloudSaveName, "*.msg")
        For Each sFile As String In entries
            Dim oFile As System.IO.FileInfo
            oFile = New System.IO.FileInfo(sFile)
            DP.Email_Stream(oFile.Name, sFile)
        Next
    End Sub

    ''' <summary>
    ''' A 100 ms interval marks the first tick, which switches to the steady rate of 122 seconds
    ''' with attachments or 61 seconds without. Every tick, the first one included, asks the add-in
    ''' module to send a loop email.
    ''' </summary>
    Private Sub Timer2_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer2.Tick
        If Timer2.Interval = 1000 * 0.1 Then
            If LoopTestAddAttachment Then
                Timer2.Interval = 1000 * 122
            Else
                Timer2.Interval = 1000 * 61
            End If
        End If
        AddinExpress.MSO.ADXAddinModule.CurrentInstance.SendMessage(WM_MYMESSAGES24, IntPtr.Zero, IntPtr.Zero)
    End Sub
    Private Sub EndLoopEmailTestToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EndLoopEmailTestToolStripMenuItem.Click
        MsgBox("Ended loop test")
        Timer2.Enabled = False
    End Sub


    ''' <summary>
    ''' Only Yes clears the table; No and Cancel both leave it unchanged.
    ''' </summary>
    Private Sub ToolStripButton5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton5.Click
        Dim DP As EssentialsDataProvider
        DP = New EssentialsDataProvider
        Dim answer As Integer = MessageBox.Show("Are you sure you want to delete all records?", "Ixrenia Outlook Add-in", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question)
        If answer = DialogResult.Yes Then
            DP.ClearEmailMoveTable()
        End If
    End Sub
    ''' <summary>
    ''' Computes MD5 hashes of the profile database and of the database shipped beside the assembly,
    ''' and shows both with whether they match. Each hash is lowercase hex with the dashes removed,
    ''' 32 characters long. A missing file throws FileNotFoundException, which is not caught here.
    ''' </summary>
    Private Sub SQLSdfFileChecksumToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SQLSdfFileChecksumToolStripMenuItem.Click
        'Method copied from MainAddin to include details
        Dim myProfileName As String = AddinExpress.MSO.ADXAddinModule.CurrentInstance.OutlookProfileName
        'This returns the client profile 
        Dim dbLocal As String = s_FolderWatcherName & myProfileName & "_Data.sdf"
        Dim myProfileDbHash As String = ""
        Using md5Hash As MD5 = MD5.Create()
            Using fs As FileStream = File.OpenRead(dbLocal)
                myProfileDbHash = BitConverter.ToString(md5Hash.ComputeHash(fs)).Replace("-", "").ToLower
            End Using
        End Using

        Dim mydbHash As String = ""
        Dim mainEssentials As String = Replace(Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().GetName().CodeBase) & "\Essentials\EssentialsData.sdf", "file:\", "")
        Using md5Hash As MD5 = MD5.Create()
            Using fs As FileStream = File.OpenRead(mainEssentials)
                mydbHash = BitConverter.ToString(md5Hash.ComputeHash(fs)).Replace("-", "").ToLower
            End Using
        End Using
        ' Equal hashes mean the two files have identical bytes.
        MsgBox("ProfileDbHash = " & myProfileDbHash & vbNewLine & "DbHash = " & mydbHash & vbNewLine & _
               "ProfileDbHash = DbHash: " & (myProfileDbHash = mydbHash).ToString)
    End Sub

    ''' <summary>
    ''' Same as the plain loop test, except LoopTestAddAttachment makes Timer2_Tick switch to the
    ''' 122-second interval.
    ''' </summary>
    Private Sub StartLoopAttachmentEmailTestToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles StartLoopAttachmentEmailTestToolStripMenuItem.Click
        LoopTestAddress = InputBox("Loop attachment email test", "Enter an email address to send to", "loopmailbox@mail.example")
        LoopTestSubject = InputBox("Loop attachment email test", "Enter a subject for you emails", "Attachment Loop Test Email ")
        LoopTestAddAttachment = True
        If Not String.IsNullOrEmpty(LoopTestAddress) Then
            Timer2.Interval = 1000 * 0.1
            Timer2.Enabled = True
        End If
    End Sub

    Private Sub HandleNullEmailsToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles HandleNullEmailsToolStripMenuItem.Click
        AddinExpress.MSO.ADXAddinModule.CurrentInstance.SendMessage(WM_MYMESSAGES27, IntPtr.Zero, IntPtr.Zero)
    End Sub

    Private Sub ClearSelectedUserPropertiesToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ClearSelectedUserPropertiesToolStripMenuItem.Click
        AddinExpress.MSO.ADXAddinModule.CurrentInstance.SendMessage(WM_MYMESSAGES33, IntPtr.Zero, IntPtr.Zero)
    End Sub

    Private Sub ViewTSLastProcessedFolderToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ViewTSLastProcessedFolderToolStripMenuItem.Click
        ' Process.Start on a folder path opens it in the shell's file browser.
        Process.Start(s_FolderLastTS)
    End Sub

    Private Sub PopNewVersionFormToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PopNewVersionFormToolStripMenuItem.Click
        ' Shown modally, so this handler waits until frmNewVersion is closed.
        Dim newVer As New frmNewVersion
        newVer.URLInfo = "https://www.google.com/"
        newVer.ShowDialog()
    End Sub

End Class
