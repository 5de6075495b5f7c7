Imports AddinExpress.MSO

''' <summary>
''' The add-in's pane in the mail explorer: the data provider's status, the database connection,
''' the mail last filed and the progress of filing and uploading, with the commands for the
''' selected mail (file it, file it to a client, move it to a new action, manage its action's
''' mail) and for the connection, the routing rules and the support console. The mail commands
''' go to the add-in module as window messages, handled there on Outlook's thread.
''' </summary>
Public Class ADXOlForm1
    Inherits AddinExpress.OL.ADXOlForm

    ''' <summary>
    ''' The total that HandleProgress counts towards.
    ''' </summary>
    Public ImportCountTotoal As Long = 0
    Private m_MixedMode As Boolean = False

    Private ReadOnly Property olApp() As Outlook._Application
        Get
            Return ADXAddinModule.CurrentInstance.HostApplication
        End Get
    End Property

#Region "State"

    Public Sub HandleDataProviderStatus(ByVal Status As DataProviderStatus)
        lblStatus.Text = "Ixrenia: " & Status.ToString
    End Sub

    Public Sub DBStateConnecting()
        lblDB.Text = "Database: connecting..."
        lblDB.Refresh()
    End Sub

    Public Sub DBState(ByVal Connected As Boolean)
        lblDB.Text = If(Connected, "Database: connected", "Database: not connected")
    End Sub

    ''' <summary>
    ''' Mixed mode keeps the pane to one row: the filed-mail link moves to the command row.
    ''' </summary>
    Public Sub MixedMode(ByVal IsMixed As Boolean)
        m_MixedMode = IsMixed
        lnkAction.Parent = If(IsMixed, CType(flpCommands, Control), flpState)
    End Sub

    ''' <summary>
    ''' The count of mails filed by hand in this folder; 0 clears it.
    ''' </summary>
    Public Sub HandleManualDisplay(ByVal Count As Integer)
        lblManual.Text = If(Count > 0, Count.ToString & " filed by hand", "")
    End Sub

    ''' <summary>
    ''' The mail last filed (or "---" and a placeholder); Linked makes its action a link.
    ''' </summary>
    Public Sub HandleDisplay(ByVal ActionID As String, ByVal EmailAddress As String, ByVal Linked As Boolean, ByVal EmailID As String)
        lnkAction.Text = "Action " & ActionID & "  " & EmailAddress
        lnkAction.Tag = EmailID
        lnkAction.LinkArea = If(Linked, New LinkArea(0, lnkAction.Text.Length), New LinkArea(0, 0))
    End Sub

    ''' <summary>
    ''' Sets the total only; nothing is shown until HandleProgress reports a count.
    ''' </summary>
    Public Sub SetProgress(ByVal Total As Long, ByVal Text As String)
        ImportCountTotoal = Total
    End Sub

    Public Sub HandleProgress(ByVal Current As Long, ByVal Text As String)
        Dim total As Long = Math.Max(ImportCountTotoal, 0)
        pbProgress.Maximum = CInt(Math.Max(total, 1))
        pbProgress.Value = CInt(Math.Min(Math.Max(Current, 0), pbProgress.Maximum))
        pbProgress.Visible = Current < total
        lblProgress.Text = If(Current < total, Text & Current.ToString & " of " & total.ToString, "")
        lblProgress.Refresh()
    End Sub

    ''' <summary>
    ''' Uploading of saved mail: shown while Current is within 1..Total.
    ''' </summary>
    Public Sub SetBGWWorkingImage(ByVal Current As Long, ByVal Total As Long)
        lblUpload.Text = If(Current > 0 AndAlso Current <= Total, "Uploading " & Current.ToString & " of " & Total.ToString, "")
    End Sub

#End Region

#Region "Commands"

    Private Sub SendToAddin(ByVal Message As Integer)
        ADXAddinModule.CurrentInstance.SendMessage(Message, IntPtr.Zero, IntPtr.Zero)
    End Sub

    Private Function SelectedMail() As Outlook._MailItem
        Dim sel As Outlook.Selection = olApp.ActiveExplorer.Selection
        If sel IsNot Nothing AndAlso sel.Count > 0 Then SelectedMail = TryCast(sel.Item(1), Outlook._MailItem)
        If SelectedMail Is Nothing Then MessageBox.Show("Please select an email first.", "Ixrenia", MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Function

    Private Function PropertyText(ByVal Mail As Outlook._MailItem, ByVal Name As String) As String
        Dim prop As Outlook.UserProperty = Mail.UserProperties.Item(Name)
        Return If(prop Is Nothing, "", prop.Value & "")
    End Function

    Private Sub cmdFile_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdFile.Click
        SendToAddin(ConstantsIPC.WmSendMoveToJx)
    End Sub

    Private Sub cmdFileToClient_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdFileToClient.Click
        Try
            Dim mail As Outlook._MailItem = SelectedMail()
            If mail Is Nothing Then Exit Sub
            Dim frm As New frmManual
            frm.EmailHTML = mail.HTMLBody & ""
            frm.EmailText = mail.Body & ""
            frm.SelectedEmailInfo = "Subject: " & mail.Subject & vbCrLf & "From: " & CObj(mail).SenderEmailAddress & vbCrLf & "To: " & mail.To
            If frm.ShowDialog() = DialogResult.OK AndAlso frm.ID > 0 Then
                AddinModule.s_ClientIDManual = frm.ID
                SendToAddin(ConstantsIPC.WmSendMoveToJxClientCtx)
            End If
        Catch ex As Exception
            AddinModule.MyDebug.HandleLogMsg("ERROR", "ADXOlForm1 FileToClient", ex.Message & vbCrLf & ex.StackTrace)
        End Try
    End Sub

    Private Sub cmdNewAction_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdNewAction.Click
        SendToAddin(ConstantsIPC.WmSendMoveToNewAction)
    End Sub

    Private Sub cmdCheck_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdCheck.Click
        SendToAddin(ConstantsIPC.WmSendCheckDb)
    End Sub

    ''' <summary>
    ''' frmMoveEmails for the selected mail's action (0 when it has none: add it to an action).
    ''' </summary>
    Private Sub ManageEmails(ByVal sender As Object, ByVal e As EventArgs) Handles cmdManage.Click, lnkAction.LinkClicked
        Try
            Dim mail As Outlook._MailItem = SelectedMail()
            If mail Is Nothing Then Exit Sub
            Dim frm As New frmMoveEmails
            frm.olApp = olApp
            frm.m_EntryID = mail.EntryID
            frm.m_ActionID = CLng(Val(PropertyText(mail, AddinModule.s_TokenName)))
            frm.m_EmailID = CLng(Val(PropertyText(mail, AddinModule.s_JXEmailIDName)))
            frm.m_ClientID = CLng(Val(PropertyText(mail, "ClientID")))
            frm.m_EmailAdd = If(AddinModule.s_CurrentFolderName = "Sent Items", mail.To, CObj(mail).SenderEmailAddress) & ""
            frm.LoadGrid()
            frm.ShowDialog()
        Catch ex As Exception
            AddinModule.MyDebug.HandleLogMsg("ERROR", "ADXOlForm1 ManageEmails", ex.Message & vbCrLf & ex.StackTrace)
        End Try
    End Sub

    Private Sub cmdRoutes_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdRoutes.Click
        Using frm As New frmJxRoutes
            frm.ShowDialog()
        End Using
    End Sub

    Private Sub cmdAdvanced_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdAdvanced.Click
        Using frm As New frmAdvanced
            frm.ShowDialog()
        End Using
    End Sub

#End Region

End Class
