' A dialog that either saves or opens email templates, grouped by category; Mode chooses which,
' and anything other than "SAVE" means open. Save_Load and the event handlers all go through
' LoadDropDown, which runs one stored procedure whose first result set fills the category combo
' and whose second fills the template list. cmdSave_Click checks the input, writes the chosen
' values into m_SaveAsCategory, m_SaveAsName and m_TempID, and sets DialogResult to OK. The caller
' then reads them back through the properties. Mode must be set before the form loads, because
' Save_Load reads it to label the buttons and title.
Imports System.ComponentModel
Imports System.Data.SqlClient

Public Class Save

#Region "Private or Protected Member Variables"
    Private MyDebug As Debug = AddinModule.MyDebug
    Private m_TempID As Long = 0
    Private m_SaveAsCategory As String = ""
    Private m_SaveAsName As String = ""
    ''' <summary>
    ''' Stays True until Save_Load finishes, so that the combo selection made during the first load
    ''' does not start a second reload.
    ''' </summary>
    Private m_Loading As Boolean = True
    Private sortColumn As Integer = -1
    Private m_Mode As String = "SAVE"
#End Region


#Region "Properties"
    ''' <summary>
    ''' Setting this also swaps the window icon: image 2 of ImageList1 for "SAVE", image 1 for any
    ''' other value.
    ''' </summary>
    Public Property Mode()
        Get
            Mode = m_Mode
        End Get
        Set(ByVal value)
            m_Mode = value
            If m_Mode = "SAVE" Then
                Me.Icon = IconFromImage(ImageList1.Images(2))
            Else
                Me.Icon = IconFromImage(ImageList1.Images(1))
            End If
        End Set
    End Property

    Public Property TemplateID()
        Get
            TemplateID = m_TempID
        End Get
        Set(ByVal value)
            m_TempID = value
        End Set
    End Property
    Public Property SaveAsCategory()
        Get
            SaveAsCategory = m_SaveAsCategory
        End Get
        Set(ByVal value)
            m_SaveAsCategory = value
        End Set
    End Property
    Public Property SaveAsName()
        Get
            SaveAsName = m_SaveAsName
        End Get
        Set(ByVal value)
            m_SaveAsName = value
        End Set
    End Property
#End Region

#Region "Private Methods"
    Private Declare Function DestroyIcon Lib "user32" (ByVal hIcon As IntPtr) As Boolean

    Private Function IconFromImage(ByVal img As Image) As Icon
        Dim h As IntPtr = CType(img, Bitmap).GetHicon()
        Try
            ' The clone does not depend on h, so the handle can be destroyed in Finally while the
            ' returned Icon stays usable.
            Return CType(Icon.FromHandle(h).Clone(), Icon)
        Finally
            ' A failed DestroyIcon leaves only the handle behind; the copy is kept.
            Try
                DestroyIcon(h)
            Catch ex As Exception
            End Try
        End Try
    End Function
    Private Sub LoadDropDown(ByVal FromDropDown As Boolean)
        Dim cn As SqlConnection = New SqlConnection(AddinModule.s_ConnectionString)
        Dim cmd As SqlCommand = Nothing
        Dim adp As SqlDataAdapter = New SqlDataAdapter()
        Dim ds As DataSet = New DataSet()
        Dim Counter As Integer = 0
        Dim DDCategory As String = ""
        Dim Category As Object = DBNull.Value
        Dim CachedCategory As String = ""
        Try
            ' FromDropDown True takes whatever the combo shows. Otherwise the typed text is used
            ' only while the combo is editable after cmdNew, and the stored m_SaveAsCategory is
            ' used once it is a fixed list.
            If FromDropDown Then
                Category = cboCategory.Text
            Else
                If cboCategory.DropDownStyle = ComboBoxStyle.DropDown Then
                    Category = cboCategory.Text
                Else
                    Category = m_SaveAsCategory
                End If
            End If

            ' Open connection.
            cn.Open()
            cmd = New SqlCommand("proc_EmailTemplateSaveLoadForm", cn)
            ' "<All>" is sent as an empty string. For example, choosing "<All>" in open mode
            ' passes "" as @Category.
            cmd.Parameters.AddWithValue("@Category", IIf(Category = "<All>", "", Category))
            cmd.CommandType = CommandType.StoredProcedure
            adp.SelectCommand = cmd
            adp.Fill(ds)
            ' Only full loads rebuild the category items; a selection change keeps the items and
            ' refreshes just the template list.
            If Not FromDropDown Then
                cboCategory.Items.Clear()
                ' "<All>" is only offered when opening; the save branch of cmdSave_Click rejects
                ' it as well.
                If m_Mode <> "SAVE" Then
                    cboCategory.Items.Add("<All>")
                End If
                For Each dr As DataRow In ds.Tables(0).Rows
                    cboCategory.Items.Add(dr("TemplateCategory") & "")
                Next
                cboCategory.DisplayMember = "TemplateCategory"
                cboCategory.ValueMember = "TemplateCategory"
            End If

            LVCategoryItems.Items.Clear()
            ' Template rows come from a second result set. If it is absent, the list stays empty
            ' and the combo selection is not restored.
            If ds.Tables.Count = 2 Then
                For Each dr As DataRow In ds.Tables(1).Rows
                    Dim objListItem As New ListViewItem
                    objListItem.Text = dr("SavedAs") & ""
                    ' The TemplateID goes into the zero-width second column, where cmdSave_Click
                    ' reads it back.
                    objListItem.SubItems.Add(dr("TemplateID"))
                    LVCategoryItems.Items.Add(objListItem)
                    If dr.Item("savedAs") IsNot DBNull.Value Then
                        ' The row matching the current save name is preselected only while txtName
                        ' is still empty, which is the case on first display.
                        If (dr.Item("savedAs") = m_SaveAsName) And (txtName.Text = "") Then
                            objListItem.Selected = True
                            LVCategoryItems.FocusedItem = objListItem
                        End If
                    End If
                    ' After the loop this holds the Category of the last row; save mode selects it
                    ' when no category was given.
                    CachedCategory = dr("Category") & ""
                    Counter = Counter + 1
                Next

                If (Not FromDropDown) Then
                    If (Category = "") Then
                        If m_Mode <> "SAVE" Then
                            cboCategory.SelectedItem = "<All>"
                        Else
                            cboCategory.SelectedItem = CachedCategory
                        End If

                    Else
                        cboCategory.SelectedItem = Category
                    End If
                End If
                LVCategoryItems.Focus()
            End If
            txtName.Focus()
        Catch t As Exception
            MsgBox(t.Message)
        Finally
            adp.Dispose()
            ds.Dispose()
            cn.Close()
            cn.Dispose()
        End Try
    End Sub
#End Region

#Region "Event Handlers"
    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Me.Hide()
    End Sub

    Private Sub cboCategory_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles cboCategory.KeyDown
        ' Enter commits a category typed after cmdNew: the form reloads using that text, then the
        ' combo goes back to a fixed list.
        If e.KeyValue = Keys.Enter And cboCategory.DropDownStyle = ComboBoxStyle.DropDown Then
            LoadDropDown(False)
            cboCategory.DropDownStyle = ComboBoxStyle.DropDownList
        End If
    End Sub

    Private Sub cboCategory_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboCategory.SelectedIndexChanged
        ' Without this guard, setting SelectedItem inside LoadDropDown during Save_Load would call
        ' LoadDropDown again.
        If Not m_Loading Then
            LoadDropDown(True)
        End If
    End Sub

    Private Sub Save_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        If m_Mode = "SAVE" Then
            cmdSave.Text = "Save"
            cmdNew.Visible = True
            Me.Text = "Save As"
        Else
            cmdSave.Text = "Open"
            cmdNew.Visible = (False)
            Me.Text = "Open"
            cboCategory.Focus()
        End If
        ' A width of -2 sizes the name column to fit its header, and the TemplateID column is
        ' given a width of 0 so it is hidden.
        LVCategoryItems.Columns.Add("Template Name", -2, HorizontalAlignment.Left)
        LVCategoryItems.Columns.Add("TemplateID", 0, HorizontalAlignment.Left)
        LoadDropDown(False)
        m_Loading = False
    End Sub

    ''' <summary>
    ''' Clicking a new column sorts it ascending; clicking the same column again flips between
    ''' ascending and descending.
    ''' </summary>
    Private Sub LVCategoryItems_ColumnClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles LVCategoryItems.ColumnClick
        ' See whether this is a new column.
        If (e.Column <> sortColumn) Then
            ' Use a new sort column.
            sortColumn = e.Column
            ' Display in ascending order.
            LVCategoryItems.Sorting = SortOrder.Ascending
        Else
            ' Already sorting on this column.
            ' Reverse the current sort direction.
            If (LVCategoryItems.Sorting = SortOrder.Ascending) Then
                LVCategoryItems.Sorting = SortOrder.Descending
            Else
                LVCategoryItems.Sorting = SortOrder.Ascending
            End If
        End If
        ' Sort and display the result.
        LVCategoryItems.Sort()
        LVCategoryItems.ListViewItemSorter = New ListViewItemComparer(e.Column, LVCategoryItems.Sorting)
    End Sub

    Private Sub LVCategoryItems_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LVCategoryItems.SelectedIndexChanged
        If LVCategoryItems.SelectedItems.Count = 0 Then
            txtName.Text = ""
        Else
            txtName.Text = LVCategoryItems.SelectedItems(0).Text
        End If
    End Sub

    Private Sub cmdNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNew.Click
        ' Makes the combo editable and puts a prompt in it; the new category only takes effect
        ' when Enter is pressed in cboCategory_KeyDown.
        cboCategory.DropDownStyle = ComboBoxStyle.DropDown
        cboCategory.Text = "<enter your new category then press enter>"
        cboCategory.Focus()
    End Sub

    Private Sub cmdSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSave.Click
        ' Are we saving or are we opening?
        If (m_Mode = "SAVE") Then
            ' Every failed check appends a line to errMsg, so a single message box lists all the
            ' problems at once.
            Dim errMsg As String = ""
            ' Make sure a valid category is selected.
            If (cboCategory.Text & "" = "") Then
                errMsg = "  - Select a Category for this template" & vbCrLf
            ElseIf (cboCategory.Text = "<All>") Then
                errMsg = "  - You cannot use the Category <All> to save templates."
                errMsg += vbCrLf & "    Please select a valid Category to save this template"
            End If
            ' Make sure a name is entered.
            If (txtName.Text & "" = "") Then
                errMsg += "  - Enter a name for this template" & vbCrLf
            End If
            ' If there's an error message, display it and return.
            If (errMsg <> "") Then
                MsgBox("You must complete the following to save the template:" & vbCrLf & errMsg, MsgBoxStyle.Information, "Save Template")
                Return
            End If
            ' A changed category or name means a new template, so m_TempID is set to 0. For
            ' example, template 42 saved again as "Welcome2" instead of "Welcome" reaches the
            ' caller with TemplateID 0.
            Dim New_Item As Boolean = False
            If cboCategory.Text <> m_SaveAsCategory Then
                m_SaveAsCategory = cboCategory.Text
                New_Item = True
            End If
            If txtName.Text <> m_SaveAsName Then
                m_SaveAsName = txtName.Text
                New_Item = True
            End If
            If New_Item Then m_TempID = 0
            Me.DialogResult = DialogResult.OK
        Else
            ' Make sure a template is selected from the list.
            If (LVCategoryItems.SelectedItems.Count = 0) Then
                MsgBox("Please select a template from the list to open.", MsgBoxStyle.Information, "Open Template")
                Return
            End If
            ' Now set the selected templateid.
            m_TempID = LVCategoryItems.SelectedItems(0).SubItems(1).Text
            Me.DialogResult = DialogResult.OK
        End If
    End Sub
#End Region
End Class
