' Stand-in for the Infragistics UltraGrid control (Infragistics.Win.UltraWinGrid.UltraGrid), which no
' package registry serves. It is not the vendor's code: it is a Windows Forms DataGridView with the
' members the framework's forms call. It binds a DataTable, a DataView or an UltraDataSource;
' DisplayLayout.Bands(0).Columns(key) reach the column settings; Rows, Selected.Rows and ActiveRow
' give UltraGridRow views of the DataGridView rows; AfterSelectChange follows the selection and
' DoubleClickRow a double click on a row.

Imports Infragistics.Win.UltraWinDataSource

Namespace UltraWinGrid

    Public Class UltraGrid
        Inherits DataGridView

        Private ReadOnly m_layout As UltraGridLayout
        Private ReadOnly m_rows As RowsCollection
        Private ReadOnly m_selected As SelectedItems
        Private m_boundSource As UltraDataSource

        ''' <summary>Raised when the selected rows change.</summary>
        Public Event AfterSelectChange(ByVal sender As Object, ByVal e As AfterSelectChangeEventArgs)
        ''' <summary>Raised when the user double-clicks a row.</summary>
        Public Event DoubleClickRow(ByVal sender As Object, ByVal e As DoubleClickRowEventArgs)

        Public Sub New()
            AllowUserToAddRows = False
            AllowUserToDeleteRows = False
            BackgroundColor = SystemColors.Window
            ' The grid keeps its own binding position, so it binds even before it is on a form.
            BindingContext = New BindingContext()
            m_layout = New UltraGridLayout(Me)
            m_rows = New RowsCollection(Me, Me)
            m_selected = New SelectedItems(Me)
        End Sub

        Public ReadOnly Property DisplayLayout() As UltraGridLayout
            Get
                Return m_layout
            End Get
        End Property

        ''' <summary>The data rows, in the order shown.</summary>
        Public Shadows ReadOnly Property Rows() As RowsCollection
            Get
                Return m_rows
            End Get
        End Property

        ''' <summary>What is selected: Selected.Rows.</summary>
        Public ReadOnly Property Selected() As SelectedItems
            Get
                Return m_selected
            End Get
        End Property

        ''' <summary>The current row, or Nothing.</summary>
        Public ReadOnly Property ActiveRow() As UltraGridRow
            Get
                If CurrentRow Is Nothing OrElse CurrentRow.IsNewRow Then Return Nothing
                Return New UltraGridRow(Me, CurrentRow)
            End Get
        End Property

        ''' <summary>Applies the layout to the bound data again.</summary>
        Public Sub DataBind()
            m_layout.ApplyAll()
            m_layout.ReapplySort()
        End Sub

        Protected Overrides Sub OnDataSourceChanged(ByVal e As EventArgs)
            If m_boundSource IsNot Nothing Then RemoveHandler m_boundSource.SchemaChanged, AddressOf OnSchemaChanged
            m_boundSource = TryCast(DataSource, UltraDataSource)
            If m_boundSource IsNot Nothing Then AddHandler m_boundSource.SchemaChanged, AddressOf OnSchemaChanged
            MyBase.OnDataSourceChanged(e)
            m_layout.ApplyAll()
            m_layout.ReapplySort()
        End Sub

        ' Columns added to a bound UltraDataSource show after a new binding.
        Private Sub OnSchemaChanged(ByVal sender As Object, ByVal e As EventArgs)
            Dim source As Object = DataSource
            DataSource = Nothing
            DataSource = source
        End Sub

        Protected Overrides Sub OnSelectionChanged(ByVal e As EventArgs)
            MyBase.OnSelectionChanged(e)
            RaiseEvent AfterSelectChange(Me, New AfterSelectChangeEventArgs(GetType(UltraGridRow)))
        End Sub

        Protected Overrides Sub OnCellDoubleClick(ByVal e As DataGridViewCellEventArgs)
            MyBase.OnCellDoubleClick(e)
            If e.RowIndex >= 0 AndAlso e.RowIndex < MyBase.Rows.Count Then
                RaiseEvent DoubleClickRow(Me, New DoubleClickRowEventArgs(New UltraGridRow(Me, MyBase.Rows(e.RowIndex))))
            End If
        End Sub

        Protected Overrides Sub OnDataError(ByVal displayErrorDialogIfNoHandler As Boolean, ByVal e As DataGridViewDataErrorEventArgs)
            MyBase.OnDataError(False, e)
        End Sub
    End Class

    ''' <summary>The selection of an UltraGrid.</summary>
    Public Class SelectedItems
        Private ReadOnly m_rows As SelectedRowsCollection

        Friend Sub New(ByVal grid As UltraGrid)
            m_rows = New SelectedRowsCollection(grid)
        End Sub

        Public ReadOnly Property Rows() As SelectedRowsCollection
            Get
                Return m_rows
            End Get
        End Property
    End Class

    ''' <summary>The selected rows of an UltraGrid, top to bottom.</summary>
    Public Class SelectedRowsCollection
        Implements IEnumerable

        Private ReadOnly m_grid As UltraGrid

        Friend Sub New(ByVal grid As UltraGrid)
            m_grid = grid
        End Sub

        Private Function Current() As List(Of UltraGridRow)
            Dim rows As New List(Of DataGridViewRow)
            For Each r As DataGridViewRow In m_grid.SelectedRows
                If Not r.IsNewRow Then rows.Add(r)
            Next
            rows.Sort(Function(a, b) a.Index.CompareTo(b.Index))
            Return rows.ConvertAll(Function(r) New UltraGridRow(m_grid, r))
        End Function

        Public ReadOnly Property Count() As Integer
            Get
                Return Current().Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal index As Integer) As UltraGridRow
            Get
                Return Current()(index)
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Current().GetEnumerator()
        End Function
    End Class

    ''' <summary>The data rows of a grid or combo, in the order shown.</summary>
    Public Class RowsCollection
        Implements IEnumerable

        Private ReadOnly m_owner As Control
        Private ReadOnly m_grid As DataGridView

        Friend Sub New(ByVal owner As Control, ByVal grid As DataGridView)
            m_owner = owner
            m_grid = grid
        End Sub

        Public ReadOnly Property Count() As Integer
            Get
                Return m_grid.Rows.Count - If(m_grid.AllowUserToAddRows, 1, 0)
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal index As Integer) As UltraGridRow
            Get
                If index < 0 OrElse index >= Count Then
                    Throw New ArgumentOutOfRangeException("index", index, "No such row.")
                End If
                Return New UltraGridRow(m_owner, m_grid.Rows(index))
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Dim list As New List(Of UltraGridRow)
            For i As Integer = 0 To Count - 1
                list.Add(Item(i))
            Next
            Return list.GetEnumerator()
        End Function
    End Class

    ''' <summary>One data row of a grid or combo.</summary>
    Public Class UltraGridRow
        Private ReadOnly m_owner As Control
        Private ReadOnly m_row As DataGridViewRow

        Friend Sub New(ByVal owner As Control, ByVal row As DataGridViewRow)
            m_owner = owner
            m_row = row
        End Sub

        Public ReadOnly Property Index() As Integer
            Get
                Return m_row.Index
            End Get
        End Property

        Public ReadOnly Property Cells() As CellsCollection
            Get
                Return New CellsCollection(m_row)
            End Get
        End Property

        ''' <summary>
        ''' Whether the row is selected. On a combo, selecting a row makes it the combo's value and
        ''' raises RowSelected.
        ''' </summary>
        Public Property Selected() As Boolean
            Get
                Dim combo As UltraCombo = TryCast(m_owner, UltraCombo)
                If combo IsNot Nothing Then Return combo.IsSelectedRow(m_row)
                Return m_row.Selected
            End Get
            Set(ByVal value As Boolean)
                Dim combo As UltraCombo = TryCast(m_owner, UltraCombo)
                If combo IsNot Nothing Then
                    combo.SelectRowFromList(m_row, value)
                Else
                    If value AndAlso Not m_row.DataGridView.MultiSelect Then m_row.DataGridView.ClearSelection()
                    m_row.Selected = value
                End If
            End Set
        End Property
    End Class

    ''' <summary>The cells of a row, by column key.</summary>
    Public Class CellsCollection
        Private ReadOnly m_row As DataGridViewRow

        Friend Sub New(ByVal row As DataGridViewRow)
            m_row = row
        End Sub

        Default Public ReadOnly Property Item(ByVal key As String) As UltraGridCell
            Get
                For Each column As DataGridViewColumn In m_row.DataGridView.Columns
                    If String.Equals(UltraGridLayout.ColumnKey(column), key, StringComparison.OrdinalIgnoreCase) Then
                        Return New UltraGridCell(m_row.Cells(column.Index))
                    End If
                Next
                Throw New ArgumentException("The row has no column with key '" & key & "'.", "key")
            End Get
        End Property
    End Class

    ''' <summary>One cell: its value, and its text as the column's format shows it.</summary>
    Public Class UltraGridCell
        Private ReadOnly m_cell As DataGridViewCell

        Friend Sub New(ByVal cell As DataGridViewCell)
            m_cell = cell
        End Sub

        Public Property Value() As Object
            Get
                Return m_cell.Value
            End Get
            Set(ByVal value As Object)
                m_cell.Value = value
            End Set
        End Property

        Public ReadOnly Property Text() As String
            Get
                Dim value As Object = m_cell.Value
                If value Is Nothing OrElse Convert.IsDBNull(value) Then Return ""
                Dim format As String = m_cell.OwningColumn.DefaultCellStyle.Format
                If Not String.IsNullOrEmpty(format) AndAlso TypeOf value Is IFormattable Then
                    Return DirectCast(value, IFormattable).ToString(format, Nothing)
                End If
                Return value.ToString()
            End Get
        End Property
    End Class

    Public Class AfterSelectChangeEventArgs
        Inherits EventArgs

        Private ReadOnly m_type As Type

        Public Sub New(ByVal type As Type)
            m_type = type
        End Sub

        ''' <summary>The kind of item whose selection changed (UltraGridRow).</summary>
        Public ReadOnly Property Type() As Type
            Get
                Return m_type
            End Get
        End Property
    End Class

    Public Class DoubleClickRowEventArgs
        Inherits EventArgs

        Private ReadOnly m_row As UltraGridRow

        Public Sub New(ByVal row As UltraGridRow)
            m_row = row
        End Sub

        Public ReadOnly Property Row() As UltraGridRow
            Get
                Return m_row
            End Get
        End Property
    End Class

    Public Class RowSelectedEventArgs
        Inherits EventArgs

        Private ReadOnly m_row As UltraGridRow

        Public Sub New(ByVal row As UltraGridRow)
            m_row = row
        End Sub

        ''' <summary>The row now selected, or Nothing when the selection was cleared.</summary>
        Public ReadOnly Property Row() As UltraGridRow
            Get
                Return m_row
            End Get
        End Property
    End Class

End Namespace
