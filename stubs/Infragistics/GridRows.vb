' Stand-in for the grid suite's rows, cells and event arguments (namespace
' Infragistics.Win.UltraWinGrid). A row or cell wraps the DataGridView row or cell under it, so values
' read and written go straight to the bound table.

Namespace Infragistics.Win.UltraWinGrid

    ''' <summary>The grid's data rows (the DataGridView's new-row line is not one of them).</summary>
    Public Class RowsCollection
        Implements IEnumerable(Of UltraGridRow)

        Private ReadOnly m_Grid As UltraGrid

        Friend Sub New(grid As UltraGrid)
            m_Grid = grid
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Dim n As Integer = m_Grid.View.Rows.Count
                If m_Grid.View.AllowUserToAddRows Then n -= 1
                Return Math.Max(n, 0)
            End Get
        End Property

        Default Public ReadOnly Property Item(index As Integer) As UltraGridRow
            Get
                If index < 0 OrElse index >= Count Then Throw New ArgumentOutOfRangeException(NameOf(index))
                Return New UltraGridRow(m_Grid, m_Grid.View.Rows(index))
            End Get
        End Property

        ''' <summary>The band the rows belong to (band 0).</summary>
        Public ReadOnly Property Band As UltraGridBand
            Get
                Return m_Grid.DisplayLayout.Bands(0)
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator(Of UltraGridRow) Implements IEnumerable(Of UltraGridRow).GetEnumerator
            Dim rows As New List(Of UltraGridRow)
            For i As Integer = 0 To Count - 1
                rows.Add(Item(i))
            Next
            Return rows.GetEnumerator
        End Function

        Private Function GetEnumerator1() As Collections.IEnumerator Implements Collections.IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    Public Class UltraGridRow
        Private ReadOnly m_Grid As UltraGrid

        Friend Sub New(grid As UltraGrid, view As DataGridViewRow)
            m_Grid = grid
            Me.View = view
        End Sub

        Friend ReadOnly Property View As DataGridViewRow

        ''' <summary>The row's cell in the column with this key (any case).</summary>
        Public ReadOnly Property Cells(key As String) As UltraGridCell
            Get
                Dim col As UltraGridColumn = m_Grid.DisplayLayout.Bands(0).Columns(key)
                Return New UltraGridCell(m_Grid, Me, col)
            End Get
        End Property

        ''' <summary>The bound item: a DataRowView for a table, DataSet or DataView source.</summary>
        Public ReadOnly Property ListObject As Object
            Get
                Return View.DataBoundItem
            End Get
        End Property

        Public Property Selected As Boolean
            Get
                Return View.Selected
            End Get
            Set(value As Boolean)
                m_Grid.Picked()
                View.Selected = value
            End Set
        End Property

        ''' <summary>True when the bound row was added or changed since its table last accepted changes.</summary>
        Public ReadOnly Property DataChanged As Boolean
            Get
                Dim drv As DataRowView = TryCast(ListObject, DataRowView)
                If drv Is Nothing Then Return False
                Return drv.IsEdit OrElse drv.IsNew OrElse drv.Row.RowState = DataRowState.Added OrElse drv.Row.RowState = DataRowState.Modified
            End Get
        End Property

        ''' <summary>Makes this row the active row (its first visible cell the current cell).</summary>
        Public Sub Activate()
            m_Grid.ActivateRow(Me)
        End Sub

        ''' <summary>Writes the row's pending edit into the bound table.</summary>
        Public Sub Update()
            m_Grid.View.EndEdit()
            Dim drv As DataRowView = TryCast(ListObject, DataRowView)
            If drv IsNot Nothing AndAlso drv.IsEdit Then drv.EndEdit()
        End Sub

        ''' <summary>Drops the row's pending edit.</summary>
        Public Sub CancelUpdate()
            m_Grid.View.CancelEdit()
            Dim drv As DataRowView = TryCast(ListObject, DataRowView)
            If drv IsNot Nothing AndAlso drv.IsEdit Then drv.CancelEdit()
            m_Grid.View.InvalidateRow(View.Index)
        End Sub

        Public Sub Refresh()
            m_Grid.View.InvalidateRow(View.Index)
        End Sub
    End Class

    Public Class UltraGridCell
        Private ReadOnly m_Grid As UltraGrid

        Friend Sub New(grid As UltraGrid, row As UltraGridRow, column As UltraGridColumn)
            m_Grid = grid
            Me.Row = row
            Me.Column = column
        End Sub

        Public ReadOnly Property Row As UltraGridRow
        Public ReadOnly Property Column As UltraGridColumn
        Public Property IgnoreRowColActivation As Boolean

        Private ReadOnly Property View As DataGridViewCell
            Get
                Return Row.View.Cells(Column.View.Index)
            End Get
        End Property

        ''' <summary>The bound value (DBNull.Value for an empty field).</summary>
        Public Property Value As Object
            Get
                Return View.Value
            End Get
            Set(value As Object)
                m_Grid.SetCellValue(View, value)
            End Set
        End Property

        ''' <summary>The value as the cell shows it.</summary>
        Public ReadOnly Property Text As String
            Get
                Dim shown As Object = Nothing
                Try
                    shown = View.FormattedValue
                Catch ex As Exception
                    shown = View.Value
                End Try
                If shown Is Nothing OrElse TypeOf shown Is DBNull Then Return ""
                Return shown.ToString
            End Get
        End Property
    End Class

    Public Class InitializeLayoutEventArgs
        Inherits EventArgs

        Public Sub New(layout As UltraGridLayout)
            Me.Layout = layout
        End Sub

        Public ReadOnly Property Layout As UltraGridLayout
    End Class

    Public Class AfterSelectChangeEventArgs
        Inherits EventArgs
    End Class

    Public Class CellEventArgs
        Inherits EventArgs

        Public Sub New(cell As UltraGridCell)
            Me.Cell = cell
        End Sub

        Public ReadOnly Property Cell As UltraGridCell
    End Class

    Public Class DoubleClickCellEventArgs
        Inherits CellEventArgs

        Public Sub New(cell As UltraGridCell)
            MyBase.New(cell)
        End Sub
    End Class

    Public Class CancelableCellEventArgs
        Inherits CancelEventArgs

        Public Sub New(cell As UltraGridCell)
            Me.Cell = cell
        End Sub

        Public ReadOnly Property Cell As UltraGridCell
    End Class

    Public Class BeforeRowsDeletedEventArgs
        Inherits CancelEventArgs

        Public Sub New(rows As UltraGridRow())
            Me.Rows = rows
        End Sub

        Public ReadOnly Property Rows As UltraGridRow()

        ''' <summary>When left True the grid asks the person before deleting.</summary>
        Public Property DisplayPromptMsg As Boolean = True
    End Class

End Namespace
