' Runs contact transfers between an Outlook contact folder and the database on a BackgroundWorker,
' behind a progress form whose status bar shows a count and a phase. The public Goose methods set
' Mode, the running flags and the row table, then start the worker. DoWork picks the routine by
' Mode and by provider, and ProgressChanged turns a percentage into status text.
' RunWorkerCompleted either restarts the worker for the next phase or closes the form: with
' InitSync set to Sync the phases run Que, then ByRule (server prep of the rows from
' CheckForExportByRule), then Default (import of the rows from CheckDbForContacts), and without
' InitSync a ByRule start goes on to Default. Mode, the folder, the running flag, the timestamp
' and the last entry ID are Shared, so they outlive a form instance and are read by every phase.
Imports System.ComponentModel
Imports System.Reflection
Imports System.Data.SqlClient
Imports AddinExpress.MSO


''' <summary>
''' The form finds itself through Application.OpenForms("Progress"), so status updates and the final
''' close depend on an open form with that name.
''' </summary>
Public Class Progress
    ''' <summary>
    ''' Set through SetFolder before any run; every routine reads contacts from it, and
    ''' Progress_FormClosing releases it fully when the form closes while idle.
    ''' </summary>
    Public Shared ps_olMAPIFolder As Outlook.MAPIFolder
    ''' <summary>
    ''' Set through SetOlApp; PermissionCheck uses it to reach the Deleted Items folder.
    ''' </summary>
    Public Shared ps_olApp As Outlook._Application
    ''' <summary>
    ''' Number of rows or items in the current phase, used only to build status text; the Check
    ''' methods, GooseImportEssentails and the queue routine set it, so the text can show an earlier
    ''' count until the phase sets its own.
    ''' </summary>
    Public Count As Integer = 0
    ''' <summary>
    ''' Rows handed to the worker as its argument in the ByRule, Default and Essentials phases;
    ''' filled by CheckDbForContacts, CheckForExportByRule or GooseImportEssentails.
    ''' </summary>
    Private DT As DataTable = Nothing
    ''' <summary>
    ''' Both values are offsets from WM_USER (&amp;H400); HandleSecurityManager sends them to the
    ''' add-in module.
    ''' </summary>
    Private Const WM_MYMESSAGES14 As Integer = (&H400 + 1014)  'set security to warning all
    Private Const WM_MYMESSAGES15 As Integer = (&H400 + 1015)  'set security to low
    Private Const WM_MYMESSAGES22 As Integer = (&H400 + 1022)  'Security Warned
    Public Shared ps_SecurityManager As AddinExpress.Outlook.SecurityManager
    ''' <summary>
    ''' Shared, so a new form instance starts with the last Mode set; the values checked are Que,
    ''' ByRule, Default and Essentials, and RunWorkerCompleted moves it from one phase to the next.
    ''' </summary>
    Public Shared Mode As String = "Default"
    ''' <summary>
    ''' Set by AbortFromClose; when true, a cancelled run closes without the abort message box.
    ''' Nothing here resets it, so it stays true for later runs.
    ''' </summary>
    Public Shared CloseOnAbort As Boolean = False
    ''' <summary>
    ''' Signature of ShowStatus, used with Invoke so the update runs on the form's thread.
    ''' </summary>
    Public Delegate Sub UpdateStatus(ByVal PercentDone As Integer, ByVal Status As String)
    ''' <summary>
    ''' Checked by Progress_FormClosing: while true, a close becomes an abort prompt.
    ''' </summary>
    Public Shared ImRunning As Boolean = False
    ''' <summary>
    ''' Highest TS or TableTS value seen by RunImport; it is Shared and not reset here, so it never
    ''' drops below a value from an earlier run in the same session.
    ''' </summary>
    Public Shared TimeStamp As Long = 0
    Public Shared ConnectionString As String = AddinModule.s_ConnectionString
    Public Shared ThisClientID As Long = 0
    ''' <summary>
    ''' Comma-separated queue read by RunCheckQueAndNewContacts; each line holds a date, a folder
    ''' entry ID and an item entry ID.
    ''' </summary>
    Public Shared QueFileName As String = AddinModule.s_FolderWatcherName & "ContactQue.csv"
    Public Shared InitSync As String = ""
    ''' <summary>
    ''' Entry ID of the last contact handled; when it is not empty after a run, a last-modified
    ''' marker is recorded through WriteContactLMT.
    ''' </summary>
    Public Shared LastEntryID As String = ""
    ''' <summary>
    ''' Read once from AddinModule when the class is first used, then written with the marker.
    ''' </summary>
    Public Shared LastFolderID As String = AddinModule.s_ContactFolderID
    Public Shared SyncOpt As String = AddinModule.s_ContactSyncOption

    ''' <summary>
    ''' -1 is a control value: together with CLOSEME it closes the form, and on its own it requests
    ''' cancellation. Any other call sets the progress bar and rebuilds the panel text from Mode and
    ''' Count, so the Status text passed in is not what is shown.
    ''' </summary>
    Public Sub ShowStatus(ByVal PercentDone As Integer, ByVal Status As String)
        If PercentDone = -1 And Status = "CLOSEME" Then
            CloseMe()
            Return
        ElseIf PercentDone = -1 Then 'sent when form is being closed meaning we want to abort
            BackgroundWorker1.CancelAsync()
            Return
        End If
        UltraStatusBar1.Panels(0).ProgressBarInfo.Value = PercentDone
        Dim TempCount As Integer = 1
        If Count > 1 Then
            ' Turns the percent back into an item number: with Count 200 and 37 percent, 0.37 ×
            ' 200 = 74, shown as "74 of 200". A Count of 0 or 1 always shows 1.
            TempCount = Math.Round(((PercentDone / 100) * Count), 0)
        End If
        ' Essentials runs as a single phase, so its text carries no phase label; each other mode
        ' returns after setting its own text.
        If Mode <> "Essentials" Then
            If Mode = "Que" Then
                UltraStatusBar1.Panels(1).Text = "Searching Contacts " & TempCount.ToString & " of " & Count.ToString & " For Ixrenia ID"
                Return
            ElseIf Mode = "ByRule" Then
                UltraStatusBar1.Panels(1).Text = "Prepping " & TempCount.ToString & " of " & Count.ToString & " Contacts (Phase 1 of 2)"
                Return
            End If
            UltraStatusBar1.Panels(1).Text = "Importing " & TempCount.ToString & " of " & Count.ToString & " Contacts (Phase 2 of 2)"
            Return
        End If
        UltraStatusBar1.Panels(1).Text = "Importing " & TempCount.ToString & " of " & Count.ToString & " Contacts"
    End Sub

    Public Sub SetFolder(ByRef olF As Outlook.MAPIFolder)
        ps_olMAPIFolder = olF
    End Sub

    Public Sub SetOlApp(ByVal olApp As Outlook._Application)
        ps_olApp = olApp
    End Sub

    ''' <summary>
    ''' True sends WM_MYMESSAGES14 and False sends WM_MYMESSAGES15 to the add-in module, with zero
    ''' parameters. DoWork brackets the Outlook runs with True and then False; RunPrepData, which
    ''' touches only the database, is not bracketed.
    ''' </summary>
    Private Sub HandleSecurityManager(ByVal EnableSecurity As Boolean)
        If EnableSecurity Then
            ADXAddinModule.CurrentInstance.SendMessage(WM_MYMESSAGES14, IntPtr.Zero, IntPtr.Zero)
        Else 'set on event that cannot be trapped.. Outlook sending us mail
            ADXAddinModule.CurrentInstance.SendMessage(WM_MYMESSAGES15, IntPtr.Zero, IntPtr.Zero)
        End If
    End Sub

    Public Sub SetMode(ByVal str As String)
        Mode = str
    End Sub

    Public Sub SetInitSync(ByVal str As String)
        InitSync = str
    End Sub

    ''' <summary>
    ''' Wraps the Shared ImRunning, so every instance reads and writes the same flag.
    ''' </summary>
    Public Property SetImRunning As Boolean
        Get
            Return ImRunning
        End Get
        Set(value As Boolean)
            ImRunning = value
        End Set
    End Property

    ''' <summary>
    ''' Runs on the worker thread and dispatches on Mode. For the provider named here, Que scans the
    ''' queue file (the argument is the ScanFolder Boolean), Default imports DT, and any other mode
    ''' runs RunPrepData on DT. Any other provider forces Essentials and imports DT.
    ''' RunWorkerCompleted does not read e.Result; the routines report a cancel through e.Cancel.
    ''' </summary>
    Private Sub BackgroundWorker1_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundWorker1.DoWork
        Dim worker As BackgroundWorker = CType(sender, BackgroundWorker)
        If AddinModule.DataProvider.GetProviderName = "Ixrenia" Then
            If Mode = "Que" Then
                HandleSecurityManager(True)
                e.Result = RunCheckQueAndNewContacts(e.Argument, worker, e)
                ' If the run throws, this call is skipped; Progress_FormClosing sends the same
                ' message when the form finally closes.
                HandleSecurityManager(False)
            ElseIf Mode = "Default" Then
                HandleSecurityManager(True)
                e.Result = RunImport(e.Argument, worker, e)
                HandleSecurityManager(False)
            Else
                e.Result = RunPrepData(e.Argument, worker, e)
            End If
        Else
            Mode = "Essentials"
            HandleSecurityManager(True)
            e.Result = RunImport(e.Argument, worker, e)
            HandleSecurityManager(False)
        End If
    End Sub

    ''' <summary>
    ''' Clamps to 100 because RunImport's row counter starts one ahead and its last report goes past
    ''' 100. It builds the same text that ShowStatus would, then hands it to the open form named
    ''' Progress; if no such form is open, the update is dropped.
    ''' </summary>
    Private Sub BackgroundWorker1_ProgressChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs) Handles BackgroundWorker1.ProgressChanged
        Dim PercentDone As Integer = IIf(e.ProgressPercentage > 100, 100, e.ProgressPercentage)
        Dim TempCount As Integer = 1
        If Count > 1 Then
            TempCount = Math.Round(((PercentDone / 100) * Count), 0)
        End If
        Dim Status As String = ""
        If Mode <> "Essentials" Then
            If Mode = "Que" Then
                Status = "Searching Contacts " & TempCount.ToString & " of " & Count.ToString & " For Ixrenia ID"
            ElseIf Mode = "ByRule" Then
                Status = "Prepping " & TempCount.ToString & " of " & Count.ToString & " Contacts (Phase 1 of 2)"
            Else
                Status = "Importing " & TempCount.ToString & " of " & Count.ToString & " Contacts (Phase 2 of 2)"
            End If
        Else
            Status = "Importing " & TempCount.ToString & " of " & Count.ToString & " Contacts"
        End If
        Dim Progress As Progress = CType(Application.OpenForms("Progress"), Progress)
        If Not Progress Is Nothing Then
            Progress.Invoke(New UpdateStatus(AddressOf Progress.ShowStatus), New Object() {PercentDone, Status})
        End If
    End Sub

    ''' <summary>
    ''' Decides what follows a finished phase. An error shows a message, clears the running flag and
    ''' leaves the form open. A cancel flushes the export rows and closes the form. A normal finish
    ''' either restarts the worker for the next phase or closes the form. Restarting is allowed here
    ''' because the worker is no longer busy when this event runs.
    ''' </summary>
    Private Sub BackgroundWorker1_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles BackgroundWorker1.RunWorkerCompleted
        Dim FormError As Boolean = False
        If (e.Error IsNot Nothing) Then
            UltraStatusBar1.Panels(1).Text = "An Error Occurred During The Import!"
            MsgBox("ClientID: " & ThisClientID.ToString & vbCrLf & e.Error.Message & vbCrLf & e.Error.StackTrace, MsgBoxStyle.Critical, "Ixrenia To Outlook Client Export")
            SetImRunning = False
        ElseIf (e.Cancelled = True) Then
            UltraStatusBar1.Panels(1).Text = "Import Cancelled By User..."
            SetImRunning = False
            ' Calls the delete-by-sync-command procedure with the same "export" value that
            ' RunPrepData passes for each row.
            FlushExportQue()
            ' Both branches close the form; the message box is skipped only when the abort came
            ' through AbortFromClose.
            If CloseOnAbort Then
                FormError = True
            Else
                MsgBox("Successfully aborted Ixrenia client export to Outlook.", MsgBoxStyle.Information, "Ixrenia To Outlook Client Export")
                FormError = True
            End If
        Else
            If Mode <> "Essentials" Then
                If InitSync = "" Then
                    If Mode = "ByRule" Then
                        Mode = "Default"
                        ' Reloads DT and Count from the database. If that returns no rows or
                        ' fails, DT is Nothing and the import does nothing.
                        CheckDbForContacts()
                        UltraStatusBar1.Panels(1).Text = "Importing " & Count & " Ixrenia Contacts...Please Wait"
                        BackgroundWorker1.RunWorkerAsync(DT)
                    Else
                        SetImRunning = False
                        FormError = True
                    End If
                ElseIf InitSync = "Sync" Then
                    ' The queue is done: load the prep rows through CheckForExportByRule and start
                    ' the ByRule phase on them.
                    If Mode = "Que" Then
                        SetMode("ByRule")
                        ' When this finds no rows, DT keeps what it held before; if that is
                        ' Nothing, RunPrepData returns at once and the next completion moves on to
                        ' Default.
                        CheckForExportByRule()
                        BackgroundWorker1.RunWorkerAsync(DT)
                    ElseIf Mode = "ByRule" Then
                        Mode = "Default"
                        CheckDbForContacts()
                        UltraStatusBar1.Panels(1).Text = "Importing " & Count & " Ixrenia Contacts...Please Wait"
                        BackgroundWorker1.RunWorkerAsync(DT)
                    Else
                        SetImRunning = False
                        FormError = True
                    End If
                End If
            Else
                SetImRunning = False
                FormError = True
            End If
        End If
        'retrieve an instance of this form and close
        If FormError Then
            ' The close goes through ShowStatus with -1 and CLOSEME. Every path that sets
            ' FormError has already cleared the running flag, so Progress_FormClosing lets the
            ' form close.
            Dim Progress As Progress = CType(Application.OpenForms("Progress"), Progress)
            Progress.Invoke(New UpdateStatus(AddressOf Progress.ShowStatus), New Object() {-1, "CLOSEME"})
        End If
    End Sub

    ''' <summary>
    ''' Applies each DT row to the Outlook folder. The contact is found by its ID user property and
    ''' created when missing; mode R strips that property, mode D deletes the contact, and every row
    ''' other than D goes with its data to HandleContactOutlook. After the loop it records the
    ''' last-modified marker and sends the highest row timestamp, with the employee ID, to
    ''' Contacts_RunImportDelete. A cancel stops the loop, but those two steps still run for the
    ''' rows already done.
    ''' </summary>
    Private Function RunImport(ByVal DT As DataTable, ByVal worker As BackgroundWorker, ByVal e As System.ComponentModel.DoWorkEventArgs) As Long
        ' With no rows (DT Nothing) it returns 0 without touching Outlook or the server.
        If DT Is Nothing Then Return Nothing
        Dim HandleContacts As New HandleContacts
        Dim conn As New SqlConnection(ConnectionString)
        Dim olItemsx As Outlook.Items = Nothing
        Dim olItems As Outlook._Items = Nothing
        Dim olUserProperty As Outlook.UserProperty = Nothing
        Dim olAllProps As Outlook.UserProperties = Nothing
        Dim abortme As Boolean = False
        Dim ContactsCount = DT.Rows.Count
        Dim CurRow As Integer = 1
        HandleContacts.RunningFromImport = True
        Dim SqlParams As SqlParameterCollection
        For Each row As DataRow In DT.Rows
            'exit returning contacts already flagged as being added/changed/deleted
            If worker.CancellationPending Then
                abortme = True
                Exit For
            End If
            Dim olContItem As Outlook._ContactItem = Nothing
            Dim olItms As Outlook._Items = Nothing
            CurRow += 1
            ' CurRow starts at 1 and is raised before reporting, so 4 rows report 50, 75, 100 and
            ' 125; ProgressChanged clamps the last one to 100.
            worker.ReportProgress((CurRow / ContactsCount) * 100)
            ThisClientID = row.Item("ClientID")
            Try
                olItems = ps_olMAPIFolder.Items  'Items is equivalent to Contacts
                ' Restrict on the ID user property selects contacts already linked to this
                ' ClientID. A failure in this block leaves olItemsx Nothing, and the row is then
                ' treated as having no contact.
                olItemsx = olItems.Restrict("[ID] = '" & row.Item("ClientID") & "'") 'olItmsFind have been set from the Inspector
            Catch ex As Exception
            End Try
            Try
                If Not olItemsx Is Nothing Then
                    If olItemsx.Count > 0 Then
                        ' When several contacts carry the same ID, only the first match is used.
                        olContItem = CType(olItemsx.Item(1), Outlook._ContactItem)  'this contact already has a Ixrenia ID we can use this object but clear existing props
                    End If
                End If
                ' An R row removes the link but is not a delete, so it still reaches the Else
                ' branch below, where an existing contact goes on to HandleContactOutlook.
                If row.Item("Mode") = "R" Then
                    If Not olContItem Is Nothing Then  'maybe the user deleted it...
                        olAllProps = olContItem.UserProperties
                        olUserProperty = olAllProps.Item("ID")
                        olUserProperty.Delete()
                        olContItem.Save() 'just removed it since it was not an export
                    End If
                End If
                If row.Item("Mode") = "D" Then
                    If Not olContItem Is Nothing Then
                        olContItem.Delete()  'no ixrenia - no contact
                    End If
                Else
                    ' A new contact is saved with its ID before HandleContactOutlook fills it,
                    ' which lets later Restrict calls on ID find it.
                    If olContItem Is Nothing Then
                        If olItems Is Nothing Then olItems = ps_olMAPIFolder.Items
                        olContItem = olItems.Add(Outlook.OlItemType.olContactItem) 'this is where we broke as the person we selected to add is not there
                        olAllProps = olContItem.UserProperties
                        olAllProps.Add("ID", Outlook.OlUserPropertyType.olText, Missing.Value, Missing.Value)
                        olUserProperty = olAllProps.Item("ID")
                        olUserProperty.Value = row.Item("ClientID")
                        olContItem.Save()
                    End If
                    LastEntryID = olContItem.EntryID 'Save the last contact processed in case we need to abort
                    HandleContacts.HandleContactOutlook(olContItem, row)
                End If
            Catch ex As Exception
                ' Errors are shown one row at a time and the loop goes on with the next row.
                MsgBox("RunImport ERROR" & vbCrLf & ex.Message & vbCrLf & ex.StackTrace)
            Finally
                If Not olContItem Is Nothing Then Marshal.ReleaseComObject(olContItem)
                If Not olItms Is Nothing Then Marshal.ReleaseComObject(olItms)
                ' Each row fetches its own items, filter and properties, so they are released with it.
                If Not olItemsx Is Nothing Then Marshal.ReleaseComObject(olItemsx) : olItemsx = Nothing
                If Not olItems Is Nothing Then Marshal.ReleaseComObject(olItems) : olItems = Nothing
                If Not olUserProperty Is Nothing Then Marshal.ReleaseComObject(olUserProperty) : olUserProperty = Nothing
                If Not olAllProps Is Nothing Then Marshal.ReleaseComObject(olAllProps) : olAllProps = Nothing
            End Try
            ' Rows from the named provider carry TS and others carry TableTS; the highest value
            ' seen is kept for the server update after the loop.
            If AddinModule.DataProvider.GetProviderName = "Ixrenia" Then
                If row.Item("TS") > TimeStamp Then
                    TimeStamp = row.Item("TS")
                End If
            Else
                If row.Item("TableTS") > TimeStamp Then
                    TimeStamp = row.Item("TableTS")
                End If
            End If
        Next
        HandleContacts.RunningFromImport = False
        If LastEntryID <> "" Then    'we processed some contacts
            ' The time is recorded to the minute, together with the folder and the last entry
            ' handled.
            HandleContacts.WriteContactLMT(Format(Now(), "M/d/yyyy h:mm tt"), LastFolderID, LastEntryID)
        End If
        '*** We have completed contact get...we NEED to update tblOJXLastContactGet table with the last Timestamp at this point
        '    so that the next time we get called from AddinExpress, we start with a fresh timestamp
        SqlParams = AddinModule.DataProvider.GetSqlParameterCollection
        With SqlParams
            .AddWithValue("@TS", TimeStamp)
            .AddWithValue("@EmpID", AddinModule.s_EmpID)
        End With
        ' Runs even after a cancel, using the highest timestamp reached so far.
        AddinModule.DataProvider.Contacts_RunImportDelete(SqlParams)
        If Not olItems Is Nothing Then
            Do
            Loop While Marshal.ReleaseComObject(olItems) > 0
        End If
        If Not olUserProperty Is Nothing Then
            Do
            Loop While Marshal.ReleaseComObject(olUserProperty) > 0
        End If
        If Not olAllProps Is Nothing Then
            Do
            Loop While Marshal.ReleaseComObject(olAllProps) > 0
        End If
        If Not olItemsx Is Nothing Then
            Do
            Loop While Marshal.ReleaseComObject(olItemsx) > 0
        End If
        conn.Close()
        ' Setting e.Cancel makes RunWorkerCompleted see Cancelled and take the abort path.
        e.Cancel = abortme
    End Function

    Private Function RunPrepData(ByVal DT As DataTable, ByVal worker As BackgroundWorker, ByVal e As System.ComponentModel.DoWorkEventArgs) As Long
        If DT Is Nothing Then Return Nothing
        Dim SQLCmd As SqlCommand = Nothing
        Dim conn As New SqlConnection(AddinModule.s_ConnectionString)
        Dim ContactsCount As Integer = DT.Rows.Count
        Dim CurRow As Integer = 1
        Try
            conn.Open()
            For Each row As DataRow In DT.Rows
                If worker.CancellationPending Then
                    e.Cancel = True
                    Exit For
                Else
                    ThisClientID = row.Item("ClientID")
                    ' Reports before the increment, so 4 rows report 25, 50, 75 and 100.
                    worker.ReportProgress((CurRow / ContactsCount) * 100)
                    SQLCmd = New SqlCommand("proc_OutlookSyncToOL", conn)
                    SQLCmd.CommandType = CommandType.StoredProcedure
                    SQLCmd.Parameters.AddWithValue("@ClientID", row.Item("ClientID"))
                    SQLCmd.Parameters.AddWithValue("@EmpID", AddinModule.s_EmpID)
                    SQLCmd.Parameters.AddWithValue("@Mode", "I")
                    SQLCmd.Parameters.AddWithValue("SyncCommand", "export")
                    SQLCmd.ExecuteScalar()
                End If
                CurRow += 1
            Next
        Catch ex As Exception
            AddinModule.MyDebug.HandleLogMsg("ERROR", "RunPrepData for ClientID " & ThisClientID, ex.Message)
            AddinModule.MyDebug.HandleError(ex, "RunPrepData")
        Finally
            conn.Close()
            If Not SQLCmd Is Nothing Then SQLCmd.Dispose()
            conn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Sends Outlook-side changes to the server through HandleContactJX in two passes. The queue
    ''' pass handles only the first queue line whose folder ID matches the current folder: contacts
    ''' modified after that line's date, except the entry the line names, are sent with True, and
    ''' the first failed send ends the pass. When ScanFolder is true, a second pass sends each
    ''' contact in the folder that lacks the ID user property, with False. Both passes check for a
    ''' cancel request and then set e.Cancel.
    ''' </summary>
    Private Function RunCheckQueAndNewContacts(ByVal ScanFolder As Boolean, ByVal worker As BackgroundWorker, ByVal e As System.ComponentModel.DoWorkEventArgs) As Long
        Dim HandleContacts As New HandleContacts
        Dim olItemsx As Outlook.Items = Nothing
        Dim olItem As Outlook.Items = Nothing
        Dim olAllProps As Outlook.UserProperties = Nothing
        Dim CurItem As Integer = 0
        Dim QItem As Integer = 0
        Dim Abortme As Boolean = False
        Dim vIdx As Long = 0
        Dim ContactsCount As Long = 0
        Dim olContact As Outlook._ContactItem = Nothing
        Dim objReader As System.IO.StreamReader = Nothing
        Try
            HandleContacts.RunningFromImport = True
            If My.Computer.FileSystem.FileExists(QueFileName) Then
                objReader = New System.IO.StreamReader(QueFileName)
                Try
                    Dim sLine As String = ""
                    HandleContacts.ReadingFromQ = True
                    ' sLine starts as an empty string, so the first iteration only reads the first
                    ' line; ReadLine returns Nothing at end of file, which ends the loop.
                    Do While Not sLine Is Nothing
                        If Not sLine Is Nothing AndAlso sLine <> "" Then
                            QItem += 1
                            ' Fields are taken by position as date, folder entry ID and item entry
                            ' ID; a line with fewer than three fields throws and ends the queue
                            ' pass through the Catch below.
                            Dim DateLastGet As Date = Split(sLine, ",")(0)
                            Dim QFolderID As String = Split(sLine, ",")(1)
                            Dim QEntryID As String = Split(sLine, ",")(2)
                            If QFolderID = ps_olMAPIFolder.EntryID.ToString Then
                                ' The filter string holds the date only to the minute, so Restrict
                                ' can return items changed earlier in that same minute; the exact
                                ' LastModificationTime check below drops them.
                                Dim StrFilter = "[LastModificationTime] > '" & Format(DateLastGet, "M/d/yyyy h:mm tt").ToString & "'"
                                olItem = ps_olMAPIFolder.Items  'Items is equivalent to Contacts
                                olItemsx = olItem.Restrict(StrFilter)
                                ContactsCount = olItemsx.Count
                                Count = ContactsCount
                                ' Count follows the filtered set so the status text counts these
                                ' items; with 0 matches the loop body never runs.
                                For vIdx = 1 To ContactsCount
                                    worker.ReportProgress((vIdx / ContactsCount) * 100)
                                    If worker.CancellationPending Then
                                        Abortme = True
                                        ' Exit Do leaves the whole queue loop, not just this item
                                        ' loop.
                                        Exit Do
                                    End If
                                    If (TypeOf olItemsx.Item(vIdx) Is Outlook._ContactItem) Then
                                        olContact = DirectCast(olItemsx.Item(vIdx), Outlook._ContactItem)
                                        If olContact.LastModificationTime > DateLastGet AndAlso olContact.EntryID <> QEntryID Then
                                            LastEntryID = olContact.EntryID
                                            Dim Sent As Boolean = HandleContacts.HandleContactJX(olContact, True)
                                            olContact = Nothing 'HandleContactJX has released it, so the Finally block must not
                                            ' A failed send clears LastEntryID, so no marker is
                                            ' written for this pass.
                                            If Not Sent Then LastEntryID = "" : Exit Do
                                        End If
                                    End If
                                Next vIdx
                                ' Only one matching queue line is handled per run; later lines are
                                ' not read.
                                Exit Do
                            Else
                                ' Lines for other folders are counted and skipped.
                                CurItem += 1
                            End If
                        End If
                        sLine = objReader.ReadLine()
                    Loop

                Catch ex As Exception
                    MsgBox("RunCheckQueAndNewContacts-Que " & vbCrLf & ex.Message & vbCrLf & ex.StackTrace)
                Finally
                    objReader.Close()
                    objReader.Dispose()
                    HandleContacts.ReadingFromQ = False 'allow writing ops back to que
                    HandleContacts.RunningFromImport = False 'allow writing ops back to que
                    If LastEntryID <> "" Then    'we processed some que entries
                        HandleContacts.WriteContactLMT(Format(Now(), "M/d/yyyy h:mm tt"), LastFolderID, LastEntryID)
                    End If
                End Try
            End If
            ' Runs whether or not the queue file existed. After a cancel in the queue pass it
            ' stops at its first item.
            If ScanFolder Then
                HandleContacts.RunningFromImport = True
                olItem = ps_olMAPIFolder.Items  'Items is equivalent to Contacts
                ContactsCount = olItem.Count
                Count = ContactsCount
                For vIdx = 1 To ContactsCount
                    worker.ReportProgress((vIdx / ContactsCount) * 100)
                    If worker.CancellationPending Then
                        Abortme = True
                        Exit For
                    End If
                    If (TypeOf olItem.Item(vIdx) Is Outlook._ContactItem) Then
                        olContact = DirectCast(olItem.Item(vIdx), Outlook._ContactItem)
                        olAllProps = olContact.UserProperties
                        ' Contacts without the ID property have not been linked by an import, so
                        ' they are sent as new.
                        If olAllProps.Item("ID") Is Nothing Then   'contact is not in ixrenia
                            HandleContacts.HandleContactJX(olContact, False)
                        Else
                            Marshal.ReleaseComObject(olContact) 'HandleContactJX releases the contacts it is given
                        End If
                        ' The contact was released either by HandleContactJX or just above, so the
                        ' reference is cleared to keep the Finally block from releasing it again.
                        Marshal.ReleaseComObject(olAllProps) : olAllProps = Nothing : olContact = Nothing
                    End If
                Next vIdx
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
        Finally
            ' Each loop calls ReleaseComObject until the count reaches zero, which frees the
            ' wrapper fully.
            If Not olItem Is Nothing Then
                Do
                Loop While Marshal.ReleaseComObject(olItem) > 0
            End If
            If Not olContact Is Nothing Then
                Do
                Loop While Marshal.ReleaseComObject(olContact) > 0
            End If
            If Not olItemsx Is Nothing Then
                Do
                Loop While Marshal.ReleaseComObject(olItemsx) > 0
            End If
            If Not olAllProps Is Nothing Then
                Do
                Loop While Marshal.ReleaseComObject(olAllProps) > 0
            End If
        End Try
        e.Cancel = Abortme
    End Function

    ''' <summary>
    ''' Starts the queue phase. ScanFolder chooses the caption and is passed as the worker argument;
    ''' no permission test is made here, unlike the import starters.
    ''' </summary>
    Public Sub GooseQue(Optional ByVal ScanFolder As Boolean = False)
        If ScanFolder Then
            Me.Text = "Ixrenia Outlook Import"
        Else
            Me.Text = "Ixrenia Synchronizing Contacts"
        End If
        Me.WindowState = FormWindowState.Normal
        AddinModule.frmImportRunning = True
        SetImRunning = True
        Mode = "Que"
        UltraStatusBar1.Panels(1).Text = "Reading Que...Please Wait"
        ' RunWorkerAsync throws while the worker is busy, so this must not be called during a run.
        BackgroundWorker1.RunWorkerAsync(ScanFolder)
    End Sub

    ''' <summary>
    ''' Starts the rule-based chain at the prep phase with whatever DT holds. If DT is Nothing,
    ''' RunPrepData does nothing and RunWorkerCompleted goes on to load and run the import.
    ''' </summary>
    Public Sub GooseImportByRule()
        If PermissionCheck() Then
            AddinModule.frmImportRunning = True
            SetImRunning = True
            'setting at this point tells routing to prepare table for export by updating OL3ProcessByRules
            Mode = "ByRule"
            UltraStatusBar1.Panels(1).Text = "Prepping " & Count & " Ixrenia Contacts...Please Wait"
            BackgroundWorker1.RunWorkerAsync(DT)
        Else
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' Runs the current Mode against the current DT and Count, both set before the call; Mode is
    ''' not changed here.
    ''' </summary>
    Public Sub GooseImport()
        If PermissionCheck() Then
            AddinModule.frmImportRunning = True
            SetImRunning = True
            UltraStatusBar1.Panels(1).Text = "Importing " & Count & " Ixrenia Contacts...Please Wait"
            BackgroundWorker1.RunWorkerAsync(DT)
        Else
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' Imports the unprocessed rows of the local compact database, oldest TableTS first, as a
    ''' single Essentials phase.
    ''' </summary>
    Public Sub GooseImportEssentails()
        If PermissionCheck() Then
            AddinModule.frmImportRunning = True
            SetImRunning = True
            '*** Find all non processed contacts and import them
            Dim myCompact As New SQLCompact
            Dim DS As DataSet = myCompact.GetDataSet("Select * from tblOutlookContactsSync Where Processed=0 order by TableTS", Nothing)
            If DS.Tables.Count > 0 Then
                If DS.Tables(0).Rows.Count > 0 Then
                    Count = DS.Tables(0).Rows.Count
                    UltraStatusBar1.Panels(1).Text = "Importing " & Count & " Ixrenia Contacts...Please Wait"
                    DT = DS.Tables(0)
                    Me.Text = "Ixrenia Cloud Auto Import"
                    'setting at this point tells routing to prepare table for export by updating OL3ProcessByRules
                    Mode = "Essentials"
                    BackgroundWorker1.RunWorkerAsync(DT)
                End If
            End If
            ' With no rows nothing runs, so the form is not left marked running and closes when
            ' asked.
            If Not BackgroundWorker1.IsBusy Then SetImRunning = False
        Else
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' Fills DT and Count with the rows to import. Returns Count, or 0 when the connection or query
    ''' fails. A connection failure also closes the form. Rows of an earlier phase are dropped
    ''' first, so no rows leave DT Nothing and Count 0.
    ''' </summary>
    Function CheckDbForContacts()
        'get a list of all eligible contacts to import
        'and set the number to a public var So the routine that does the upload can use it
        DT = Nothing : Count = 0
        Dim DS As DataSet = New DataSet
        Dim DA As SqlDataAdapter = New SqlDataAdapter
        Dim CMD As SqlCommand = Nothing
        Dim conn As SqlConnection = New SqlConnection(AddinModule.s_ConnectionString)
        Try
            conn.Open()
        Catch ex As Exception
            conn.Dispose()
            DA.Dispose()
            DS.Dispose()
            AddinModule.MyDebug.HandleLogMsg("ERROR", "UpdateOutlookContacts Failed DB Connection", ex.Message)
            ' Me.Close goes through Progress_FormClosing, which asks the user to abort while the
            ' running flag is set.
            Me.Close()
            Return 0
        End Try
        Dim SQL As String = "proc_OutlookContactsSyncUID"
        Try
            CMD = New SqlCommand(SQL, conn)
            CMD.CommandType = CommandType.StoredProcedure
            CMD.Parameters.AddWithValue("@EmpID", AddinModule.s_EmpID)
            DA.SelectCommand = CMD
            DA.Fill(DS)
            If DS.Tables.Count > 0 Then
                If DS.Tables(0).Rows.Count > 0 Then
                    DT = DS.Tables(0)
                    Count = DT.Rows.Count
                End If
            End If
            Return Count
        Catch ex As Exception
            AddinModule.MyDebug.HandleLogMsg("ERROR", "UpdateOutlookContacts", ex.Message)
            AddinModule.MyDebug.HandleError(ex, "Update Outlook Contacts")
            Return 0
        Finally
            conn.Close()
            conn.Dispose()
            DA.Dispose()
            DS.Dispose()
            If Not CMD Is Nothing Then CMD.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Loads the prep rows for the ByRule phase from proc_OutlookSyncToOLPrep into DT and Count.
    ''' Unlike CheckDbForContacts, it leaves DT and Count as they were when the result is empty or
    ''' the query fails.
    ''' </summary>
    Function CheckForExportByRule()
        'get a list of all eligible contacts to import
        'and set the number to a public var So the routine that does the upload can use it
        Dim DS As DataSet = New DataSet
        Dim DA As SqlDataAdapter = New SqlDataAdapter
        Dim CMD As SqlCommand = Nothing
        Dim conn As SqlConnection = New SqlConnection(AddinModule.s_ConnectionString)
        Try
            conn.Open()
        Catch ex As Exception
            conn.Dispose()
            DA.Dispose()
            DS.Dispose()
            AddinModule.MyDebug.HandleLogMsg("ERROR", "UpdateOutlookContacts Failed DB Connection", ex.Message)
            Me.Close()
            Return 0
        End Try
        Dim SQL As String = "proc_OutlookSyncToOLPrep"
        Try
            CMD = New SqlCommand(SQL, conn)
            CMD.CommandType = CommandType.StoredProcedure
            CMD.Parameters.AddWithValue("@EmpID", AddinModule.s_EmpID)
            DA.SelectCommand = CMD
            DA.Fill(DS)
            If DS.Tables.Count > 0 Then
                If DS.Tables(0).Rows.Count > 0 Then
                    DT = DS.Tables(0)
                    Count = DT.Rows.Count
                End If
            End If
            Return Count
        Catch ex As Exception
            AddinModule.MyDebug.HandleLogMsg("ERROR", "UpdateOutlookContacts", ex.Message)
            AddinModule.MyDebug.HandleError(ex, "Update Outlook Contacts")
            Return 0
        Finally
            conn.Close()
            conn.Dispose()
            DA.Dispose()
            DS.Dispose()
            If Not CMD Is Nothing Then CMD.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Runs after a cancel. It is skipped when there is no connection string, and failures are
    ''' logged rather than raised, so the abort path still closes the form.
    ''' </summary>
    Private Sub FlushExportQue()
        Dim SQLCmd As SqlCommand = Nothing
        If Not String.IsNullOrEmpty(AddinModule.s_ConnectionString) Then
            Dim conn As New SqlConnection(AddinModule.s_ConnectionString)
            Try
                conn.Open()
                SQLCmd = New SqlCommand("proc_OutlookContactsSyncDeleteBySyncCommand", conn)
                SQLCmd.CommandType = CommandType.StoredProcedure
                SQLCmd.Parameters.AddWithValue("@EmpID", AddinModule.s_EmpID)
                SQLCmd.Parameters.AddWithValue("@SyncCommand", "export")
                SQLCmd.ExecuteScalar()
            Catch ex As Exception
                AddinModule.MyDebug.HandleLogMsg("ERROR", "FlushExportQue", ex.Message)
                AddinModule.MyDebug.HandleError(ex, "Update Outlook Contacts")
            Finally
                conn.Close()
                If Not SQLCmd Is Nothing Then SQLCmd.Dispose()
                conn.Dispose()
            End Try
        End If
    End Sub

    ''' <summary>
    ''' While the flag is set, every close is cancelled. Answering Yes only requests cancellation;
    ''' the form closes later, when RunWorkerCompleted sees the cancel and sends CLOSEME, by which
    ''' time the flag is false. When idle, the shared folder is fully released and the closing
    ''' security message is sent.
    ''' </summary>
    Private Sub Progress_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        If SetImRunning Then
            If MessageBox.Show("Closing this form will stop your Ixrenia Client export to Outlook." & vbCrLf _
                               & "Do you want to Abort the export?", "Ixrenia Client Export", MessageBoxButtons.YesNoCancel,
                               MessageBoxIcon.Error) = DialogResult.Yes Then
                AbortFromClose()
            End If
            e.Cancel = True
        Else
            If Not ps_olMAPIFolder Is Nothing Then
                Do
                Loop While Marshal.ReleaseComObject(ps_olMAPIFolder) > 0
            End If
            SetImRunning = False
            HandleSecurityManager(False)
        End If
    End Sub

    Public Sub CloseMe(Optional CloseFormTo As Boolean = True)
        Try
            Me.Close()
        Catch ex As Exception
            'ignore probably called from VB.net and trying to close same form from two threads
        End Try
    End Sub

    ''' <summary>
    ''' Clearing the flag first lets the later CLOSEME close the form; CloseOnAbort suppresses the
    ''' abort message box.
    ''' </summary>
    Public Sub AbortFromClose()
        SetImRunning = False
        CloseOnAbort = True
        BackgroundWorker1.CancelAsync()
    End Sub

    Private Sub UltraStatusBar1_ButtonClick(sender As Object, e As Infragistics.Win.UltraWinStatusBar.PanelEventArgs) Handles UltraStatusBar1.ButtonClick
        ' This only sets a flag; the running routine stops at its next CancellationPending check.
        BackgroundWorker1.CancelAsync()
    End Sub

    ''' <summary>
    ''' Tests write access to the folder: it creates a contact with the ID property, saves it and
    ''' deletes it, then finds it by its random subject in Deleted Items and deletes it there too.
    ''' Any exception in these steps means no permission: the running flags are cleared and False is
    ''' returned. Finding no match in Deleted Items is not treated as an error.
    ''' </summary>
    Private Function PermissionCheck() As Boolean
        Dim olItems As Outlook._Items = Nothing
        Dim olItem As Outlook._ContactItem = Nothing
        Dim olNameSpace As Outlook._NameSpace = Nothing
        Dim olMAPI As Outlook.MAPIFolder = Nothing
        Dim olItem1 As Outlook._Items = Nothing
        Dim olAllProps As Outlook.UserProperties = Nothing
        Dim olUserProperty As Outlook.UserProperty = Nothing
        Dim rtn As Boolean = False
        Try
            ' A random number followed by the current time makes a match with any other item in
            ' Deleted Items unlikely.
            Dim RandomSubject As String = "_" & Replace(Rnd() * 100000 & Format(Now, "DDMMYYYYHmmss"), ".", "")
            ' The running flags are set before the test and cleared again when it fails, so the
            ' form can close.
            SetImRunning = True
            AddinModule.frmImportRunning = True
            olItems = ps_olMAPIFolder.Items
            olItem = olItems.Add(Outlook.OlItemType.olContactItem)
            olItem.Subject = RandomSubject 'we will find this in deleted items and delete it to flag that blank field as deleted
            olAllProps = olItem.UserProperties
            olAllProps.Add("ID", Outlook.OlUserPropertyType.olText, Missing.Value, Missing.Value)
            olUserProperty = olAllProps.Item("ID")
            olUserProperty.Value = "-1" 'this will delete on the server all contacts that have blank ixrenia ID
            olItem.Save()
            olItem.Delete() 'leaving item in DeletedItems with subject as random number
            olItem = Nothing 'this was released in delete
            olNameSpace = ps_olApp.GetNamespace("MAPI")
            olMAPI = olNameSpace.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderDeletedItems)
            olItem1 = olMAPI.Items
            olItem = olItem1.Find("[Subject]='" & RandomSubject & "'")  'find the last deleted item cleared in delete action above
            If Not olItem Is Nothing Then olItem.Delete()
            rtn = True
        Catch ex As Exception
            SetImRunning = False
            AddinModule.frmImportRunning = False
            MessageBox.Show("You do not have the proper permissions for Ixrenia to interface with this contact folder!" & vbCrLf _
            & "Ask your system administrator to grant you permissions to this folder." & vbCrLf _
            & ex.Message, "Ixrenia Contacts", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            If Not olItems Is Nothing Then
                Do
                Loop While Marshal.ReleaseComObject(olItems) > 0
            End If
            If Not olItem Is Nothing Then
                Do
                Loop While Marshal.ReleaseComObject(olItem) > 0
            End If
            If Not olAllProps Is Nothing Then
                Do
                Loop While Marshal.ReleaseComObject(olAllProps) > 0
            End If
            If Not olUserProperty Is Nothing Then
                Do
                Loop While Marshal.ReleaseComObject(olUserProperty) > 0
            End If
            If Not olMAPI Is Nothing Then
                Do
                Loop While Marshal.ReleaseComObject(olMAPI) > 0
            End If
            If Not olNameSpace Is Nothing Then
                Do
                Loop While Marshal.ReleaseComObject(olNameSpace) > 0
            End If
            If Not olItem1 Is Nothing Then
                Do
                Loop While Marshal.ReleaseComObject(olItem1) > 0
            End If
        End Try
        Return rtn
    End Function

    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Marks an import as running in the add-in module as soon as the form exists, before any
        ' Goose method runs.
        AddinModule.frmImportRunning = True
    End Sub

    Private Sub UltraStatusBar1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UltraStatusBar1.Click
        ' Clicking the status bar anywhere also requests cancellation, the same as its button.
        BackgroundWorker1.CancelAsync()
    End Sub

End Class
