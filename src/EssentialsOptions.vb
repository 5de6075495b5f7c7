Imports System.Windows.Forms

''' <summary>
''' The cloud options, shown after sign-in. They are kept in the local cache's tblOptions, sent to
''' the cloud (OptionsToCloud) and written to Configuration.xml (OptionsToFile), from which
''' HandleConfiguration loads them. The Inbox and Sent choices are action template IDs, and
''' Guid.Empty means no template, because the provider parses both with Guid.Parse.
''' HandleIncorrectUNP closes this form by its Name.
''' </summary>
Public Class EssentialsOptions
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' These are declared WithEvents so that Handles clauses such as cmdOK.Click bind to them.
    ''' InitializeComponent creates and assigns them.
    ''' </summary>
    Friend WithEvents chkEmailHandling As CheckBox
    Friend WithEvents lblInbox As Label
    Friend WithEvents cboInbox As ComboBox
    Friend WithEvents lblSent As Label
    Friend WithEvents cboSent As ComboBox
    Friend WithEvents chkSyncContacts As CheckBox
    Friend WithEvents cboFolder As ComboBox
    Friend WithEvents cmdOK As Button
    Friend WithEvents cmdCancel As Button

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        Me.chkEmailHandling = New CheckBox With {.Name = "chkEmailHandling", .Text = "File incoming e-mail automatically", .Location = New Point(12, 12), .Width = 330}
        Me.lblInbox = New Label With {.Text = "Action template for incoming e-mail:", .Location = New Point(12, 42), .AutoSize = True}
        Me.cboInbox = New ComboBox With {.Name = "cboInbox", .Location = New Point(12, 60), .Width = 330, .DropDownStyle = ComboBoxStyle.DropDownList}
        Me.lblSent = New Label With {.Text = "Action template for sent e-mail:", .Location = New Point(12, 92), .AutoSize = True}
        Me.cboSent = New ComboBox With {.Name = "cboSent", .Location = New Point(12, 110), .Width = 330, .DropDownStyle = ComboBoxStyle.DropDownList}
        Me.chkSyncContacts = New CheckBox With {.Name = "chkSyncContacts", .Text = "Keep the clients in this contact folder:", .Location = New Point(12, 145), .Width = 330}
        Me.cboFolder = New ComboBox With {.Name = "cboFolder", .Location = New Point(12, 170), .Width = 330, .DropDownStyle = ComboBoxStyle.DropDownList}
        Me.cmdOK = New Button With {.Name = "cmdOK", .Text = "OK", .Location = New Point(186, 210)}
        Me.cmdCancel = New Button With {.Name = "cmdCancel", .Text = "Cancel", .Location = New Point(267, 210), .DialogResult = DialogResult.Cancel}
        Me.Controls.AddRange(New Control() {chkEmailHandling, lblInbox, cboInbox, lblSent, cboSent, chkSyncContacts, cboFolder, cmdOK, cmdCancel})
        Me.AcceptButton = cmdOK
        Me.CancelButton = cmdCancel
        Me.ClientSize = New Size(354, 245)
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.Name = "EssentialsOptions"
        Me.Text = "Options"
    End Sub

    ''' <summary>
    ''' The whole load runs in one Try. An exception at any step is logged, and the controls after
    ''' that step keep their defaults.
    ''' </summary>
    Private Sub EssentialsOptions_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Dim sql As New SQLCompact
            ' Any stored value except OFF, in any case, turns the box on. A missing option reads
            ' as OFF.
            chkEmailHandling.Checked = sql.GetOptionValue("EmailHandling", "OFF").ToUpper <> "OFF"
            ' Only the exact value "1" checks the box.
            chkSyncContacts.Checked = sql.GetOptionValue("SyncOption", "0") = "1"

            ' The template list comes from the cloud; the first entry is "no template".
            Dim templates As New DataTable
            templates.Columns.Add("templateID", GetType(String))
            templates.Columns.Add("templateName", GetType(String))
            templates.Rows.Add(Guid.Empty.ToString, "(no template)")
            ' When DataProvider is not an EssentialsDataProvider, both lists hold only the "(no
            ' template)" row.
            Dim provider As EssentialsDataProvider = TryCast(AddinModule.DataProvider, EssentialsDataProvider)
            If Not provider Is Nothing Then
                Dim ds As DataSet = provider.GetActionTemplates()
                If ds.Tables.Count > 0 Then
                    For Each row As DataRow In ds.Tables(0).Rows
                        templates.Rows.Add(row.Item("templateID").ToString, row.Item("templateName").ToString)
                    Next
                End If
            End If
            ' Each combo gets its own Copy. Two combos bound to the same DataTable on one form
            ' share a CurrencyManager, so choosing in one would move the other.
            FillTemplates(cboInbox, templates.Copy, sql.GetOptionValue("EmailHandlingInbox", Guid.Empty.ToString))
            FillTemplates(cboSent, templates.Copy, sql.GetOptionValue("EmailHandlingSent", Guid.Empty.ToString))

            ' The contact folders of the profile, by path; the value is the folder itself.
            cboFolder.DisplayMember = "FolderPath"
            Dim folderEID As String = sql.GetOptionValue("FolderEID", "")
            Dim olNameSpace As Outlook._NameSpace = DirectCast(AddinModule.CurrentInstance, AddinModule).OutlookApp.GetNamespace("MAPI")
            ' This walks every top-level store folder and, through AddContactFolders, all folders
            ' beneath it, depth first.
            For Each root As Outlook.MAPIFolder In olNameSpace.Folders
                AddContactFolders(root, folderEID)
            Next
            ' When no folder matched the saved FolderEID, the first contact folder is chosen. When
            ' there are no contact folders, nothing is selected.
            If cboFolder.SelectedIndex < 0 AndAlso cboFolder.Items.Count > 0 Then cboFolder.SelectedIndex = 0
        Catch ex As Exception
            AddinModule.MyDebug.HandleError(ex, "EssentialsOptions_Load")
        End Try
    End Sub

    Private Sub FillTemplates(cbo As ComboBox, templates As DataTable, selectedID As String)
        cbo.DisplayMember = "templateName"
        cbo.ValueMember = "templateID"
        cbo.DataSource = templates
        ' Apostrophes are doubled so the ID cannot break the filter expression. A saved ID missing
        ' from the list falls back to row 0, which is Guid.Empty.
        If templates.Select("templateID = '" & selectedID.Replace("'", "''") & "'").Length > 0 Then
            cbo.SelectedValue = selectedID
        Else
            cbo.SelectedIndex = 0
        End If
    End Sub

    Private Sub AddContactFolders(folder As Outlook.MAPIFolder, selectedEID As String)
        If folder.DefaultItemType = Outlook.OlItemType.olContactItem Then
            cboFolder.Items.Add(folder)
            If folder.EntryID = selectedEID Then cboFolder.SelectedItem = folder
        End If
        For Each child As Outlook.MAPIFolder In folder.Folders
            AddContactFolders(child, selectedEID)
        Next
    End Sub

    ''' <summary>
    ''' Everything is saved to tblOptions first, then sent to the cloud and the file. If any step
    ''' throws, the error is logged and the form stays open, with the options saved so far kept.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Try
            Dim sql As New SQLCompact
            sql.SaveOption("EmailHandling", If(chkEmailHandling.Checked, "ON", "OFF"))
            sql.SaveOption("EmailHandlingInbox", cboInbox.SelectedValue)
            sql.SaveOption("EmailHandlingSent", cboSent.SelectedValue)
            sql.SaveOption("SyncOption", If(chkSyncContacts.Checked, "1", "0"))
            Dim folder As Outlook.MAPIFolder = TryCast(cboFolder.SelectedItem, Outlook.MAPIFolder)
            ' With no folder selected, the stored folder options are left as they were.
            If Not folder Is Nothing Then
                sql.SaveOption("FolderPath", folder.FolderPath)
                sql.SaveOption("FolderEID", folder.EntryID)
                sql.SaveOption("FolderStoreID", folder.StoreID)
            End If

            AddinModule.DataProvider.OptionsToCloud()
            AddinModule.DataProvider.OptionsToFile()
            ' Cancel closes through the button's DialogResult. OK is set here only after every
            ' save succeeded.
            Me.DialogResult = DialogResult.OK
            Me.Close()
        Catch ex As Exception
            AddinModule.MyDebug.HandleError(ex, "EssentialsOptions cmdOK_Click")
        End Try
    End Sub

End Class
