Option Explicit On
Imports System.Reflection
Imports System.Data.SqlClient
Imports Infragistics.Win.UltraWinGrid
Imports SharedInterface

''' <summary>
''' Dialog that lists the emails linked to one client action and lets the user tick some of them. It
''' then moves the ticked emails to an existing action or a new one, or removes them from the
''' action, updating the database and the tags on the Outlook mail items. Callers set the public
''' fields (olApp, m_ActionID, m_EmailID, m_EntryID, m_EmailAdd) before calling LoadGrid. After the
''' form closes they read m_NewActionID, m_EmailID and Operation.
''' </summary>
Public Class frmMoveEmails
    ''' <summary>
    ''' Template for lblHelp. HandleHelp replaces "xx" in it with the current m_Selected count, and
    ''' the radio-button handler swaps in a different template for each operation.
    ''' </summary>
    Private m_HelpMsg As String = "Select the emails you want to move then select what operation you want to do..."
    Public m_ActionID As Long = 0
    ''' <summary>
    ''' Set at the end of HandleTheMove to whatever NewActionID held when the loop finished: the ID
    ''' returned for a new action, the typed ID for an existing one, or 0 for a removal.
    ''' </summary>
    Public m_NewActionID As Long = 0
    ''' <summary>
    ''' Outlook entry ID of the opened mail. LoadSingleEmail uses it to build the one-row table when
    ''' the action's list cannot be shown.
    ''' </summary>
    Public m_EntryID As String = ""
    Public m_ClientID As Long = 0
    ''' <summary>
    ''' Goes into ToAddress when the current folder is Sent Items and into FromAddress otherwise, in
    ''' the single-email row.
    ''' </summary>
    Public m_EmailAdd As String = ""
    ''' <summary>
    ''' Count of ticked rows. CellChange keeps it and LoadSingleEmail sets it to 1; it is never
    ''' recounted from the table, and it feeds both the help text and the confirmation messages.
    ''' </summary>
    Private m_Selected As Integer = 0
    ''' <summary>
    ''' Reason text chosen in LoadGrid and shown by HandleNoClient. It stays empty when none of
    ''' LoadGrid's conditions match.
    ''' </summary>
    Private m_Msg As String = ""
    ''' <summary>
    ''' Must be set before LoadGrid, because EmailAvailable, HandleTheMove and LoadSingleEmail all
    ''' get the MAPI namespace from it.
    ''' </summary>
    Public olApp As Outlook._Application = Nothing
    ''' <summary>
    ''' Backing table of the grid. It is replaced by the action load, by the NoData reason query, or
    ''' by LoadSingleEmail's one-row table, and HandleTheMove filters whichever one is current.
    ''' </summary>
    Private m_DT As DataTable
    ''' <summary>
    ''' When True, HandleNoClient enables both group boxes and fills the grid with the single mail;
    ''' when False, it hides the grid and shows only the message.
    ''' </summary>
    Private m_AllowRemoveFromAction As Boolean = True
    ''' <summary>
    ''' Set when LoadGrid finds the emails gone from the action. It lets cmdGo_Click move to the
    ''' same action ID and is passed to the clean-up call.
    ''' </summary>
    Private m_DeletedFromAction As Boolean = False
    ''' <summary>
    ''' Set by HandleNoClient. In HandleTheMove it stops a "NEW" job from creating an action, so
    ''' such rows fall through to the removal branch.
    ''' </summary>
    Private m_SingleMode As Boolean = False
    ''' <summary>
    ''' Set when the list is empty and either ID is zero. HandleNoClient then leaves only
    ''' move-to-existing enabled, and LoadSingleEmail pre-checks that option.
    ''' </summary>
    Private m_ImportEmailToAction As Boolean = False
    ''' <summary>
    ''' Success text built in cmdGo_Click before the confirmation prompt, so it is filled in even
    ''' when the user answers No.
    ''' </summary>
    Public Operation As String = ""
    ''' <summary>
    ''' Email the form was opened for; LoadGrid looks for it in the list. HandleTheMove overwrites
    ''' it with the ID that EmailHandler reports, so after a run it holds the last processed row's
    ''' ID.
    ''' </summary>
    Public m_EmailID As Long = 0
    Private m_EmailDeletedFromJX As Boolean = False

    ' Constants for security Manager
    Const WM_USER As Int32 = &H400
    ''' <summary>
    ''' Custom window message numbers: &amp;H400 + 1014 = 2038 and &amp;H400 + 1015 = 2039.
    ''' </summary>
    Const WM_MYMESSAGES14 As Int32 = WM_USER + 1014
    Const WM_MYMESSAGES15 As Int32 = WM_USER + 1015

    ''' <summary>
    ''' Sends message 2038 when EnableSecurity is True and 2039 when it is False, through the add-in
    ''' module's current instance. The code calls it with True before Outlook items are read and
    ''' with False afterwards, and any exception is swallowed so the caller carries on.
    ''' </summary>
    Private Sub HandleSecurityManager(EnableSecurity As Boolean)
        Try
            If EnableSecurity Then
                AddinExpress.MSO.ADXAddinModule.CurrentInstance.SendMessage(WM_MYMESSAGES14, IntPtr.Zero, IntPtr.Zero)
            Else
                AddinExpress.MSO.ADXAddinModule.CurrentInstance.SendMessage(WM_MYMESSAGES15, IntPtr.Zero, IntPtr.Zero)
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Resets the controls, loads the emails of m_ActionID and binds them only if m_EmailID is
    ''' among them; otherwise it works out a reason and switches to single-email mode. Any exception
    ''' is swallowed, which can leave the form partly set up.
    ''' </summary>
    Public Sub LoadGrid()
        Me.Panel2.Height = 0
        Me.Panel2.Visible = False
        Dim IDFound As Boolean = False
        Try
            If m_ActionID.ToString = "0" Then
                Me.Text = "Manage Emails - Add Email To Existing Action"
            Else
                Me.Text = "Manage Emails - Client Action ID " & m_ActionID.ToString
            End If
            ' All radios start unchecked and cmdGo starts disabled; only HandleHelp enables cmdGo
            ' again.
            rbMoveToExisting.Checked = False
            rbRemove.Checked = False
            rbToNew.Checked = False
            txtActionID.Text = ""
            txtActionID.Enabled = False
            cmdGo.Enabled = False

            Dim param As New SqlParameter
            param.ParameterName = "@ActionID"
            param.Value = m_ActionID
            ' Only the first table of the result is used. The same parameter object is passed
            ' again to the NoData query below.
            m_DT = AddinModule.DataProvider.ManageEmail_Load(param).Tables(0)

            ' The list is shown only if it holds the opened email. For example, an action with
            ' three rows that do not include m_EmailID falls to the else branch and reports the
            ' email as deleted.
            For Each row As DataRow In m_DT.Rows
                If row("EmailID") = m_EmailID Then
                    IDFound = True
                    Exit For
                End If
            Next

            If IDFound Then
                Me.ugEmails.DataSource = m_DT

                ' Every column except Select is made read-only, so the tick box is the only cell
                ' the user can change.
                For Each col As Infragistics.Win.UltraWinGrid.UltraGridColumn In Me.ugEmails.Rows.Band.Columns
                    If Not col.Key = "Select" Then
                        col.CellActivation = Infragistics.Win.UltraWinGrid.Activation.Disabled
                    End If
                Next

                ' Set the checkbox column to interact like a checkbox automatically without requiring the user to double-click
                ' the cell in add to toggle the check state.
                Me.ugEmails.Rows.Band.Columns("Select").Style = Infragistics.Win.UltraWinGrid.ColumnStyle.CheckBox

                ' Must run after DataSource is set, because it walks the bound grid rows to reach
                ' their DataRowView.
                CheckGridSelections()

                Me.ugEmails.DisplayLayout.CaptionVisible = Infragistics.Win.DefaultableBoolean.True
                Me.ugEmails.DisplayLayout.CaptionAppearance.TextHAlign = Infragistics.Win.HAlign.Center
                Me.ugEmails.Text = "Found " & Me.ugEmails.Rows.Count.ToString & " Emails That Are Linked To This Action"

                ' Marks the opened mail as the active, selected row so that it is the one shown
                ' when the form appears.
                For Each rw As Infragistics.Win.UltraWinGrid.UltraGridRow In Me.ugEmails.Rows
                    If rw.Cells("EmailID").Value = m_EmailID Then
                        rw.Activate()
                        rw.Selected = True
                        Exit For
                    End If
                Next
            Else
                ' Three cases lead here. An empty list with both IDs above zero asks the NoData
                ' query for a reason. An empty list with either ID at zero means the mail was
                ' never imported. A non-empty list without the mail means the mail was deleted.
                If m_DT.Rows.Count = 0 Then
                    If m_ActionID > 0 And m_EmailID > 0 Then
                        m_DT = AddinModule.DataProvider.ManageEmail_Load_NoData(param).Tables(0)
                        If m_DT.Rows.Count > 0 Then
                            ' The flags are read as strings from the first row and tested in this
                            ' order: client (a "-" in ClientsRest), then action, then emails, then
                            ' group. For example, HasAction "YES" with HasEmails "NO" gives the
                            ' emails-deleted message and sets m_DeletedFromAction.
                            Dim GetClient As String = m_DT.Rows(0)("ClientsRest")
                            Dim InGroup As String = m_DT.Rows(0)("InGroup")
                            Dim HasAction As String = m_DT.Rows(0)("HasAction")
                            Dim HasEmails As String = m_DT.Rows(0)("HasEmails")

                            If GetClient.Contains("-") Then
                                m_Msg = "This client has been deleted from Ixrenia."
                            Else
                                If HasAction = "YES" Then
                                    If Not HasEmails = "YES" Then
                                        m_Msg = "The Emails have been deleted from Ixrenia"
                                        m_DeletedFromAction = True
                                    Else
                                        If Not InGroup = "YES" Then
                                            m_Msg = "This client does not belong to your Ixrenia Security Group"
                                        End If
                                    End If
                                Else
                                    m_Msg = "This Action has been deleted from Ixrenia"
                                End If
                            End If
                        End If
                    Else
                        m_ImportEmailToAction = True
                        m_Msg = "This Email Has Not Been Imported Into Ixrenia"
                    End If
                Else
                    m_Msg = "The Email has been deleted from Ixrenia"
                    m_DeletedFromAction = True
                End If
                ' Runs for every case where the mail is not in the list, including when the NoData
                ' query returns no row and m_Msg is still empty.
                HandleNoClient()
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Switches to single-email mode. It opens the 55-pixel message panel, loads just the opened
    ''' mail through LoadSingleEmail, and renders the reason as HTML in wbMSG.
    ''' </summary>
    Private Sub HandleNoClient()
        m_SingleMode = True
        Me.Panel2.Height = 55
        Me.Panel2.Visible = True
        Me.GroupBox3.Enabled = m_AllowRemoveFromAction
        Me.GroupBox1.Enabled = m_AllowRemoveFromAction
        Me.ugEmails.Visible = m_AllowRemoveFromAction
        If m_AllowRemoveFromAction Then
            m_DT = LoadSingleEmail()
            Me.ugEmails.DataSource = m_DT

            ' These column names must match the ones LoadSingleEmail adds, or the lookups throw.
            Me.ugEmails.DisplayLayout.Bands(0).Columns("ClientActionID").Hidden = True
            Me.ugEmails.DisplayLayout.Bands(0).Columns("EmailID").Hidden = True
            Me.ugEmails.DisplayLayout.Bands(0).Columns("EmpID").Hidden = True
            Me.ugEmails.DisplayLayout.Bands(0).Columns("EntryID").Hidden = True

            For Each col As Infragistics.Win.UltraWinGrid.UltraGridColumn In Me.ugEmails.Rows.Band.Columns
                If Not col.Key = "Select" Then
                    col.CellActivation = Infragistics.Win.UltraWinGrid.Activation.Disabled
                End If
            Next

            ' Set the checkbox column to interact like a checkbox automatically without requiring the user to double-click
            ' the cell in add to toggle the check state.
            Me.ugEmails.Rows.Band.Columns("Select").Style = Infragistics.Win.UltraWinGrid.ColumnStyle.CheckBox

            ' LoadSingleEmail returns an empty table when the mail cannot be fetched, so row 0 is
            ' touched only when it exists.
            If m_DT.Rows.Count > 0 Then
                Me.ugEmails.Rows(0).Activate()
                Me.ugEmails.Rows(0).Selected = True
            End If
        End If

        ' Navigation is switched on so that DocumentText loads; wbEmail_Navigating still cancels
        ' every navigation except about:blank.
        Me.wbEmail.AllowNavigation = True
        PictureBox1.Visible = True
        Dim msg As String = "<html><body bgcolor=""#ECE9D8""><div style= ""left: 50; top: 0; width: 600; height: 55; position: absolute"">"
        If Not m_ImportEmailToAction Then

            ' The wording depends on m_ImportEmailToAction: either the failure reason from
            ' LoadGrid or instructions for a manual import.
            msg &= "<font color=""#FF0000"">Could not load emails form Action ID " & m_ActionID.ToString & " due to the following:<br>" & m_Msg & "</font></div></body></html>"
        Else
            ' A mail that was never imported has no action to remove it from or to view, so only
            ' move-to-existing stays usable.
            Me.rbRemove.Enabled = False
            Me.rbToNew.Enabled = False
            Me.cmdViewAction.Enabled = False
            msg &= "<font color=""#FF0000"">This email has not been imported into Ixrenia.<br>" & "You can manually import it into an existing action by entering the action ID number." & "</font></div></body></html>"
        End If

        Me.wbMSG.DocumentText = msg

    End Sub

    ''' <summary>
    ''' Flags each grid row whose Outlook mail cannot be found with a row error and an EmailID
    ''' column error. ugEmails_CellChange later refuses to tick flagged rows. Errors are shown in a
    ''' message box.
    ''' </summary>
    Private Sub CheckGridSelections()
        Dim Row As UltraGridRow
        Dim ErrMsg As String = "Email is not available"
        Try
            For Each Row In Me.ugEmails.Rows
                Dim dr As DataRowView = CType(Row.ListObject, DataRowView)
                ' Appending "" turns a DBNull entry ID into an empty string, which EmailAvailable
                ' treats as unavailable.
                If EmailAvailable(Row.Cells("EntryID").Value & "") Then
                    ' Clears any error left on the row by an earlier pass.
                    dr.Row.ClearErrors()
                Else
                    dr.Row.RowError = ErrMsg
                    dr.Row.SetColumnError("EmailID", ErrMsg)
                End If
            Next
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only if Outlook returns a non-null item for the entry ID. It first tries the
    ''' default store, then retries with s_CurrentFolderID as the store argument. An empty ID
    ''' returns False without touching Outlook.
    ''' </summary>
    Public Function EmailAvailable(ByVal EntryID As String) As Boolean
        If EntryID = "" Then
            Return False
        End If

        Dim myNamespace As Outlook._NameSpace = Nothing
        Dim MailItem As Outlook._MailItem = Nothing
        Dim IsError As Boolean = False
        Dim Result As Boolean = False

        HandleSecurityManager(True)

        Try
            myNamespace = olApp.GetNamespace("MAPI")
            Try
                ' Missing.Value leaves out the optional StoreID argument, so Outlook searches its
                ' default store.
                MailItem = myNamespace.GetItemFromID(EntryID, Missing.Value)
                If Not MailItem Is Nothing Then
                    Result = True
                End If
            Catch ex As Exception
                IsError = True
            End Try
            ' The second look-up runs only after the first one throws, not when it returns
            ' Nothing.
            If IsError = True Then
                Try
                    MailItem = myNamespace.GetItemFromID(EntryID, AddinModule.s_CurrentFolderID)
                    If Not MailItem Is Nothing Then
                        Result = True
                    End If
                Catch ex As Exception
                    'Error
                End Try
            End If
        Catch ex As Exception
            'Error
        Finally
            HandleSecurityManager(False)
            If Not (myNamespace Is Nothing) Then
                ' ReleaseComObject is repeated until the count reaches 0, so this wrapper holds no
                ' references to the Outlook object afterwards.
                Do While (Marshal.ReleaseComObject(myNamespace) > 0)
                Loop
            End If
            If Not (MailItem Is Nothing) Then
                Do While (Marshal.ReleaseComObject(MailItem) > 0)
                Loop
            End If
        End Try
        Return Result
    End Function

    ''' <summary>
    ''' Shows the addresses and subject in txtInfo and the body in wbEmail. It prefers BodyHTML,
    ''' then HTML-encoded BodyText, then "No Data"; for example, a body text of a&lt;b is shown as
    ''' a&amp;lt;b rather than parsed as markup.
    ''' </summary>
    Private Sub ugEmails_AfterSelectChange(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.AfterSelectChangeEventArgs) Handles ugEmails.AfterSelectChange
        Dim msg As String = ""

        If Not Me.ugEmails.ActiveRow Is Nothing Then
            msg = "Sent To: " & Me.ugEmails.ActiveRow.Cells("ToAddress").Value & vbCrLf
            msg &= "Received From: " & Me.ugEmails.ActiveRow.Cells("FromAddress").Value & vbCrLf
            ' The subject is appended without a label, and & "" keeps a DBNull subject from adding
            ' anything.
            msg += Me.ugEmails.ActiveRow.Cells("Subject").Value & ""
            Me.wbEmail.AllowNavigation = True
            ' DBNull.ToString gives an empty string, so a null HTML cell falls through to the
            ' plain-text branch.
            If Not String.IsNullOrEmpty(Me.ugEmails.ActiveRow.Cells("BodyHTML").Value.ToString()) Then
                Me.wbEmail.DocumentText = Me.ugEmails.ActiveRow.Cells("BodyHTML").Value
            ElseIf Not String.IsNullOrEmpty(Me.ugEmails.ActiveRow.Cells("BodyText").Value.ToString()) Then
                Me.wbEmail.DocumentText = "<html><body>" & System.Net.WebUtility.HtmlEncode(Me.ugEmails.ActiveRow.Cells("BodyText").Value.ToString()) & "</body></html>"
            Else
                Me.wbEmail.DocumentText = "<html><body>No Data</body></html>"
            End If

            Me.txtInfo.Text = msg
        End If

    End Sub

    ''' <summary>
    ''' Navigation is on only so that each DocumentText loads (through about:blank): a link, form,
    ''' frame or script in the mail that would open another page is stopped.
    ''' </summary>
    Private Sub wbEmail_Navigating(ByVal sender As Object, ByVal e As WebBrowserNavigatingEventArgs) Handles wbEmail.Navigating
        If e.Url.AbsoluteUri <> "about:blank" Then e.Cancel = True
    End Sub
    ''' <summary>
    ''' Rebuilds the help label and decides whether cmdGo is enabled. Nothing ticked keeps it
    ''' disabled; remove or new needs only a tick; move-to-existing also needs a non-empty numeric
    ''' action ID. For example, with m_Selected = 2 the text "move the xx selected" becomes "move
    ''' the 2 selected".
    ''' </summary>
    Private Sub HandleHelp()
        Dim EnableGo As Boolean = False

        Try
            Dim msg As String = Replace(m_HelpMsg, "xx", m_Selected.ToString)
            Me.lblHelp.Text = msg
            If m_Selected > 0 Then
                If rbMoveToExisting.Checked Then
                    If txtActionID.Text <> "" Then
                        If IsNumeric(txtActionID.Text) Then
                            EnableGo = True
                        End If
                    End If
                ElseIf rbRemove.Checked Then
                    EnableGo = True
                ElseIf rbToNew.Checked Then
                    EnableGo = True
                End If
            End If
            Me.cmdGo.Enabled = EnableGo
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        ' Setting DialogResult on a modal form closes it.
        DialogResult = System.Windows.Forms.DialogResult.Cancel
    End Sub

    ''' <summary>
    ''' One handler serves all three radios, so switching options runs it twice, once for the
    ''' unchecked radio and once for the checked one; the checked state decides the outcome. The
    ''' move-to-existing template captures txtActionID's text at this moment, and typing later calls
    ''' only HandleHelp.
    ''' </summary>
    Private Sub rbMoveToExisting_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbToNew.CheckedChanged, rbRemove.CheckedChanged, rbMoveToExisting.CheckedChanged
        m_HelpMsg = "Select the emails you want to move then select what operation you want to do..."
        If rbMoveToExisting.Checked Then
            Me.txtActionID.Enabled = True
            Me.txtActionID.Focus()
            m_HelpMsg = "This will move the xx selected emails to the action " & Me.txtActionID.Text & "."
        ElseIf rbRemove.Checked Then
            Me.txtActionID.Text = ""
            Me.txtActionID.Enabled = False
            m_HelpMsg = "This will remove the xx selected emails from the action."
        ElseIf rbToNew.Checked Then
            Me.txtActionID.Text = ""
            Me.txtActionID.Enabled = False
            m_HelpMsg = "This will move the xx selected emails to a new action."
        End If
        HandleHelp()
    End Sub

    ''' <summary>
    ''' Acts only on edits to a non-null Select cell. A flagged row is rolled back to 0 with a
    ''' message. Otherwise Update commits the tick to the DataRow, which HandleTheMove's DataView
    ''' filter relies on, and the counter moves up or down with a floor of 0.
    ''' </summary>
    Private Sub ugEmails_CellChange(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.CellEventArgs) Handles ugEmails.CellChange
        If Not e.Cell.Row.Cells("Select").Value Is System.DBNull.Value Then
            If e.Cell.Column.Key = "Select" Then
                Dim dr As DataRowView = CType(e.Cell.Row.ListObject, DataRowView)
                If dr.Row.HasErrors Then
                    e.Cell.Row.CancelUpdate()
                    e.Cell.Row.Cells("Select").Value = 0
                    MessageBox.Show("You can not select emails that are highlighted in red." & vbCrLf & "These emails are not available in your Outlook email folders.", "Manage Emails", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Else
                    e.Cell.Row.Update()
                    ' After the commit, 0 means the box was just unticked; any other value counts
                    ' as a new tick.
                    If e.Cell.Row.Cells("Select").Value = 0 Then
                        m_Selected -= 1
                        If m_Selected < 0 Then
                            m_Selected = 0
                        End If
                    Else
                        m_Selected += 1
                    End If
                    HandleHelp()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Builds the confirmation text and a Jobs code from the checked radio; Jobs stays empty for a
    ''' removal, which HandleTheMove's final branch handles. After a Yes it runs HandleTheMove,
    ''' which closes the form, and then sets DialogResult to OK.
    ''' </summary>
    Private Sub cmdGo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdGo.Click
        Dim Msg As String = ""
        Dim Jobs As String = ""

        If rbMoveToExisting.Checked Then
            If Not Me.txtActionID.Text = "" Then
                ' The typed text is converted with CDbl and compared with the current action. For
                ' example, m_ActionID 120 with "120" typed stops here unless the emails were found
                ' deleted from that action.
                If (m_ActionID = CDbl(txtActionID.Text)) And (Not m_DeletedFromAction) Then
                    MessageBox.Show("This email is already assigned to Client Action ID '" & Me.txtActionID.Text & "'", "Email Manager", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                Else

                    Dim param As SqlParameterCollection = AddinModule.DataProvider.GetSqlParameterCollection
                    param.AddWithValue("@ClientActionID", Me.txtActionID.Text)
                    ' The target action is checked before the user is asked, and a False result
                    ' leaves everything unchanged.
                    If Not AddinModule.DataProvider.ManageEmail_MoveConfirm(param) Then
                        MessageBox.Show("The Action ID '" & Me.txtActionID.Text & "' does not exists." & vbCrLf & "Check the action and verify the Client Action ID and try again", "Move Email Confirmation", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Exit Sub
                    End If


                    Msg = "This will move the " & m_Selected & " selected emails to action # " & Me.txtActionID.Text & vbCrLf & vbCrLf & "Are you sure you want to move them?"
                    Jobs = "EXISTING"
                    Operation = "Successfully moved " & m_Selected & " emails to Client Action ID " & Me.txtActionID.Text & "..."
                End If
            End If
        ElseIf rbRemove.Checked Then
            ' Both removal branches differ only in the word "clear" versus "remove"; Jobs stays ""
            ' for either.
            If m_DeletedFromAction Then
                Msg = "This will clear the " & m_Selected & " selected emails from the action." & vbCrLf & vbCrLf & "Are you sure you want to remove them?"
                Operation = "Successfully removed " & m_Selected & " emails from Client Action ID " & m_ActionID.ToString & "..."
            Else
                Msg = "This will remove the " & m_Selected & " selected emails from the action." & vbCrLf & vbCrLf & "Are you sure you want to remove them?"
                Operation = "Successfully removed " & m_Selected & " emails from Client Action ID " & m_ActionID.ToString & "..."
            End If
        ElseIf rbToNew.Checked Then
            Msg = "This will move the " & m_Selected & " selected emails to a new action. " & vbCrLf & vbCrLf & "Are you sure you want to move them?"
            Jobs = "NEW"
            Operation = "Successfully moved " & m_Selected & " emails to new Action..."
        End If

        ' Msg stays empty when move-to-existing is checked with an empty ID, so the click does
        ' nothing.
        If Msg <> "" Then
            If MessageBox.Show(Msg, "Email Manager", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = System.Windows.Forms.DialogResult.Yes Then
                HandleTheMove(Jobs)
                DialogResult = System.Windows.Forms.DialogResult.OK
            End If
        End If

    End Sub

    Private Sub txtActionID_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtActionID.TextChanged
        HandleHelp()
    End Sub

    ''' <summary>
    ''' Processes every ticked row in EmailID order. For each row it finds the Outlook mail, strips
    ''' the action and email tokens from its body, updates the database for the chosen job, rewrites
    ''' the mail's user properties and re-runs it through EmailHandler. A failed row is logged and
    ''' the loop continues. One clean-up call follows, then the form closes.
    ''' </summary>
    Private Sub HandleTheMove(ByVal JobsToDo As String)
        Dim MailItem As Outlook._MailItem = Nothing
        Dim myFolder As Outlook.MAPIFolder = Nothing
        Dim objProp As Outlook.UserProperty = Nothing
        Dim itemp As Outlook.UserProperties = Nothing
        Dim myNamespace As Outlook._NameSpace = Nothing
        Dim newBody As String = ""
        Dim NewActionID As Long = 0

        Dim FirstActionID As Long = 0
        Dim EmailDeletedFromJX As Boolean = False

        Dim LastMailID As Long = 0
        Dim DV As DataView = New DataView(m_DT)
        Dim bodyChanged As Boolean = False

        DV.RowFilter = "Select = 1"
        DV.Sort = "EmailID"

        Dim IsError As Boolean = False
        HandleSecurityManager(True)

        Try
            ' The highest EmailID is taken over the whole table, not just the ticked rows; for
            ' example, rows 5, 9 and 7 give 9.
            For Each row As DataRow In m_DT.Rows
                If LastMailID < row("EmailID") Then
                    LastMailID = row("EmailID")
                End If
            Next

            For I As Integer = 0 To (DV.Count - 1)
                Try
                    ' A failed look-up must not leave the previous row's mail in hand.
                    MailItem = Nothing
                    ' Resetting IsError for each row makes the fallback look-up depend only on
                    ' this row's first attempt.
                    IsError = False
                    myNamespace = olApp.GetNamespace("MAPI")
                    Try
                        MailItem = myNamespace.GetItemFromID(DV(I)("EntryID").ToString, Missing.Value)
                    Catch ex As Exception
                        IsError = True
                    End Try

                    If IsError = True Then
                        Try
                            MailItem = myNamespace.GetItemFromID(DV(I)("EntryID").ToString, AddinModule.s_CurrentFolderID)
                        Catch ex As Exception
                        End Try
                    End If

                    ' Both tokens come from templates with "xxx" replaced: the plain-text token
                    ' takes the row's ClientActionID, and the email token takes the ID read from
                    ' the body. For example, EmailID 42 gives {|42|}.
                    Dim text_token As String = Replace(AddinModule.s_TokenPlainText, "xxx", DV(I)("ClientActionID").ToString)
                    Dim emailHandler As New EmailHandler
                    Dim CloudEmailToken As String = "{|xxx|}"
                    Dim EmailID As Long = 0
                    Dim WholeTokenForEmailID As String = ""
                    newBody = ""
                    ' If neither look-up found the mail, MailItem is Nothing here. This line then
                    ' throws, and the row's Catch logs it and moves to the next row.
                    If Not MailItem.HTMLBody Is Nothing Then

                        EmailID = emailHandler.GetCloudEmailIDFromBody(MailItem.HTMLBody)
                        WholeTokenForEmailID = CloudEmailToken.Replace("xxx", EmailID.ToString())

                        ' Each token is removed and saved separately, so a body that holds only
                        ' one of them still loses that one.
                        If MailItem.HTMLBody.Contains(text_token) Then
                            newBody = Replace(MailItem.HTMLBody, text_token, "")
                            MailItem.HTMLBody = newBody
                            bodyChanged = True
                            MailItem.Save()
                        End If

                        If MailItem.HTMLBody.Contains(WholeTokenForEmailID) Then
                            newBody = Replace(MailItem.HTMLBody, WholeTokenForEmailID, "")
                            MailItem.HTMLBody = newBody
                            bodyChanged = True
                            MailItem.Save()
                        End If
                    ElseIf Not MailItem.Body Is Nothing Then
                        ' bodyChanged is declared before the loop and is set only by the HTML
                        ' branch, so its value carries over into later rows.
                        If bodyChanged = False Then
                            EmailID = emailHandler.GetCloudEmailIDFromBody(MailItem.Body)
                            WholeTokenForEmailID = CloudEmailToken.Replace("xxx", EmailID.ToString())
                            text_token = Replace(AddinModule.s_TokenPlainText, "xxx", DV(I)("ClientActionID").ToString)
                            If MailItem.Body.Contains(text_token) Then
                                newBody = Replace(MailItem.Body, text_token, "")
                                MailItem.Body = newBody
                                MailItem.Save()
                            End If

                            If MailItem.Body.Contains(WholeTokenForEmailID) Then
                                newBody = Replace(MailItem.Body, WholeTokenForEmailID, "")
                                MailItem.Body = newBody
                                MailItem.Save()
                            End If
                        End If
                    End If

                    ' FirstActionID is passed in as @NewActionID: 0 for the first row, then the ID
                    ' created by that first row. For example, if the first call returns 310, every
                    ' later row sends 310.
                    If JobsToDo = "NEW" And Not m_SingleMode Then
                        NewActionID = HandleNewAction(DV(I).Row, FirstActionID)
                        If FirstActionID = 0 Then
                            FirstActionID = NewActionID
                        End If
                    ElseIf JobsToDo = "EXISTING" Then
                        ' The typed text is converted implicitly to Long; HandleHelp only enables
                        ' cmdGo once the text passes IsNumeric.
                        NewActionID = Me.txtActionID.Text
                        ' A mail the database did not move keeps its old action's tags.
                        If Not HandleExistingAction(DV(I).Row, NewActionID) Then Continue For
                    Else
                        ' Reached for removals, and also for "NEW" jobs in single mode.
                        NewActionID = 0
                        ' A mail the database did not remove keeps its action's tags.
                        If Not HandleRemoveFromAction(DV(I)("EmailID").ToString) Then Continue For

                        ' Deletes the four tag properties so that the mail no longer carries an
                        ' action, an email ID, a global flag or a client.
                        itemp = MailItem.UserProperties
                        If Not itemp.Item(AddinModule.s_TokenName) Is Nothing Then
                            objProp = itemp.Item(AddinModule.s_TokenName)
                            objProp.Delete()
                        End If

                        If Not itemp.Item(AddinModule.s_JXEmailIDName) Is Nothing Then
                            objProp = itemp.Item(AddinModule.s_JXEmailIDName)
                            objProp.Delete()
                        End If

                        If Not itemp.Item("GlobalEmail") Is Nothing Then
                            objProp = itemp.Item("GlobalEmail")
                            objProp.Delete()
                        End If
                        If Not itemp.Item("ClientID") Is Nothing Then
                            objProp = itemp.Item("ClientID")
                            objProp.Delete()
                        End If
                        MailItem.Save()
                        ' JobsToDo is the same for every row, so this is set only in runs where
                        ' each row takes the removal branch, and it skips the retagging block
                        ' below.
                        EmailDeletedFromJX = True
                    End If

                    If Not EmailDeletedFromJX Then
                        ' Writes the target action into the token property, creating it as a
                        ' number property and adding it to the folder's fields if it is missing.
                        If Not NewActionID = 0 Then
                            itemp = MailItem.UserProperties
                            If itemp.Item(AddinModule.s_TokenName) Is Nothing Then
                                itemp.Add(AddinModule.s_TokenName, Outlook.OlUserPropertyType.olNumber, True)
                            End If
                            objProp = itemp.Item(AddinModule.s_TokenName)
                            objProp.Value = NewActionID
                            MailItem.Save()
                        End If
                        AddinModule.MyDebug.HandleLogMsg("Manage Email", "New ActionID", NewActionID)

                        ' The row's folder picks the Inbox or Sent Items store for EmailHandler,
                        ' and m_EmailID takes the ID it reports.
                        If DV(I)("InFolder").ToString = "Inbox" Then
                            Dim NewEmail As New EmailHandler(AddinModule.s_StoreIDInbox, "IN", "Inbox", 0)
                            NewEmail.HandleThisEmail(CType(MailItem, Outlook.MailItem), "BUTTON", False)
                            m_EmailID = NewEmail.ThisEmailID
                        Else
                            Dim NewEmail As New EmailHandler(AddinModule.s_StoreIDSentItems, "OUT", "SentItems", 0)
                            NewEmail.HandleThisEmail(CType(MailItem, Outlook.MailItem), "BUTTON", False)
                            m_EmailID = NewEmail.ThisEmailID
                        End If

                    End If
                Catch ex As Exception
                    AddinModule.MyDebug.HandleLogMsg("ERROR", "HandleTheMove", ex.Message & vbCrLf & ex.StackTrace)
                End Try
            Next
            ' Runs once with the original action ID, even if some rows failed or were skipped.
            HandleCleanUp(m_ActionID, LastMailID)
        Catch ex As Exception
        Finally
            ' Releases whatever COM objects the variables still hold after the last row.
            If Not (MailItem Is Nothing) Then
                Do While (Marshal.ReleaseComObject(MailItem) > 0)
                Loop
            End If
            If Not (objProp Is Nothing) Then
                Do While (Marshal.ReleaseComObject(objProp) > 0)
                Loop
            End If
            If Not (itemp Is Nothing) Then
                Do While (Marshal.ReleaseComObject(itemp) > 0)
                Loop
            End If
            If Not (myFolder Is Nothing) Then
                Do While (Marshal.ReleaseComObject(myFolder) > 0)
                Loop
            End If

        End Try
        ' Read by the caller once the dialog has closed.
        m_NewActionID = NewActionID

        HandleSecurityManager(False)
        Me.Close()

    End Sub

    ''' <summary>
    ''' Builds the parameters for a new action from the row: subject, current employee, client, an
    ''' empty message, IN for "Inbox" and OUT for any other folder, the Imported date, the user's
    ''' email-handling setting, the EmailID and the ID passed in. It returns the provider's new ID,
    ''' or 0 after a logged failure such as a DBNull column.
    ''' </summary>
    Private Function HandleNewAction(ByVal DR As DataRow, ByVal NewActionID As Long) As Object
        Dim ID As Long = 0
        Try
            Dim Subject As String = DR("Subject")
            Dim EMPID As Long = AddinModule.s_EmpID
            Dim ClientID As Long = DR("ClientID")
            Dim EmailMsg As String = ""
            Dim InOrOut As String = DR("InFolder")
            If InOrOut = "Inbox" Then
                InOrOut = "IN"
            Else
                InOrOut = "OUT"
            End If
            Dim EmailDate As Date = DR("Imported")
            Dim UserEmailHandling As String = AddinModule.s_EmailHandling
            Dim EmailID As Long = DR("EmailID")

            Dim param As SqlParameterCollection = AddinModule.DataProvider.GetSqlParameterCollection
            param.AddWithValue("@subject", Subject)
            param.AddWithValue("@EmpID", EMPID)
            param.AddWithValue("@ClientID", ClientID)
            param.AddWithValue("@EmailMsg", EmailMsg)
            param.AddWithValue("@PrivateInOrOut", InOrOut)
            param.AddWithValue("@PrivateMailDate", EmailDate)
            param.AddWithValue("@PrivateUsersEmailHandling", UserEmailHandling)
            param.AddWithValue("@EmailID", EmailID)
            param.AddWithValue("@NewActionID", NewActionID)

            ID = AddinModule.DataProvider.ManageEmail_MoveToNewAction(param)
        Catch ex As Exception
            AddinModule.MyDebug.HandleLogMsg("ERROR", "HandleNewAction", ex.Message & vbCrLf & ex.StackTrace)
        End Try
        Return ID
    End Function

    ''' <summary>
    ''' Returns the provider's result. Any exception gives False, so the caller keeps the mail's old
    ''' tags.
    ''' </summary>
    Private Function HandleExistingAction(ByVal DR As DataRow, ByVal NewActionID As Long) As Boolean
        Try
            Dim param As SqlParameterCollection = AddinModule.DataProvider.GetSqlParameterCollection
            param.AddWithValue("@OrgActionID", DR("ClientActionID"))
            param.AddWithValue("@EmailID", DR("EmailID"))
            param.AddWithValue("@NewActionID", NewActionID)

            Return AddinModule.DataProvider.ManageEmail_MoveToExistingAction(param)
        Catch ex As Exception
        End Try
        Return False
    End Function

    ''' <summary>
    ''' The caller passes the EmailID as a string, which converts to Long on the way in; any
    ''' exception returns False.
    ''' </summary>
    Private Function HandleRemoveFromAction(ByVal EmailID As Long) As Boolean
        Try
            Dim param As New SqlParameter
            param.ParameterName = "@EmailID"
            param.Value = EmailID

            Return AddinModule.DataProvider.ManageEmail_RemoveFromAction(param)
        Catch ex As Exception
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Sends the original action and the highest EmailID to the provider along with
    ''' m_DeletedFromAction; errors are swallowed.
    ''' </summary>
    Private Sub HandleCleanUp(ByVal ActionID As Long, ByVal LastEmailID As Long)
        Try
            Dim param As SqlParameterCollection = AddinModule.DataProvider.GetSqlParameterCollection
            param.AddWithValue("@ClientActionID", ActionID)
            param.AddWithValue("@LastEmailID", LastEmailID)
            AddinModule.DataProvider.ManageEmail_CleanUp(param, ActionID, m_DeletedFromAction)
        Catch ex As Exception
        End Try
    End Sub


    ''' <summary>
    ''' Deletes each file named in the FileName column that exists. Appending "" skips both empty
    ''' and DBNull names, and a failed delete is ignored so the rest still run.
    ''' </summary>
    Private Sub KillAttachments(ByVal DT As DataTable)
        For Each DR As DataRow In DT.Rows
            If Not DR("FileName") & "" = "" Then
                If My.Computer.FileSystem.FileExists(DR("FileName")) Then
                    Try
                        My.Computer.FileSystem.DeleteFile(DR("FileName"))
                    Catch ex As Exception
                    End Try
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' With the desktop provider it starts the configured program with "ActionID" followed by the
    ''' number, for example "ActionID120". Otherwise it joins the configured base address, a single
    ''' slash, and the view path with the action ID as ActionUID.
    ''' </summary>
    Private Sub cmdViewAction_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdViewAction.Click
        Try
            If Not String.IsNullOrEmpty(m_ActionID.ToString()) Then

                ' Check for provider type for REST cloud support
                If AddinModule.DataProvider.GetProviderName = "Ixrenia" Then
                    Process.Start(AddinModule.s_IxreniaPath, "ActionID" & m_ActionID.ToString())
                Else
                    Dim url As String = AddinModule.GetConfigValue("ViewURLBase")

                    If Not url.EndsWith("/") Then
                        url = url & "/"
                    End If

                    url = url & "Outlook/ViewActionRequest?ActionUID=" & m_ActionID.ToString()
                    Helpers.LaunchBrowser(url)
                End If
            End If
        Catch ex As Exception
            ' On any failure, resets the process ID field on AddinModule to 0.
            AddinModule.IxreniaPID = 0
        End Try
    End Sub

    ''' <summary>
    ''' Same as cmdViewAction_Click but for the typed target ID, which must be non-empty and
    ''' numeric; otherwise a hint is shown.
    ''' </summary>
    Private Sub cmdViewExisting_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdViewExisting.Click
        Try
            If Not String.IsNullOrEmpty(Me.txtActionID.Text) AndAlso IsNumeric(Me.txtActionID.Text) Then
                ' Check for provider type for REST cloud support
                If AddinModule.DataProvider.GetProviderName = "Ixrenia" Then
                    Process.Start(AddinModule.s_IxreniaPath, "ActionID" & Me.txtActionID.Text)
                Else
                    Dim url As String = AddinModule.GetConfigValue("ViewURLBase")

                    If Not url.EndsWith("/") Then
                        url = url & "/"
                    End If

                    url = url & "Outlook/ViewActionRequest?ActionUID=" & Me.txtActionID.Text
                    Helpers.LaunchBrowser(url)
                End If
            Else
                MessageBox.Show("This button is to view the Action that you want to move the selected emails to." & vbCrLf &
                                "Enter the Client ActionID first then click this button to view it.", "View Action", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        Catch ex As Exception
            AddinModule.IxreniaPID = 0
        End Try
    End Sub

    ''' <summary>
    ''' Creates a FormHelp for the "Outlook.MoveEmails" topic; nothing else is done with the
    ''' instance here.
    ''' </summary>
    Private Sub cmdHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdHelp.Click
        Dim h As New FormHelp("Outlook.MoveEmails")
    End Sub

    ''' <summary>
    ''' Builds a one-row table with the columns the grid and HandleTheMove expect, filled from the
    ''' Outlook mail for m_EntryID, ticked, with m_Selected set to 1. It returns an empty table when
    ''' the mail cannot be fetched or anything throws.
    ''' </summary>
    Private Function LoadSingleEmail() As DataTable
        Dim DT As New DataTable
        Dim MailItem As Outlook._MailItem = Nothing
        Dim itemp As Outlook.UserProperties = Nothing

        Dim InFolder As String = ""
        Dim ToAddress As String = ""
        Dim FromAddress As String = ""
        Dim ClientID As Long = 0
        Dim EmailID As Long = 0

        Dim Imported As DateTime
        Dim BodyHTML As String = ""
        Dim BodyText As String = ""

        Try
            DT.Columns.Add("Select", GetType(System.Boolean))
            DT.Columns.Add("ClientActionID", GetType(System.Int32))
            DT.Columns.Add("EmailID", GetType(System.Int32))
            DT.Columns.Add("EmpID", GetType(System.Int32))
            DT.Columns.Add("ClientID", GetType(System.Int32))
            DT.Columns.Add("InFolder", GetType(System.String))
            DT.Columns.Add("Imported", GetType(System.DateTime))
            DT.Columns.Add("EntryID", GetType(System.String))
            DT.Columns.Add("ToAddress", GetType(System.String))
            DT.Columns.Add("FromAddress", GetType(System.String))
            DT.Columns.Add("Subject", GetType(System.String))
            DT.Columns.Add("BodyHTML", GetType(System.String))
            DT.Columns.Add("BodyText", GetType(System.String))

            ' Only the default store is searched here, with no fallback look-up as in
            ' EmailAvailable.
            MailItem = olApp.GetNamespace("MAPI").GetItemFromID(m_EntryID, Missing.Value)

            If Not MailItem Is Nothing Then
                ' The current Outlook folder decides the direction: Sent Items uses SentOn and
                ' fills ToAddress; any other folder uses ReceivedTime and fills FromAddress.
                If AddinModule.s_CurrentFolderName = "Sent Items" Then
                    InFolder = "SentItems"
                    ToAddress = m_EmailAdd
                    Imported = MailItem.SentOn
                Else
                    InFolder = "Inbox"
                    FromAddress = m_EmailAdd
                    Imported = MailItem.ReceivedTime
                End If

                itemp = MailItem.UserProperties
                ' ClientID and EmailID come from the mail's user properties and stay 0 when those
                ' properties are missing.
                If Not itemp.Item("ClientID") Is Nothing Then
                    ClientID = itemp.Item("ClientID").Value
                End If
                If Not itemp.Item(AddinModule.s_JXEmailIDName) Is Nothing Then
                    EmailID = itemp.Item(AddinModule.s_JXEmailIDName).Value
                End If

                If Not MailItem.HTMLBody Is Nothing Then
                    BodyHTML = MailItem.HTMLBody
                End If
                If Not MailItem.Body Is Nothing Then
                    BodyText = MailItem.Body
                End If

                ' Values follow the column order added above; the leading 1 becomes True in the
                ' Boolean Select column.
                DT.Rows.Add(1, m_ActionID, EmailID, AddinModule.s_EmpID, ClientID, InFolder, Imported, m_EntryID, ToAddress, FromAddress, MailItem.Subject, BodyHTML, BodyText)
                m_Selected = 1
                If m_ImportEmailToAction Then
                    ' Checking the radio raises CheckedChanged, which enables txtActionID and
                    ' refreshes the help text.
                    rbMoveToExisting.Checked = True
                End If
            End If
        Catch ex As Exception

        End Try
        Return DT

    End Function
End Class
