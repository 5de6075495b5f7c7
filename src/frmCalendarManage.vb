''' <summary>
''' Lets the user attach a calendar appointment, described by the public fields the caller sets
''' before showing the form, either to an existing action typed in by ID or to a new action for a
''' client found by last-name search. The radio handler switches between the two modes and resets
''' the client and action IDs. The grid selection or the ID box fills those IDs and enables OK.
''' FillActionTemplates builds the template drop-down and seeds m_SelectedActionTempID, which menu
''' clicks then change and ToolStripButton1 can save as the default. cmdOK sends everything to
''' Calendar_Import, and the caller reads m_ActionID, m_msg, m_Body and DialogResult afterwards.
''' </summary>
Public Class frmCalendarManage

    ''' <summary>
    ''' Set only by a client-grid selection. It is reset to 0 whenever the mode changes, so in
    ''' add-to-existing mode the import is sent with ClientID 0.
    ''' </summary>
    Public m_ClientID As Long = 0
    ''' <summary>
    ''' Holds the typed target action before the import. After the import it holds the action ID the
    ''' import returned, which is how the caller learns which action was created or used.
    ''' </summary>
    Public m_ActionID As Long = 0
    Public m_EntryID As String = ""
    Public m_StoreID As String = ""
    Public m_FolderID As String = ""
    Public m_FolderName As String = ""
    Public m_ClientName As String = ""
    Public m_msg As String = ""
    ''' <summary>
    ''' Sent as DateReq, so it defaults to today unless the caller sets it.
    ''' </summary>
    Public m_DueDate As Date = Today()
    ''' <summary>
    ''' Sent as Body. When adding to an existing action that has a note, cmdOK replaces it with the
    ''' merged note text.
    ''' </summary>
    Public m_Body As String = ""
    Public m_EmpID As Long = 0
    ''' <summary>
    ''' A string so it can hold the ID from a menu item's Tag or from settings. "0" means no
    ''' template, and cmdOK then leaves TemplateID out.
    ''' </summary>
    Public m_SelectedActionTempID As String = "0"

    Public m_FromDeletedAction As Boolean = False
    ''' <summary>
    ''' Declared without a type. Sent as StoreID for providers other than the one checked by name in
    ''' cmdOK.
    ''' </summary>
    Public m_OwnerEmailAddress = ""

    ''' <summary>
    ''' Every keystroke runs a new database query.
    ''' </summary>
    Private Sub txtSearch_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtSearch.TextChanged
        Search()
    End Sub

    ''' <summary>
    ''' Both radio buttons share this handler, and it runs for the button being unchecked as well as
    ''' the one being checked. Each branch therefore resets both IDs so a selection from the other
    ''' mode is never carried over.
    ''' </summary>
    Private Sub rb_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbAddToExisting.CheckedChanged, rbToNew.CheckedChanged
        If rbAddToExisting.Checked Then
            ' Clearing the search box re-runs Search only when it held text, so Import is disabled
            ' here as well. The label is set after this so its text is not replaced.
            txtSearch.Text = ""
            cmdOK.Enabled = False
            Panel1.Enabled = False
            txtActionID.Enabled = True
            txtActionID.Focus()
            lblSelected.Text = "Enter an existing ActionID"
            m_ActionID = 0
            m_ClientID = 0
            Panel2.Enabled = False
        ElseIf rbToNew.Checked Then
            ' If the box held an ID, clearing it runs txtActionID_TextChanged, which disables OK
            ' until a client row is picked.
            txtActionID.Text = ""
            txtActionID.Enabled = False
            Panel1.Enabled = True
            txtSearch.Focus()
            lblSelected.Text = "Search for the client that you want to add the action to"
            m_ClientID = 0
            m_ActionID = 0
            Panel2.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Appends "%" for a prefix match on last name, so "Sm" becomes "Sm%" and an empty box becomes
    ''' "%". Results are limited by the current employee ID.
    ''' </summary>
    Private Sub Search()
        Dim ds As New DataSet
        Dim fmt As String
        Try
            fmt = txtSearch.Text & "%"

            Dim sqlparam As SqlClient.SqlParameterCollection
            sqlparam = AddinModule.DataProvider.GetSqlParameterCollection
            With sqlparam
                .AddWithValue("@LastName", fmt)
                .AddWithValue("@EmpID", AddinModule.s_EmpID)
            End With
            ds = AddinModule.DataProvider.SeachForClient(sqlparam)

            ' A failed query (no table) empties the grid; errors are swallowed.
            If ds.Tables.Count > 0 Then
                ugClients.DataSource = ds.Tables(0)
            Else
                ugClients.DataSource = Nothing
            End If
            ' OK stays disabled after each new result set until a row is selected again, although
            ' m_ClientID keeps its last value.
            cmdOK.Enabled = False
        Catch ex As Exception
        End Try

    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        ' Setting DialogResult on a modal form closes it.
        Me.DialogResult = DialogResult.Cancel
    End Sub

    Private Sub frmCalendarManage_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ugClients.DisplayLayout.CaptionVisible = Infragistics.Win.DefaultableBoolean.True
        ugClients.DisplayLayout.CaptionAppearance.TextHAlign = Infragistics.Win.HAlign.Center
        ugClients.Text = "Client Search Results"
        cmdOK.Enabled = False

        ' No mode is chosen at load, so the search panel, the ID box and both panels stay disabled
        ' until a radio button is clicked.
        lblSelected.Text = "Select how you want to import the appointment"
        rbAddToExisting.Checked = False
        rbToNew.Checked = False
        Panel1.Enabled = False
        txtActionID.Enabled = False
        cmdViewExisting.Enabled = False
        Panel2.Enabled = False

        ' Templates are loaded once per form load, whichever mode is used.
        FillActionTemplates()
    End Sub


    Private Sub ugClients_AfterSelectChange(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.AfterSelectChangeEventArgs) Handles ugClients.AfterSelectChange
        ' ActiveRow is Nothing when no row is active, for example after the grid's data source
        ' changes.
        If Not ugClients.ActiveRow Is Nothing AndAlso Not ugClients.ActiveRow.Cells("ID") Is Nothing Then
            cmdOK.Enabled = True
            m_ClientID = ugClients.ActiveRow.Cells("ID").Value
            ' Stored as "Last, First", and the same text is shown in the label.
            m_ClientName = ugClients.ActiveRow.Cells("Last Name").Text & ", " & ugClients.ActiveRow.Cells("First Name").Text
            lblSelected.Text = "Selected Client: " & ugClients.ActiveRow.Cells("Last Name").Text & ", " & ugClients.ActiveRow.Cells("First Name").Text
        End If
    End Sub

    Private Sub txtActionID_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtActionID.TextChanged
        If txtActionID.Text = "" Then
            lblSelected.Text = "Enter an Action ID to import the appointment to" & txtActionID.Text
            cmdOK.Enabled = False
            cmdViewExisting.Enabled = False
        Else
            Dim parsedID As Long
            ' Long.TryParse accepts surrounding whitespace and a sign, so " -5 " enables OK. Only
            ' a returned ActionID above 0 counts as success in cmdOK.
            If Long.TryParse(txtActionID.Text, parsedID) Then
                lblSelected.Text = "Import to Action ID " & txtActionID.Text
                cmdOK.Enabled = True
                cmdViewExisting.Enabled = True
                m_ActionID = parsedID
            Else
                cmdOK.Enabled = False
                ' Clearing the text runs this handler again with an empty box, which resets the
                ' label and disables both buttons before the message appears. For example, "12a"
                ' is wiped.
                txtActionID.Text = ""
                MsgBox("You need to enter the Action ID number of the action.", MsgBoxStyle.Information, "Ixrenia Outlook Add-in")
            End If
        End If
    End Sub


    Private Sub cmdViewExisting_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdViewExisting.Click
        Try
            ' IsNumeric is checked again because this button reads the box text, not m_ActionID.
            If txtActionID.Text <> "" AndAlso IsNumeric(txtActionID.Text) Then
                If AddinModule.DataProvider.GetProviderName = "Ixrenia" Then
                    ' For the named provider, an executable is started with an argument of
                    ' "ActionID" followed by the digits, for example "ActionID42".
                    System.Diagnostics.Process.Start(AddinModule.s_IxreniaPath, "ActionID" & txtActionID.Text)
                Else
                    Dim url As String = AddinModule.GetConfigValue("ViewURLBase")
                    ' A trailing slash is ensured, so a base ending in "app" becomes
                    ' "app/Outlook/ViewActionRequest?ActionUID=42".
                    If Not url.EndsWith("/") Then url &= "/"
                    url &= "Outlook/ViewActionRequest?ActionUID=" & txtActionID.Text
                    Helpers.LaunchBrowser(url)
                End If
            End If
        Catch ex As Exception
            ' Any failure to launch sets the module's process ID field to 0.
            AddinModule.IxreniaPID = 0
        End Try
    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Dim strSQL As String = ""
        Dim ds As New DataSet
        Dim ok As Boolean = False

        Try
            Dim param As SqlClient.SqlParameterCollection = AddinModule.DataProvider.GetSqlParameterCollection

            ' Both IDs are always sent. Because of the mode reset, one of them is 0: ClientID when
            ' adding to an existing action, ActionID when creating a new one.
            param.AddWithValue("ActionID", m_ActionID)
            param.AddWithValue("ClientID", m_ClientID)
            param.AddWithValue("EntryID", Me.m_EntryID)
            param.AddWithValue("FolderID", Me.m_FolderID)
            param.AddWithValue("FolderName", Me.m_FolderName)
            param.AddWithValue("EmpID", Me.m_EmpID)
            param.AddWithValue("Body", Me.m_Body)
            param.AddWithValue("DateReq", Me.m_DueDate)
            ' TemplateID is sent only for other providers and only when a template is chosen ("0"
            ' means none). StoreID carries the owner's email address for them and the store ID for
            ' Ixrenia.
            If AddinModule.DataProvider.GetProviderName <> "Ixrenia" Then
                If m_SelectedActionTempID <> "0" Then
                    param.AddWithValue("TemplateID", m_SelectedActionTempID)
                End If
                param.AddWithValue("StoreID", Me.m_OwnerEmailAddress)

            Else
                param.AddWithValue("StoreID", Me.m_StoreID)
            End If

            ds = AddinModule.DataProvider.Calendar_Import(param)


            ' A first row with ActionID above 0 is the only success signal. An exception after
            ' that signal is read leaves ok True.
            If ds.Tables.Count > 0 AndAlso ds.Tables(0).Rows.Count > 0 Then
                ' An ActionID that is DBNull or not convertible throws here. The catch then logs
                ' it and ok stays False.
                Me.m_ActionID = ds.Tables(0).Rows(0).Item("ActionID")
                ok = Me.m_ActionID > 0
                ' The returned message is kept even on failure, so the failure dialog below shows
                ' the server's text.
                Me.m_msg = ds.Tables(0).Rows(0).Item("Message")
                If Me.m_ActionID > 0 Then
                    If rbAddToExisting.Checked Then
                        ' A template makes no sense for an existing action, so the caller sees "0"
                        ' afterwards.
                        m_SelectedActionTempID = "0"
                        If ds.Tables(0).Rows(0).Item("Note") IsNot DBNull.Value Then
                            ' The marker is appended after two line breaks. A note "Call back"
                            ' becomes "Call back", a blank line, then "Appointment made in
                            ' Outlook". It is written back to the action and also returned to the
                            ' caller through m_Body.
                            strSQL = ds.Tables(0).Rows(0).Item("Note") + vbNewLine + vbNewLine + "Appointment made in Outlook"
                            AddinModule.DataProvider.Calendar_ImportUpdateNote(strSQL, Me.m_ActionID)
                            Me.m_Body = strSQL
                        End If
                    End If
                End If 'ActionID <= 0 (meaning it did not insert to the database)
            End If

        Catch ex As Exception
            AddinModule.MyDebug.HandleLogMsg("ERROR", "cmdOK_Click", ex.Message & vbNewLine & ex.StackTrace)
        End Try

        ' On failure the user sees the message and the caller receives Cancel, the same result as
        ' the Cancel button. m_msg is the only way to tell the two apart.
        If ok Then
            Me.DialogResult = DialogResult.OK
        Else
            If Me.m_msg = "" Then Me.m_msg = "There was a problem performing the requested action." & vbNewLine & "Make sure that the action has not been deleted and that no other Outlook appointments are linked to it."
            MsgBox(Me.m_msg, MsgBoxStyle.Exclamation, "Ixrenia Outlook Add-in")
            Me.DialogResult = DialogResult.Cancel
        End If

    End Sub


#Region "Action Templates"
    ''' <summary>
    ''' First resolves the default template ID. It uses the setting when that is not "0", and
    ''' otherwise an XML file in the folder-watcher path. The path's trailing backslash is trimmed
    ''' so that "dir" and "dir\" both yield "dir\CalendarDefaultActionTemplate.xml". A successful
    ''' file read also updates the setting.
    ''' </summary>
    Private Sub FillActionTemplates()
        Dim ds As New DataSet
        Dim m_CurrentActionTemp As String = AddinModule.s_CalendarDefaultActionTemplateID
        Dim menuItem As ToolStripMenuItem
        Try
            If m_CurrentActionTemp = "0" Then
                'load from file if not in settings (backward compatibility)
                Dim tempPath As String = AddinModule.s_FolderWatcherName
                If tempPath.EndsWith("\"c) Then tempPath = tempPath.Substring(0, tempPath.Length - 1)
                tempPath = tempPath & "\" & "CalendarDefaultActionTemplate.xml"
                If My.Computer.FileSystem.FileExists(tempPath) Then
                    Dim dsTemp As New DataSet
                    dsTemp.ReadXml(tempPath)
                    If dsTemp.Tables.Count > 0 AndAlso dsTemp.Tables(0).Rows.Count > 0 AndAlso dsTemp.Tables(0).Rows(0).Item("ID") IsNot DBNull.Value Then
                        AddinModule.s_CalendarDefaultActionTemplateID = dsTemp.Tables(0).Rows(0).Item("ID")
                        m_CurrentActionTemp = AddinModule.s_CalendarDefaultActionTemplateID.ToString
                    End If
                End If
            End If
        Catch ex As Exception
            AddinModule.MyDebug.HandleLogMsg("ERROR", "FillActionTemplates-TempPath", ex.Message & vbNewLine & ex.StackTrace)
        End Try
        Try
            ' The result must hold templates in its first table and categories in its second. A
            ' failure before Clear is logged and leaves the existing menu unchanged.
            ds = AddinModule.DataProvider.Calendar_FillActionTemplates()
            If ds.Tables.Count = 0 Then Exit Sub
            ds.Tables(0).TableName = "Action Templates"
            ds.Tables(1).TableName = "Categories"
            cmdActionTemplate.DropDownItems.Clear()
            ' Only the named provider gets a "None" item, tagged 0. Other providers are instead
            ' given the first uncategorised template when no default exists.
            If AddinModule.DataProvider.GetProviderName = "Ixrenia" Then
                menuItem = cmdActionTemplate.DropDownItems.Add("None")
                menuItem.Tag = 0
                menuItem.TextAlign = ContentAlignment.MiddleLeft
                menuItem.Alignment = ToolStripItemAlignment.Left
                If m_CurrentActionTemp = "0" Then
                    menuItem.Checked = True
                    m_SelectedActionTempID = m_CurrentActionTemp
                    cmdActionTemplate.Text = "None"
                End If
                AddHandler menuItem.Click, AddressOf cmdAddFromActionTemplateButton_Click
            End If

            cmdActionTemplate.DropDownItems.Add(New ToolStripSeparator)


            For Each dr As DataRow In ds.Tables("Categories").Rows
                ' Each category becomes a submenu holding its templates. The default template
                ' found there is checked, and its name becomes the button text.
                menuItem = cmdActionTemplate.DropDownItems.Add(dr("QuickTypeCategory"))
                menuItem.TextAlign = ContentAlignment.MiddleLeft
                Dim drs() As DataRow
                ' Apostrophes are doubled for the Select filter expression, so category O'Brien
                ' becomes 'O''Brien'.
                drs = ds.Tables("Action Templates").Select("QuickTypeCategory = '" & dr("QuickTypeCategory").ToString.Replace("'", "''") & "'")
                For i As Integer = 0 To drs.Length - 1
                    Dim menuSubItem As ToolStripMenuItem = menuItem.DropDownItems.Add(drs(i).Item("QuickTypeName"))
                    menuSubItem.Tag = drs(i).Item("QuickTypeID")
                    menuSubItem.TextAlign = ContentAlignment.MiddleLeft
                    If drs(i).Item("QuickTypeID") = m_CurrentActionTemp Then
                        menuSubItem.Checked = True
                        m_SelectedActionTempID = m_CurrentActionTemp
                        cmdActionTemplate.Text = drs(i).Item("QuickTypeName")
                    End If
                    AddHandler menuSubItem.Click, AddressOf cmdAddFromActionTemplateButton_Click
                Next
            Next
            If cmdActionTemplate.DropDownItems.Count > 0 Then cmdActionTemplate.DropDownItems.Add(New ToolStripSeparator)
            'now add 'no category items
            Dim drsNoCat() As DataRow
            ' Templates with a null category are added at the top level after the category
            ' submenus.
            drsNoCat = ds.Tables("Action Templates").Select("QuickTypeCategory IS NULL")
            For j As Integer = 0 To drsNoCat.Length - 1
                menuItem = cmdActionTemplate.DropDownItems.Add(drsNoCat(j).Item("QuickTypeName"))
                menuItem.Tag = drsNoCat(j).Item("QuickTypeID")
                menuItem.TextAlign = ContentAlignment.MiddleLeft
                If drsNoCat(j).Item("QuickTypeID") = m_CurrentActionTemp Then
                    menuItem.Checked = True
                    m_SelectedActionTempID = m_CurrentActionTemp
                    cmdActionTemplate.Text = drsNoCat(j).Item("QuickTypeName")
                End If

                ' Only the first uncategorised template (j = 0) is chosen, and only when no
                ' default is set. It is selected and named on the button but not checked.
                If m_CurrentActionTemp = "0" And AddinModule.DataProvider.GetProviderName <> "Ixrenia" And j = 0 Then
                    m_SelectedActionTempID = drsNoCat(j).Item("QuickTypeID")
                    cmdActionTemplate.Text = drsNoCat(j).Item("QuickTypeName")
                End If

                AddHandler menuItem.Click, AddressOf cmdAddFromActionTemplateButton_Click
            Next
        Catch ex As Exception
            AddinModule.MyDebug.HandleLogMsg("ERROR", "FillActionTemplates", ex.Message & vbNewLine & ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' A shared handler for every template menu item, resolved late-bound through sender. The Tag
    ''' becomes the selected ID, so "None" gives "0".
    ''' </summary>
    Private Sub cmdAddFromActionTemplateButton_Click(ByVal sender As Object, ByVal e As EventArgs)
        cmdActionTemplate.Text = sender.Text
        m_SelectedActionTempID = sender.tag
    End Sub

    ''' <summary>
    ''' Saves the current selection as the default. The file written holds one table with an ID
    ''' column and one row, the layout FillActionTemplates reads back. The in-memory setting is also
    ''' updated, so the next form load uses it without reading the file.
    ''' </summary>
    Private Sub ToolStripButton1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton1.Click
        'save to file in case SQL CE db is rebuilt
        Try
            'Save to file in case we rebuild the SQL CE DBs
            Dim tempPath As String = AddinModule.s_FolderWatcherName
            If tempPath.EndsWith("\"c) Then tempPath = tempPath.Substring(0, tempPath.Length - 1)
            tempPath = tempPath & "\" & "CalendarDefaultActionTemplate.xml"

            Dim dsTemp As New DataSet
            Dim dt As DataTable = dsTemp.Tables.Add("ActionTemplate")
            dt.Columns.Add("ID")
            dt.Rows.Add(m_SelectedActionTempID)

            If My.Computer.FileSystem.FileExists(tempPath) Then
                ' Any existing file is deleted first, so the saved file holds only this one value.
                My.Computer.FileSystem.DeleteFile(tempPath)
            End If
            dsTemp.WriteXml(tempPath)

            'Put a new DB value
            AddinModule.s_CalendarDefaultActionTemplateID = m_SelectedActionTempID

            ' The button text shown is the name of the last template set by loading or by a click.
            MessageBox.Show("Saved " & cmdActionTemplate.Text & " as your default action template.", "Ixrenia Outlook Add-in", MessageBoxButtons.OK, MessageBoxIcon.Information)

        Catch ex As Exception
            AddinModule.MyDebug.HandleLogMsg("ERROR", "SaveDefaultTemplate", ex.Message & vbNewLine & ex.StackTrace)
        End Try

    End Sub
#End Region

End Class
