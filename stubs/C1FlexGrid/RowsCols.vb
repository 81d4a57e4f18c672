' Stand-in for the ComponentOne C1FlexGrid library: the row and column objects of the grid. It is
' not the vendor's code. A Row or Column is a small view on the DataGridView underneath: row 0 is
' the header row (its cells are the column captions), and data row r is DataGridView row r - 1.

''' <summary>One row of a C1FlexGrid. Index 0 is the header row.</summary>
Public Class Row
    Private ReadOnly m_grid As C1FlexGrid
    ' Nothing for the header row.
    Private ReadOnly m_row As DataGridViewRow

    Friend Sub New(ByVal grid As C1FlexGrid, ByVal row As DataGridViewRow)
        m_grid = grid
        m_row = row
    End Sub

    ''' <summary>Value of the cell in column col; on the header row, that column's caption.</summary>
    Default Public Property Item(ByVal col As Integer) As Object
        Get
            If m_row Is Nothing Then
                Return m_grid.Columns(col).HeaderText
            End If
            Return m_row.Cells(col).Value
        End Get
        Set(ByVal value As Object)
            m_grid.EnsureColumns(col + 1)
            If m_row Is Nothing Then
                m_grid.Columns(col).HeaderText = If(value Is Nothing, "", value.ToString())
            Else
                m_row.Cells(col).Value = value
            End If
        End Set
    End Property

    ''' <summary>Value of the cell in the column named colName.</summary>
    Default Public Property Item(ByVal colName As String) As Object
        Get
            Return Item(m_grid.ColumnIndex(colName))
        End Get
        Set(ByVal value As Object)
            Item(m_grid.ColumnIndex(colName)) = value
        End Set
    End Property

    ''' <summary>Position of the row in the grid, the header row being 0.</summary>
    Public ReadOnly Property Index() As Integer
        Get
            If m_row Is Nothing Then Return 0
            Return m_row.Index + 1
        End Get
    End Property

    Public Property Height() As Integer
        Get
            If m_row Is Nothing Then Return m_grid.ColumnHeadersHeight
            Return m_row.Height
        End Get
        Set(ByVal value As Integer)
            If m_row Is Nothing Then
                m_grid.ColumnHeadersHeight = Math.Max(4, value)
            Else
                m_row.Height = Math.Max(m_row.MinimumHeight, value)
            End If
        End Set
    End Property

    Public Property Selected() As Boolean
        Get
            Return m_row IsNot Nothing AndAlso m_row.Selected
        End Get
        Set(ByVal value As Boolean)
            If m_row IsNot Nothing Then m_row.Selected = value
        End Set
    End Property
End Class

''' <summary>The rows of a C1FlexGrid, header row included.</summary>
Public Class RowCollection
    Implements IEnumerable

    Private ReadOnly m_grid As C1FlexGrid

    Friend Sub New(ByVal grid As C1FlexGrid)
        m_grid = grid
    End Sub

    ''' <summary>
    ''' Number of rows including the header row. Setting it adds empty rows or removes rows from
    ''' the end; 1 leaves only the header.
    ''' </summary>
    Public Property Count() As Integer
        Get
            Return m_grid.BaseRows.Count + 1
        End Get
        Set(ByVal value As Integer)
            Dim target As Integer = Math.Max(0, value - 1)
            Dim rows As DataGridViewRowCollection = m_grid.BaseRows
            If target = 0 AndAlso m_grid.DataSource Is Nothing Then
                rows.Clear()
            End If
            While rows.Count > target
                rows.RemoveAt(rows.Count - 1)
            End While
            If rows.Count < target Then
                m_grid.EnsureColumns(1)
                rows.Add(target - rows.Count)
            End If
        End Set
    End Property

    ''' <summary>Number of fixed rows: the header row.</summary>
    Public ReadOnly Property Fixed() As Integer
        Get
            Return 1
        End Get
    End Property

    ''' <summary>Height of new rows.</summary>
    Public Property DefaultSize() As Integer
        Get
            Return m_grid.RowTemplate.Height
        End Get
        Set(ByVal value As Integer)
            m_grid.RowTemplate.Height = value
        End Set
    End Property

    Default Public ReadOnly Property Item(ByVal index As Integer) As Row
        Get
            If index = 0 Then Return New Row(m_grid, Nothing)
            Return New Row(m_grid, m_grid.BaseRows(index - 1))
        End Get
    End Property

    ''' <summary>Appends an empty data row and returns it.</summary>
    Public Function Add() As Row
        m_grid.EnsureColumns(1)
        Dim i As Integer = m_grid.BaseRows.Add()
        Return New Row(m_grid, m_grid.BaseRows(i))
    End Function

    ''' <summary>Removes count rows starting at grid row start (1 is the first data row).</summary>
    Public Sub RemoveRange(ByVal start As Integer, ByVal count As Integer)
        Dim rows As DataGridViewRowCollection = m_grid.BaseRows
        Dim first As Integer = Math.Max(0, start - 1)
        Dim n As Integer = Math.Min(count, rows.Count - first)
        For i As Integer = 1 To n
            rows.RemoveAt(first)
        Next
    End Sub

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Dim list As New List(Of Row)
        For i As Integer = 0 To Count - 1
            list.Add(Item(i))
        Next
        Return list.GetEnumerator()
    End Function
End Class

''' <summary>One column of a C1FlexGrid.</summary>
Public Class Column
    Private ReadOnly m_grid As C1FlexGrid
    Private ReadOnly m_index As Integer

    Friend Sub New(ByVal grid As C1FlexGrid, ByVal index As Integer)
        m_grid = grid
        m_index = index
    End Sub

    Private ReadOnly Property GridColumn() As DataGridViewColumn
        Get
            Return m_grid.Columns(m_index)
        End Get
    End Property

    Public ReadOnly Property Index() As Integer
        Get
            Return m_index
        End Get
    End Property

    Public Property Name() As String
        Get
            Return GridColumn.Name
        End Get
        Set(ByVal value As String)
            GridColumn.Name = value
        End Set
    End Property

    ''' <summary>Header text, the same as the column's cell on row 0.</summary>
    Public Property Caption() As String
        Get
            Return GridColumn.HeaderText
        End Get
        Set(ByVal value As String)
            GridColumn.HeaderText = value
        End Set
    End Property

    ''' <summary>Type of the values; Boolean makes the column a check box column.</summary>
    Public Property DataType() As Type
        Get
            Return GridColumn.ValueType
        End Get
        Set(ByVal value As Type)
            m_grid.SetColumnType(m_index, value)
        End Set
    End Property

    ''' <summary>Direction used by Sort(SortFlags.UseColSort, ...).</summary>
    Public Property Sort() As SortFlags
        Get
            If TypeOf GridColumn.Tag Is SortFlags Then Return CType(GridColumn.Tag, SortFlags)
            Return SortFlags.None
        End Get
        Set(ByVal value As SortFlags)
            GridColumn.Tag = value
        End Set
    End Property

    Public Property AllowEditing() As Boolean
        Get
            Return Not GridColumn.ReadOnly
        End Get
        Set(ByVal value As Boolean)
            GridColumn.ReadOnly = Not value
        End Set
    End Property

    Public Property AllowResizing() As Boolean
        Get
            Return GridColumn.Resizable <> DataGridViewTriState.False
        End Get
        Set(ByVal value As Boolean)
            GridColumn.Resizable = If(value, DataGridViewTriState.True, DataGridViewTriState.False)
        End Set
    End Property

    Public Property Width() As Integer
        Get
            Return GridColumn.Width
        End Get
        Set(ByVal value As Integer)
            GridColumn.Width = Math.Max(GridColumn.MinimumWidth, value)
        End Set
    End Property

    Public Property Visible() As Boolean
        Get
            Return GridColumn.Visible
        End Get
        Set(ByVal value As Boolean)
            GridColumn.Visible = value
            m_grid.ApplyExtendLastCol()
        End Set
    End Property
End Class

''' <summary>The columns of a C1FlexGrid.</summary>
Public Class ColumnCollection
    Implements IEnumerable

    Private ReadOnly m_grid As C1FlexGrid

    Friend Sub New(ByVal grid As C1FlexGrid)
        m_grid = grid
    End Sub

    ''' <summary>Number of columns; setting it adds empty columns or removes them from the end.</summary>
    Public Property Count() As Integer
        Get
            Return m_grid.Columns.Count
        End Get
        Set(ByVal value As Integer)
            While m_grid.Columns.Count > Math.Max(0, value)
                m_grid.Columns.RemoveAt(m_grid.Columns.Count - 1)
            End While
            m_grid.EnsureColumns(value)
        End Set
    End Property

    Default Public ReadOnly Property Item(ByVal index As Integer) As Column
        Get
            If index < 0 OrElse index >= Count Then
                Throw New ArgumentOutOfRangeException("index", index, "No such column.")
            End If
            Return New Column(m_grid, index)
        End Get
    End Property

    ''' <summary>The column whose Name is name (case ignored).</summary>
    Default Public ReadOnly Property Item(ByVal name As String) As Column
        Get
            Return New Column(m_grid, m_grid.ColumnIndex(name))
        End Get
    End Property

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Dim list As New List(Of Column)
        For i As Integer = 0 To Count - 1
            list.Add(New Column(m_grid, i))
        Next
        Return list.GetEnumerator()
    End Function
End Class
