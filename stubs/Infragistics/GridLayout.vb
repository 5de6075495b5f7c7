' Stand-in for the grid suite's layout objects (namespace Infragistics.Win.UltraWinGrid): the grid's
' DisplayLayout with its Override settings, bands, columns and column headers, and their enums.
' Settings that decide what a person may do (hide, caption, width, style, edit, add, delete) act on
' the DataGridView under the grid; look settings are kept and not drawn.

Imports Infragistics.Win

Namespace Infragistics.Win.UltraWinGrid

    ''' <summary>
    ''' Imitates the grid suite's display layout by storing each setting. The ones that govern what
    ''' a person may do (caption, row headers, editing, column visibility, width, header text,
    ''' format and cell kind) are pushed to the underlying DataGridView through the grid's
    ''' ApplySettings, ShowCaption and ReplaceColumn. Each column keeps its own copies of those
    ''' values, so Attach can apply them again when a table is bound anew or a style swaps in a
    ''' different DataGridView column.
    ''' </summary>
    Public Enum AutoFitStyle
        None = 0
        ResizeAllColumns = 1
        ExtendLastColumn = 2
    End Enum

    Public Enum ScrollBounds
        [Default] = 0
        ScrollToFill = 1
    End Enum

    Public Enum ScrollStyle
        [Default] = 0
        Immediate = 1
    End Enum

    Public Enum ViewStyleBand
        [Default] = 0
        OutlookGroupBy = 1
    End Enum

    Public Enum CellClickAction
        [Default] = 0
        RowSelect = 1
        EditAndSelectText = 2
    End Enum

    Public Enum HeaderClickAction
        [Default] = 0
        SortMulti = 1
    End Enum

    Public Enum AllowAddNew
        [Default] = 0
        No = 1
    End Enum

    Public Enum SupportDataErrorInfo
        [Default] = 0
        RowsAndCells = 1
    End Enum

    Public Enum Activation
        AllowEdit = 0
        Disabled = 1
    End Enum

    ''' <summary>How a column's cells show and edit their value. Other numbers are kept and edit as text.</summary>
    Public Enum ColumnStyle
        [Default] = 0
        CheckBox = 1
        Button = 2
        DropDownList = 3
    End Enum

    Public Enum ButtonDisplayStyle
        [Default] = 0
        Always = 1
    End Enum

    ''' <summary>The grid's DisplayLayout.</summary>
    Public Class UltraGridLayout
        Private ReadOnly m_Grid As UltraGrid
        Private m_CaptionVisible As DefaultableBoolean

        Friend Sub New(grid As UltraGrid)
            m_Grid = grid
            Override = New UltraGridOverride(grid)
            Bands = New BandsCollection
        End Sub

        Public ReadOnly Property Override As UltraGridOverride
        Public ReadOnly Property Bands As BandsCollection
        Public ReadOnly Property ValueLists As New ValueListsCollection
        Public ReadOnly Property GroupByBox As New GroupByBox
        ''' <summary>
        ''' The appearances, auto-fit, border, scroll-region, scroll and view-style settings from
        ''' here down are only stored in this stub and nothing reads them. The suite's grid, by
        ''' contrast, paints, sizes, splits and scrolls by them.
        ''' </summary>
        Public Property Appearance As New Appearance
        Public Property CaptionAppearance As New Appearance
        Public Property AutoFitStyle As AutoFitStyle
        Public Property BorderStyle As UIElementBorderStyle
        Public Property MaxColScrollRegions As Integer
        Public Property MaxRowScrollRegions As Integer
        Public Property ScrollBounds As ScrollBounds
        Public Property ScrollStyle As ScrollStyle
        Public Property ViewStyleBand As ViewStyleBand

        ''' <summary>Shows the grid's Text as a caption above the rows unless False.</summary>
        Public Property CaptionVisible As DefaultableBoolean
            Get
                Return m_CaptionVisible
            End Get
            Set(value As DefaultableBoolean)
                m_CaptionVisible = value
                m_Grid.ShowCaption(value <> DefaultableBoolean.False)
            End Set
        End Property
    End Class

    ''' <summary>The box above a grid where columns are dragged to group rows. Never shown here.</summary>
    Public Class GroupByBox
        ''' <summary>
        ''' Nothing is drawn for the group-by box in this stub, so setting Hidden changes nothing on
        ''' screen. In the suite's grid, the box is shown or hidden.
        ''' </summary>
        Public Property Appearance As New Appearance
        Public Property BandLabelAppearance As New Appearance
        Public Property PromptAppearance As New Appearance
        Public Property BorderStyle As UIElementBorderStyle
        Public Property Hidden As Boolean
    End Class

    ''' <summary>What may be done in the grid's cells and rows, and their look.</summary>
    Public Class UltraGridOverride
        Private ReadOnly m_Grid As UltraGrid
        Private m_AllowUpdate As DefaultableBoolean
        Private m_CellClickAction As CellClickAction
        Private m_RowSelectors As DefaultableBoolean

        Friend Sub New(grid As UltraGrid)
            m_Grid = grid
        End Sub

        ''' <summary>The Delete key removes the selected rows only when True.</summary>
        Public Property AllowDelete As DefaultableBoolean

        ''' <summary>No new-row line is ever shown; rows are added to the bound table by the code.</summary>
        Public Property AllowAddNew As AllowAddNew

        ''' <summary>Cells can be edited unless False.</summary>
        Public Property AllowUpdate As DefaultableBoolean
            Get
                Return m_AllowUpdate
            End Get
            Set(value As DefaultableBoolean)
                m_AllowUpdate = value
                m_Grid.ApplySettings()
            End Set
        End Property

        ''' <summary>RowSelect: a click selects the row and never starts an edit.</summary>
        Public Property CellClickAction As CellClickAction
            Get
                Return m_CellClickAction
            End Get
            Set(value As CellClickAction)
                m_CellClickAction = value
                m_Grid.ApplySettings()
            End Set
        End Property

        ''' <summary>The row headers at the left are shown unless False.</summary>
        Public Property RowSelectors As DefaultableBoolean
            Get
                Return m_RowSelectors
            End Get
            Set(value As DefaultableBoolean)
                m_RowSelectors = value
                m_Grid.ApplySettings()
            End Set
        End Property

        ''' <summary>
        ''' These appearance, border, padding, header-click and data-error settings are kept without
        ''' effect in this stub. The suite's grid paints cells, rows and headers with them and sorts
        ''' on header clicks.
        ''' </summary>
        Public Property ActiveCellAppearance As New Appearance
        Public Property ActiveRowAppearance As New Appearance
        Public Property CardAreaAppearance As New Appearance
        Public Property CellAppearance As New Appearance
        Public Property CellButtonAppearance As New Appearance
        Public Property DataErrorRowAppearance As New Appearance
        Public Property GroupByRowAppearance As New Appearance
        Public Property HeaderAppearance As New Appearance
        Public Property RowAlternateAppearance As New Appearance
        Public Property RowAppearance As New Appearance
        Public Property TemplateAddRowAppearance As New Appearance
        Public Property BorderStyleCell As UIElementBorderStyle
        Public Property BorderStyleRow As UIElementBorderStyle
        Public Property CellPadding As Integer
        Public Property HeaderClickAction As HeaderClickAction
        Public Property HeaderStyle As HeaderStyle
        Public Property SupportDataErrorInfo As SupportDataErrorInfo
    End Class

    ''' <summary>The grid's bands; band 0 holds the columns of the bound table.</summary>
    Public Class BandsCollection
        Private ReadOnly m_Bands As New List(Of UltraGridBand)

        Default Public ReadOnly Property Item(index As Integer) As UltraGridBand
            Get
                Return m_Bands(index)
            End Get
        End Property

        Friend ReadOnly Property Count As Integer
            Get
                Return m_Bands.Count
            End Get
        End Property

        Friend Sub Reset(band As UltraGridBand)
            m_Bands.Clear()
            If band IsNot Nothing Then m_Bands.Add(band)
        End Sub
    End Class

    Public Class UltraGridBand
        Public ReadOnly Property Columns As New ColumnsCollection
    End Class

    ''' <summary>A band's columns, found by key in any case, or by position.</summary>
    Public Class ColumnsCollection
        Implements IEnumerable(Of UltraGridColumn)

        Private ReadOnly m_Columns As New List(Of UltraGridColumn)

        Default Public ReadOnly Property Item(key As String) As UltraGridColumn
            Get
                Dim col As UltraGridColumn = FindKey(key)
                If col Is Nothing Then Throw New ArgumentException("No column with key '" & key & "'.")
                Return col
            End Get
        End Property

        Friend ReadOnly Property At(index As Integer) As UltraGridColumn
            Get
                Return m_Columns(index)
            End Get
        End Property

        Friend Sub Add(col As UltraGridColumn)
            m_Columns.Add(col)
        End Sub

        Friend Function FindKey(key As String) As UltraGridColumn
            For Each col As UltraGridColumn In m_Columns
                If String.Equals(col.Key, key, StringComparison.OrdinalIgnoreCase) Then Return col
            Next
            Return Nothing
        End Function

        Friend Function Find(view As DataGridViewColumn) As UltraGridColumn
            For Each col As UltraGridColumn In m_Columns
                If col.View Is view Then Return col
            Next
            Return Nothing
        End Function

        Public Function GetEnumerator() As IEnumerator(Of UltraGridColumn) Implements IEnumerable(Of UltraGridColumn).GetEnumerator
            Return m_Columns.GetEnumerator
        End Function

        Private Function GetEnumerator1() As Collections.IEnumerator Implements Collections.IEnumerable.GetEnumerator
            Return m_Columns.GetEnumerator
        End Function
    End Class

    ''' <summary>One column of the bound table, over one DataGridView column. Its settings are kept, so
    ''' binding a table with the same column again keeps them.</summary>
    Public Class UltraGridColumn
        Private ReadOnly m_Grid As UltraGrid
        Private m_Hidden As Boolean
        Private m_Width As Integer
        Private m_Caption As String
        Private m_Format As String
        Private m_Style As ColumnStyle
        Private m_ValueList As ValueList
        Private m_CellActivation As Activation

        Friend Sub New(grid As UltraGrid, key As String)
            m_Grid = grid
            Me.Key = key
            Header = New ColumnHeader(Me)
        End Sub

        ''' <summary>The DataGridView column that shows this one; a new style swaps it.</summary>
        Friend Property View As DataGridViewColumn

        ''' <summary>Shows the column through a (new) DataGridView column, with the settings made so far.</summary>
        Friend Sub Attach(view As DataGridViewColumn)
            Me.View = view
            view.Visible = Not m_Hidden
            If m_Width > 0 Then view.Width = m_Width
            If m_Caption IsNot Nothing Then view.HeaderText = m_Caption
            If m_Format IsNot Nothing Then view.DefaultCellStyle.Format = m_Format
            If m_Style <> ColumnStyle.Default Then m_Grid.ReplaceColumn(Me, MakeView())
        End Sub

        Public ReadOnly Property Key As String
        Public ReadOnly Property Header As ColumnHeader
        ''' <summary>
        ''' MaskInput, CellButtonAppearance and ButtonDisplayStyle are stored and never applied
        ''' here. In the suite's grid, the mask limits what can be typed into the cell.
        ''' </summary>
        Public Property MaskInput As String
        Public Property CellButtonAppearance As New Appearance
        Public Property ButtonDisplayStyle As ButtonDisplayStyle

        Public Property Hidden As Boolean
            Get
                Return m_Hidden
            End Get
            Set(value As Boolean)
                m_Hidden = value
                View.Visible = Not value
            End Set
        End Property

        Public Property Width As Integer
            Get
                Return View.Width
            End Get
            Set(value As Integer)
                m_Width = value
                View.Width = value
            End Set
        End Property

        ''' <summary>The .NET format string the cells are shown with.</summary>
        Public Property Format As String
            Get
                Return View.DefaultCellStyle.Format
            End Get
            Set(value As String)
                m_Format = value
                View.DefaultCellStyle.Format = value
            End Set
        End Property

        Friend Property Caption As String
            Get
                Return View.HeaderText
            End Get
            Set(value As String)
                m_Caption = value
                View.HeaderText = value
            End Set
        End Property

        ''' <summary>Disabled: the cells of this column can't be edited.</summary>
        Public Property CellActivation As Activation
            Get
                Return m_CellActivation
            End Get
            Set(value As Activation)
                m_CellActivation = value
                m_Grid.ApplySettings()
            End Set
        End Property

        Public Property Style As ColumnStyle
            Get
                Return m_Style
            End Get
            Set(value As ColumnStyle)
                m_Style = value
                m_Grid.ReplaceColumn(Me, MakeView())
            End Set
        End Property

        Public Property ValueList As ValueList
            Get
                Return m_ValueList
            End Get
            Set(value As ValueList)
                m_ValueList = value
                If m_Style = ColumnStyle.DropDownList Then m_Grid.ReplaceColumn(Me, MakeView())
            End Set
        End Property

        Public Overrides Function ToString() As String
            Return Key
        End Function

        ''' <summary>A DataGridView column of the kind the style asks for, bound to the same field.</summary>
        Private Function MakeView() As DataGridViewColumn
            Dim col As DataGridViewColumn
            Select Case m_Style
                Case ColumnStyle.CheckBox
                    Dim check As New DataGridViewCheckBoxColumn
                    If View.ValueType IsNot Nothing AndAlso View.ValueType IsNot GetType(Boolean) Then
                        check.TrueValue = ToType(1, View.ValueType)
                        check.FalseValue = ToType(0, View.ValueType)
                    End If
                    col = check
                Case ColumnStyle.Button
                    col = New DataGridViewButtonColumn
                Case ColumnStyle.DropDownList
                    Dim combo As New DataGridViewComboBoxColumn
                    If m_ValueList IsNot Nothing Then
                        For Each item As ValueListItem In m_ValueList.ValueListItems
                            combo.Items.Add(ToType(item.DataValue, View.ValueType))
                        Next
                    End If
                    col = combo
                Case Else
                    col = New DataGridViewTextBoxColumn
            End Select
            col.Name = View.Name
            col.DataPropertyName = View.DataPropertyName
            col.ValueType = View.ValueType
            col.HeaderText = View.HeaderText
            col.Width = View.Width
            col.Visible = View.Visible
            col.SortMode = View.SortMode
            col.DefaultCellStyle = View.DefaultCellStyle
            Return col
        End Function

        Private Shared Function ToType(value As Object, type As Type) As Object
            If type Is Nothing OrElse value Is Nothing Then Return value
            Try
                Return Convert.ChangeType(value, type)
            Catch ex As Exception
                Return value
            End Try
        End Function
    End Class

    Public Class ColumnHeader
        Private ReadOnly m_Column As UltraGridColumn

        Friend Sub New(column As UltraGridColumn)
            m_Column = column
        End Sub

        Public Property Appearance As New Appearance
        ''' <summary>
        ''' Fixed is stored without effect in this stub. In the suite's grid, it keeps the column in
        ''' view while the others scroll sideways.
        ''' </summary>
        Public Property Fixed As Boolean

        Public Property Caption As String
            Get
                Return m_Column.Caption
            End Get
            Set(value As String)
                m_Column.Caption = value
            End Set
        End Property
    End Class

End Namespace
