''' <summary>
''' The add-in's form in the appointment inspector: tells whether the open appointment is linked to
''' an action, and imports it into a new or existing action through frmCalendarManage, then puts
''' the action's token on the appointment (the token the calendar explorer lists it by).
''' </summary>
Public Class ADXOlfrmCalendarItem
    Inherits AddinExpress.OL.ADXOlForm

    Friend WithEvents lblStatus As System.Windows.Forms.Label
    Friend WithEvents cmdImport As System.Windows.Forms.Button

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        Me.lblStatus = New System.Windows.Forms.Label
        Me.cmdImport = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'lblStatus
        '
        Me.lblStatus.AutoSize = True
        Me.lblStatus.Location = New System.Drawing.Point(8, 12)
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.Text = ""
        '
        'cmdImport
        '
        Me.cmdImport.Location = New System.Drawing.Point(8, 36)
        Me.cmdImport.Name = "cmdImport"
        Me.cmdImport.Size = New System.Drawing.Size(170, 24)
        Me.cmdImport.Text = "Import into an action..."
        '
        'ADXOlfrmCalendarItem
        '
        Me.ClientSize = New System.Drawing.Size(200, 68)
        Me.Controls.Add(Me.lblStatus)
        Me.Controls.Add(Me.cmdImport)
        Me.Name = "ADXOlfrmCalendarItem"
        Me.Text = "Ixrenia"
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

    Private ReadOnly Property CurrentAppointment() As Outlook.AppointmentItem
        Get
            Return TryCast(CType(InspectorObj, Outlook._Inspector).CurrentItem, Outlook.AppointmentItem)
        End Get
    End Property

    ''' <summary>
    ''' The action the appointment carries: the token user property for Ixrenia, the extended
    ''' property for the others (as the calendar explorer reads them); 0 when none.
    ''' </summary>
    Private Function LinkedActionID(ByVal oAppt As Outlook.AppointmentItem) As Long
        Dim oProp As Outlook.UserProperty = Nothing
        Try
            If AddinModule.DataProvider.GetProviderName = "Ixrenia" Then
                oProp = oAppt.UserProperties.Item(AddinModule.s_TokenName)
                If oProp IsNot Nothing AndAlso IsNumeric(oProp.Value) Then Return CLng(oProp.Value)
            Else
                Return AddinModule.DataProvider.Calendar_GetExtendedProperty(oAppt, AddinModule.s_TokenName)
            End If
        Catch ex As Exception
            AddinModule.MyDebug.HandleLogMsg("ERROR", "ADXOlfrmCalendarItem-LinkedActionID", ex.Message)
        Finally
            If oProp IsNot Nothing Then Marshal.ReleaseComObject(oProp)
        End Try
        Return 0
    End Function

    Private Sub ShowLink()
        Dim oAppt As Outlook.AppointmentItem = CurrentAppointment
        If oAppt Is Nothing Then Return
        Dim nActionID As Long = LinkedActionID(oAppt)
        lblStatus.Text = If(nActionID > 0, "Linked to action " & nActionID, "Not linked to an action")
    End Sub

    Private Sub ADXOlfrmCalendarItem_ADXAfterFormShow() Handles Me.ADXAfterFormShow
        ShowLink()
    End Sub

    ''' <summary>
    ''' Saves the appointment (a new one has no EntryID before that), lets the user pick the action
    ''' in frmCalendarManage, which imports it, and on OK stores the action's token on the
    ''' appointment and saves it again.
    ''' </summary>
    Private Sub cmdImport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdImport.Click
        Dim oAppt As Outlook.AppointmentItem = CurrentAppointment
        Dim oFolder As Outlook.MAPIFolder = Nothing
        Dim oProps As Outlook.UserProperties = Nothing
        Dim oProp As Outlook.UserProperty = Nothing
        If oAppt Is Nothing Then Return
        Try
            If oAppt.EntryID = "" Then oAppt.Save()
            oFolder = oAppt.Parent

            Dim frm As New frmCalendarManage
            frm.m_EntryID = oAppt.EntryID
            frm.m_StoreID = oFolder.StoreID
            frm.m_FolderID = oFolder.EntryID
            frm.m_FolderName = oFolder.Name
            frm.m_EmpID = AddinModule.s_EmpID
            frm.m_Body = If(oAppt.Body, "")
            frm.m_DueDate = oAppt.Start
            If AddinModule.DataProvider.GetProviderName <> "Ixrenia" Then
                Try
                    frm.m_OwnerEmailAddress = AddinModule.DataProvider.Calendar_GetAppointmentOwner(oAppt)
                Catch ex As Exception
                    frm.m_OwnerEmailAddress = AddinModule.s_CurrentUserAddress
                End Try
            End If

            If frm.ShowDialog() = DialogResult.OK AndAlso frm.m_ActionID > 0 Then
                If AddinModule.DataProvider.GetProviderName = "Ixrenia" Then
                    oProps = oAppt.UserProperties
                    oProp = oProps.Item(AddinModule.s_TokenName)
                    If oProp Is Nothing Then oProp = oProps.Add(AddinModule.s_TokenName, Outlook.OlUserPropertyType.olNumber, True)
                    oProp.Value = frm.m_ActionID
                Else
                    AddinModule.DataProvider.Calendar_AddExtendedProperty(oAppt, AddinModule.s_TokenName, frm.m_ActionID)
                End If
                ' An existing action hands back its note, which the appointment then shows.
                If frm.m_Body <> "" Then oAppt.Body = frm.m_Body
                oAppt.Save()
                AddinModule.MyDebug.HandleLogMsg("INFO", "ADXOlfrmCalendarItem-Import", frm.m_msg)
            End If
            frm.Dispose()
            ShowLink()
        Catch ex As Exception
            AddinModule.MyDebug.HandleLogMsg("ERROR", "ADXOlfrmCalendarItem-Import", ex.Message & vbNewLine & ex.StackTrace)
            MsgBox("Could not import the appointment" & vbNewLine & ex.Message, MsgBoxStyle.Exclamation, "Ixrenia Outlook Add-in")
        Finally
            If oProp IsNot Nothing Then Marshal.ReleaseComObject(oProp)
            If oProps IsNot Nothing Then Marshal.ReleaseComObject(oProps)
            If oFolder IsNot Nothing Then Marshal.ReleaseComObject(oFolder)
        End Try
    End Sub

End Class
