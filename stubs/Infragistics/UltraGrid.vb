' Stand-in for the grid suite's UltraGrid (namespace Infragistics.Win.UltraWinGrid), built on a
' WinForms DataGridView with a caption line above it. It binds to a DataTable, DataView or DataSet
' (its first table), and raises the grid events the forms handle when a person clicks, double-clicks,
' edits or deletes: AfterSelectChange, DoubleClickCell, ClickCellButton, CellChange,
' BeforeCellActivate, BeforeRowsDeleted; InitializeLayout follows each new binding.

Namespace Infragistics.Win.UltraWinGrid

    Public Class UltraGrid
        Inherits UserControl
        Implements ISupportInitialize

        Private WithEvents m_View As New DataGridView
        Private ReadOnly m_Caption As New Label
        Private m_DataSource As Object
        Private m_Quiet As Integer              ' > 0 while the grid itself changes rows or values
        Private m_Fresh As Boolean              ' True from a binding until a person or the code picks a row
        Private m_Selection As String = ""      ' the active and selected rows last reported
        Private m_LastDown As Point             ' where the mouse last went down
        Private m_Refused As DataGridViewCell   ' the cell whose activation a handler cancelled

        Public Event InitializeLayout(sender As Object, e As InitializeLayoutEventArgs)
        Public Event AfterSelectChange(sender As Object, e As AfterSelectChangeEventArgs)
        Public Event DoubleClickCell(sender As Object, e As DoubleClickCellEventArgs)
        Public Event ClickCellButton(sender As Object, e As CellEventArgs)
        Public Event CellChange(sender As Object, e As CellEventArgs)
        Public Event BeforeCellActivate(sender As Object, e As CancelableCellEventArgs)
        Public Event BeforeRowsDeleted(sender As Object, e As BeforeRowsDeletedEventArgs)

        Public Sub New()
            DisplayLayout = New UltraGridLayout(Me)
            Rows = New RowsCollection(Me)
            m_View.Dock = DockStyle.Fill
            m_View.AutoGenerateColumns = False
            m_View.AllowUserToAddRows = False
            m_View.AllowUserToDeleteRows = False
            m_View.SelectionMode = DataGridViewSelectionMode.FullRowSelect
            m_Caption.Dock = DockStyle.Top
            m_Caption.Height = 20
            m_Caption.TextAlign = ContentAlignment.MiddleLeft
            Controls.Add(m_View)
            Controls.Add(m_Caption)
        End Sub

        Public ReadOnly Property DisplayLayout As UltraGridLayout
        Public ReadOnly Property Rows As RowsCollection

        Friend ReadOnly Property View As DataGridView
            Get
                Return m_View
            End Get
        End Property

        ''' <summary>The caption shown above the rows.</summary>
        <Browsable(True)>
        Public Overrides Property Text As String
            Get
                Return MyBase.Text
            End Get
            Set(value As String)
                MyBase.Text = value
                m_Caption.Text = value
            End Set
        End Property

        ''' <summary>A DataTable, DataView or DataSet (shown through its first table).</summary>
        Public Property DataSource As Object
            Get
                Return m_DataSource
            End Get
            Set(value As Object)
                m_DataSource = value
                Bind()
            End Set
        End Property

        ''' <summary>The row of the current cell, or Nothing.</summary>
        Public ReadOnly Property ActiveRow As UltraGridRow
            Get
                Dim row As DataGridViewRow = m_View.CurrentRow
                If row Is Nothing OrElse row.IsNewRow Then Return Nothing
                Return New UltraGridRow(Me, row)
            End Get
        End Property

        Private Sub Bind()
            m_Quiet += 1
            Try
                Dim list As Object = m_DataSource
                Dim ds As DataSet = TryCast(list, DataSet)
                If ds IsNot Nothing Then list = If(ds.Tables.Count > 0, ds.Tables(0), Nothing)
                m_View.DataSource = Nothing
                m_View.Columns.Clear()
                If list IsNot Nothing Then AddColumns(list)
                m_View.DataSource = list
                m_Fresh = True
                ' A column whose key was bound before keeps its settings.
                Dim before As UltraGridBand = If(DisplayLayout.Bands.Count > 0, DisplayLayout.Bands(0), Nothing)
                Dim band As UltraGridBand = Nothing
                Dim views As New List(Of DataGridViewColumn)
                For Each view As DataGridViewColumn In m_View.Columns
                    views.Add(view)
                Next
                If list IsNot Nothing Then
                    band = New UltraGridBand
                    For Each view As DataGridViewColumn In views
                        Dim col As UltraGridColumn = If(before Is Nothing, Nothing, before.Columns.FindKey(view.DataPropertyName))
                        If col Is Nothing Then col = New UltraGridColumn(Me, view.DataPropertyName)
                        band.Columns.Add(col)
                    Next
                End If
                DisplayLayout.Bands.Reset(band)
                If band IsNot Nothing Then
                    For i As Integer = 0 To views.Count - 1
                        band.Columns.At(i).Attach(views(i))
                    Next
                End If
                ApplySettings()
                m_View.ClearSelection()
                m_View.CurrentCell = Nothing
                m_Selection = SelectionKey()
            Finally
                m_Quiet -= 1
            End Try
            If m_DataSource IsNot Nothing Then RaiseEvent InitializeLayout(Me, New InitializeLayoutEventArgs(DisplayLayout))
        End Sub

        ' The grid makes the columns itself: Mono's own columns are made anew when the grid first
        ' shows, which would cut them off from the layout.
        Private Sub AddColumns(list As Object)
            For Each prop As PropertyDescriptor In ListBindingHelper.GetListItemProperties(list)
                Dim col As DataGridViewColumn
                If prop.PropertyType Is GetType(Boolean) Then col = New DataGridViewCheckBoxColumn Else col = New DataGridViewTextBoxColumn
                col.Name = prop.Name
                col.DataPropertyName = prop.Name
                col.HeaderText = prop.DisplayName
                col.ValueType = prop.PropertyType
                col.SortMode = DataGridViewColumnSortMode.Automatic
                m_View.Columns.Add(col)
            Next
        End Sub

        ' A new binding starts with no active row, also after the DataGridView binds again on showing.
        Private Sub m_View_DataBindingComplete(sender As Object, e As DataGridViewBindingCompleteEventArgs) Handles m_View.DataBindingComplete
            If m_Fresh Then ClearPick()
        End Sub

        Private Sub ClearPick()
            If Not m_Fresh Then Return
            m_Quiet += 1
            Try
                m_View.ClearSelection()
                m_View.CurrentCell = Nothing
                m_Selection = SelectionKey()
            Catch ex As InvalidOperationException
                ' the DataGridView is still moving its current cell
            Finally
                m_Quiet -= 1
            End Try
        End Sub

        ''' <summary>Puts the layout's edit and row-header settings onto the DataGridView.</summary>
        Friend Sub ApplySettings()
            Dim ov As UltraGridOverride = DisplayLayout.Override
            m_View.RowHeadersVisible = ov.RowSelectors <> DefaultableBoolean.False
            If DisplayLayout.Bands.Count = 0 Then Return
            For Each col As UltraGridColumn In DisplayLayout.Bands(0).Columns
                col.View.ReadOnly = Not CanEdit(col) OrElse TypeOf col.View Is DataGridViewCheckBoxColumn
            Next
        End Sub

        ''' <summary>A person may edit the column's cells: updates allowed, clicks edit, column not disabled.</summary>
        Private Function CanEdit(col As UltraGridColumn) As Boolean
            Dim ov As UltraGridOverride = DisplayLayout.Override
            Return ov.AllowUpdate <> DefaultableBoolean.False AndAlso ov.CellClickAction <> CellClickAction.RowSelect AndAlso
                   col.CellActivation <> Activation.Disabled
        End Function

        ''' <summary>Shows or hides the caption line.</summary>
        Friend Sub ShowCaption(visible As Boolean)
            m_Caption.Visible = visible
        End Sub

        ''' <summary>Swaps a column's DataGridView column for one of another kind, at the same place.</summary>
        Friend Sub ReplaceColumn(column As UltraGridColumn, replacement As DataGridViewColumn)
            m_Quiet += 1
            Try
                Dim index As Integer = column.View.Index
                m_View.Columns.RemoveAt(index)
                m_View.Columns.Insert(index, replacement)
                column.View = replacement
                ApplySettings()
            Finally
                m_Quiet -= 1
            End Try
        End Sub

        ''' <summary>Sets a cell's value from code: no CellChange is raised for it.</summary>
        Friend Sub SetCellValue(cell As DataGridViewCell, value As Object)
            m_Quiet += 1
            Try
                cell.Value = value
            Finally
                m_Quiet -= 1
            End Try
        End Sub

        ''' <summary>The code picks rows from now on: the DataGridView's own pick is no longer undone.</summary>
        Friend Sub Picked()
            m_Fresh = False
        End Sub

        Friend Sub ActivateRow(row As UltraGridRow)
            m_Fresh = False
            For Each cell As DataGridViewCell In row.View.Cells
                If cell.Visible Then
                    m_View.CurrentCell = cell
                    Return
                End If
            Next
        End Sub

        Private Function CellAt(rowIndex As Integer, columnIndex As Integer) As UltraGridCell
            If rowIndex < 0 OrElse columnIndex < 0 OrElse rowIndex >= m_View.Rows.Count Then Return Nothing
            Dim col As UltraGridColumn = DisplayLayout.Bands(0).Columns.Find(m_View.Columns(columnIndex))
            If col Is Nothing Then Return Nothing
            Return New UltraGridCell(Me, New UltraGridRow(Me, m_View.Rows(rowIndex)), col)
        End Function

        ' Raised once per real change of the active or selected rows. Mono clears the selection before
        ' it selects the newly active row; that passing state is skipped.
        Private Sub m_View_SelectionChanged(sender As Object, e As EventArgs) Handles m_View.SelectionChanged
            If m_Fresh AndAlso m_Quiet = 0 Then
                ' The DataGridView picked a row by itself on showing: undo that once it is done.
                If m_View.IsHandleCreated Then m_View.BeginInvoke(New MethodInvoker(AddressOf ClearPick))
                Return
            End If
            If m_View.CurrentRow IsNot Nothing AndAlso m_View.SelectedRows.Count = 0 Then Return
            Dim now As String = SelectionKey()
            If m_Quiet > 0 OrElse now = m_Selection Then Return
            m_Selection = now
            RaiseEvent AfterSelectChange(Me, New AfterSelectChangeEventArgs)
        End Sub

        Private Function SelectionKey() As String
            Dim key As String = If(m_View.CurrentRow Is Nothing, "-", m_View.CurrentRow.Index.ToString) & ":"
            For Each row As DataGridViewRow In m_View.SelectedRows
                key &= row.Index & ","
            Next
            Return key
        End Function

        ' The double-clicked cell is found from where the mouse went down (Mono raises no CellDoubleClick).
        Private Sub m_View_MouseDown(sender As Object, e As MouseEventArgs) Handles m_View.MouseDown
            m_LastDown = e.Location
            m_Fresh = False
        End Sub

        Private Sub m_View_DoubleClick(sender As Object, e As EventArgs) Handles m_View.DoubleClick
            Dim hit As DataGridView.HitTestInfo = m_View.HitTest(m_LastDown.X, m_LastDown.Y)
            If hit.Type <> DataGridViewHitTestType.Cell Then Return
            Dim cell As UltraGridCell = CellAt(hit.RowIndex, hit.ColumnIndex)
            If cell IsNot Nothing Then RaiseEvent DoubleClickCell(Me, New DoubleClickCellEventArgs(cell))
        End Sub

        Private Sub m_View_CellContentClick(sender As Object, e As DataGridViewCellEventArgs) Handles m_View.CellContentClick
            If e.ColumnIndex < 0 OrElse e.RowIndex < 0 Then Return
            Dim column As DataGridViewColumn = m_View.Columns(e.ColumnIndex)
            If TypeOf column Is DataGridViewCheckBoxColumn Then
                Toggle(m_View.Rows(e.RowIndex).Cells(e.ColumnIndex))
            ElseIf TypeOf column Is DataGridViewButtonColumn Then
                Dim cell As UltraGridCell = CellAt(e.RowIndex, e.ColumnIndex)
                If cell IsNot Nothing Then RaiseEvent ClickCellButton(Me, New CellEventArgs(cell))
            End If
        End Sub

        ' Check-box columns are read-only to the DataGridView; a click on an editable box flips the
        ' bound value here (1/0 for a number field), which raises CellChange.
        Private Sub Toggle(cell As DataGridViewCell)
            Dim column As UltraGridColumn = DisplayLayout.Bands(0).Columns.Find(cell.OwningColumn)
            If column Is Nothing OrElse Not CanEdit(column) Then Return
            Dim box As DataGridViewCheckBoxColumn = CType(cell.OwningColumn, DataGridViewCheckBoxColumn)
            Dim wasOn As Boolean = IsChecked(cell.Value)
            cell.Value = If(box.TrueValue Is Nothing, CObj(Not wasOn), If(wasOn, box.FalseValue, box.TrueValue))
        End Sub

        Private Shared Function IsChecked(value As Object) As Boolean
            If value Is Nothing OrElse TypeOf value Is DBNull Then Return False
            If TypeOf value Is Boolean Then Return CBool(value)
            Try
                Return Convert.ToDouble(value) <> 0
            Catch ex As Exception
                Return False
            End Try
        End Function

        ' A check box shows a number field as checked when it is not 0.
        Private Sub m_View_CellFormatting(sender As Object, e As DataGridViewCellFormattingEventArgs) Handles m_View.CellFormatting
            If e.ColumnIndex >= 0 AndAlso TypeOf m_View.Columns(e.ColumnIndex) Is DataGridViewCheckBoxColumn Then
                e.Value = IsChecked(e.Value)
                e.FormattingApplied = True
            End If
        End Sub

        Private Sub m_View_CellEnter(sender As Object, e As DataGridViewCellEventArgs) Handles m_View.CellEnter
            If m_Quiet > 0 Then Return
            Dim cell As UltraGridCell = CellAt(e.RowIndex, e.ColumnIndex)
            If cell Is Nothing Then Return
            Dim args As New CancelableCellEventArgs(cell)
            RaiseEvent BeforeCellActivate(Me, args)
            m_Refused = If(args.Cancel, m_View.Rows(e.RowIndex).Cells(e.ColumnIndex), Nothing)
        End Sub

        Private Sub m_View_CellBeginEdit(sender As Object, e As DataGridViewCellCancelEventArgs) Handles m_View.CellBeginEdit
            If m_Refused IsNot Nothing AndAlso m_Refused.RowIndex = e.RowIndex AndAlso m_Refused.ColumnIndex = e.ColumnIndex Then e.Cancel = True
        End Sub

        ' A drop-down choice is written to the cell at once, so CellChange sees it.
        Private Sub m_View_CurrentCellDirtyStateChanged(sender As Object, e As EventArgs) Handles m_View.CurrentCellDirtyStateChanged
            If Not m_View.IsCurrentCellDirty OrElse m_View.CurrentCell Is Nothing Then Return
            If TypeOf m_View.CurrentCell Is DataGridViewComboBoxCell Then
                m_View.CommitEdit(DataGridViewDataErrorContexts.Commit)
            End If
        End Sub

        Private Sub m_View_CellValueChanged(sender As Object, e As DataGridViewCellEventArgs) Handles m_View.CellValueChanged
            If m_Quiet > 0 Then Return
            Dim cell As UltraGridCell = CellAt(e.RowIndex, e.ColumnIndex)
            If cell Is Nothing Then Return
            m_Quiet += 1
            Try
                RaiseEvent CellChange(Me, New CellEventArgs(cell))
            Finally
                m_Quiet -= 1
            End Try
        End Sub

        ' The Delete key removes the selected rows when the layout allows deleting.
        Private Sub m_View_KeyDown(sender As Object, e As KeyEventArgs) Handles m_View.KeyDown
            m_Fresh = False
            If e.KeyCode <> Keys.Delete OrElse m_View.IsCurrentCellInEditMode Then Return
            If DisplayLayout.Override.AllowDelete <> DefaultableBoolean.True Then Return
            e.Handled = True
            Dim doomed As New List(Of UltraGridRow)
            For Each row As DataGridViewRow In m_View.SelectedRows
                If Not row.IsNewRow Then doomed.Add(New UltraGridRow(Me, row))
            Next
            If doomed.Count = 0 AndAlso ActiveRow IsNot Nothing Then doomed.Add(ActiveRow)
            If doomed.Count = 0 Then Return
            Dim args As New BeforeRowsDeletedEventArgs(doomed.ToArray)
            RaiseEvent BeforeRowsDeleted(Me, args)
            If args.Cancel Then Return
            If args.DisplayPromptMsg AndAlso MessageBox.Show("Delete " & doomed.Count & " row(s)?", "Delete Rows",
                                                             MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then Return
            For Each row As UltraGridRow In doomed
                Dim drv As DataRowView = TryCast(row.ListObject, DataRowView)
                If drv IsNot Nothing Then drv.Delete() Else m_View.Rows.Remove(row.View)
            Next
        End Sub

        ' Values the cells can't show (a drop-down value not in its list) are shown blank, not reported.
        Private Sub m_View_DataError(sender As Object, e As DataGridViewDataErrorEventArgs) Handles m_View.DataError
            e.ThrowException = False
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub

    End Class

End Namespace
