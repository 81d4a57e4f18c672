' Stand-in for the ComponentOne C1FlexGrid control (C1.Win.C1FlexGrid.C1FlexGrid), which no package
' registry serves. It is not the vendor's code: it is a Windows Forms DataGridView that keeps the
' flex grid's addressing, with only the members the framework's forms call.
'   - Row 0 is the fixed header row: Rows(0)(c) is the caption of column c, and data row r of the
'     grid is DataGridView row r - 1. Rows.Count counts the header row.
'   - Column c is DataGridView column c. An unbound grid starts with 10 empty columns.
'   - Bound to a DataSource, the columns are those of the data, in their order.
'   - Sort from code reorders the rows and raises no event; a click on a column header sorts that
'     column and raises AfterSort.
'   - ColumnInfo takes a simple column list of this stand-in's own format (see ColumnInfo).

Imports System.ComponentModel

Public Class C1FlexGrid
    Inherits DataGridView

    Private Const DefaultColumnCount As Integer = 10

    Private ReadOnly m_rows As RowCollection
    Private ReadOnly m_cols As ColumnCollection
    Private m_selectionMode As SelectionModeEnum = SelectionModeEnum.Default
    Private m_allowDragging As AllowDraggingEnum = AllowDraggingEnum.Columns
    Private m_allowResizing As AllowResizingEnum = AllowResizingEnum.Columns
    Private m_extendLastCol As Boolean
    Private m_redraw As Boolean = True
    Private m_mouseRow As Integer = -1
    Private m_mouseCol As Integer = -1
    Private m_dragFrom As Integer = -1
    Private m_searchText As String = ""
    Private m_searchTime As DateTime

    ''' <summary>Raised after the user edits a cell, or ticks a check box.</summary>
    Public Event AfterEdit(ByVal sender As Object, ByVal e As RowColEventArgs)
    ''' <summary>Raised after the user drags a row to a new place; e.Row is its new index.</summary>
    Public Event AfterDragRow(ByVal sender As Object, ByVal e As RowColEventArgs)
    ''' <summary>Raised after the user sorts a column by clicking its header.</summary>
    Public Event AfterSort(ByVal sender As Object, ByVal e As SortColEventArgs)

    Public Sub New()
        m_rows = New RowCollection(Me)
        m_cols = New ColumnCollection(Me)
        AllowUserToAddRows = False
        AllowUserToDeleteRows = False
        AllowUserToResizeRows = False
        RowHeadersVisible = False
        BackgroundColor = SystemColors.Window
        ' The grid keeps its own binding position, so it binds even before it is on a form.
        BindingContext = New BindingContext()
        EnsureColumns(DefaultColumnCount)
    End Sub

#Region "Rows, columns and cells"

    ''' <summary>The rows, header row included.</summary>
    Public Shadows ReadOnly Property Rows() As RowCollection
        Get
            Return m_rows
        End Get
    End Property

    Public ReadOnly Property Cols() As ColumnCollection
        Get
            Return m_cols
        End Get
    End Property

    Friend ReadOnly Property BaseRows() As DataGridViewRowCollection
        Get
            Return MyBase.Rows
        End Get
    End Property

    ''' <summary>Value of a cell; row 0 is the header row.</summary>
    Default Public Shadows Property Item(ByVal row As Integer, ByVal col As Integer) As Object
        Get
            Return m_rows(row)(col)
        End Get
        Set(ByVal value As Object)
            m_rows(row)(col) = value
        End Set
    End Property

    ''' <summary>Value of the cell of a row in the column named colName.</summary>
    Default Public Shadows Property Item(ByVal row As Integer, ByVal colName As String) As Object
        Get
            Return m_rows(row)(colName)
        End Get
        Set(ByVal value As Object)
            m_rows(row)(colName) = value
        End Set
    End Property

    ''' <summary>Appends a data row holding items, one per column; adds columns if needed.</summary>
    Public Sub AddItem(ByVal items() As Object)
        EnsureColumns(Math.Max(1, items.Length))
        MyBase.Rows.Add(items)
    End Sub

    ''' <summary>Removes grid row index (1 is the first data row).</summary>
    Public Sub RemoveItem(ByVal index As Integer)
        MyBase.Rows.RemoveAt(index - 1)
    End Sub

    ''' <summary>Shows image at the left of a cell, before its text.</summary>
    Public Sub SetCellImage(ByVal row As Integer, ByVal col As Integer, ByVal image As Image)
        Dim cell As DataGridViewCell = MyBase.Rows(row - 1).Cells(col)
        cell.Tag = image
        InvalidateCell(cell)
    End Sub

    ''' <summary>Checked or Unchecked for a Boolean cell, None for any other cell and the header.</summary>
    Public Function GetCellCheck(ByVal row As Integer, ByVal col As Integer) As CheckEnum
        If row < 1 Then Return CheckEnum.None
        Dim cell As DataGridViewCell = MyBase.Rows(row - 1).Cells(col)
        If TypeOf cell.Value Is Boolean Then
            Return If(CBool(cell.Value), CheckEnum.Checked, CheckEnum.Unchecked)
        End If
        If TypeOf cell Is DataGridViewCheckBoxCell Then Return CheckEnum.Unchecked
        Return CheckEnum.None
    End Function

    ''' <summary>The current row (1 for the first data row), or -1 when there is none.</summary>
    Public ReadOnly Property Row() As Integer
        Get
            If CurrentCellAddress.Y < 0 Then Return -1
            Return CurrentCellAddress.Y + 1
        End Get
    End Property

    ''' <summary>Row under the mouse (0 on the header), or -1.</summary>
    Public ReadOnly Property MouseRow() As Integer
        Get
            Return m_mouseRow
        End Get
    End Property

    ''' <summary>Column under the mouse, or -1.</summary>
    Public ReadOnly Property MouseCol() As Integer
        Get
            Return m_mouseCol
        End Get
    End Property

    ''' <summary>Binds the grid; its columns become those of the data, in their order.</summary>
    Public Shadows Property DataSource() As Object
        Get
            Return MyBase.DataSource
        End Get
        Set(ByVal value As Object)
            If MyBase.DataSource Is Nothing Then
                MyBase.Rows.Clear()
                MyBase.Columns.Clear()
            End If
            MyBase.DataSource = value
            If MyBase.Rows.Count > 0 AndAlso CurrentCell Is Nothing Then
                CurrentCell = FirstVisibleCell(MyBase.Rows(0))
            End If
            ApplyExtendLastCol()
        End Set
    End Property

    ''' <summary>
    ''' Sorts the rows by column col, ascending or descending, or in the direction of each column's
    ''' own Sort with SortFlags.UseColSort. Rows that compare equal keep their order.
    ''' </summary>
    Public Overloads Sub Sort(ByVal flags As SortFlags, ByVal col As Integer)
        If (flags And SortFlags.UseColSort) <> 0 Then
            flags = m_cols(col).Sort
        End If
        SortColumn(col, (flags And SortFlags.Descending) <> 0)
    End Sub

    ''' <summary>Sizes columns c1 to c2 to their contents, plus extra pixels.</summary>
    Public Sub AutoSizeCols(ByVal c1 As Integer, ByVal c2 As Integer, ByVal extra As Integer)
        For c As Integer = Math.Max(0, c1) To Math.Min(c2, Columns.Count - 1)
            Dim column As DataGridViewColumn = Columns(c)
            If column.Visible AndAlso column.InheritedAutoSizeMode <> DataGridViewAutoSizeColumnMode.Fill Then
                AutoResizeColumn(c, DataGridViewAutoSizeColumnMode.AllCells)
                column.Width += extra
            End If
        Next
    End Sub

#End Region

#Region "Behaviour and look"

    ''' <summary>False makes every cell read-only.</summary>
    Public Property AllowEditing() As Boolean
        Get
            Return Not [ReadOnly]
        End Get
        Set(ByVal value As Boolean)
            [ReadOnly] = Not value
        End Set
    End Property

    ''' <summary>Rows lets the user drag a data row to another place (unbound grids).</summary>
    Public Property AllowDragging() As AllowDraggingEnum
        Get
            Return m_allowDragging
        End Get
        Set(ByVal value As AllowDraggingEnum)
            m_allowDragging = value
            AllowUserToOrderColumns = (value And AllowDraggingEnum.Columns) <> 0
        End Set
    End Property

    Public Property AllowMerging() As AllowMergingEnum

    Public Property AllowResizing() As AllowResizingEnum
        Get
            Return m_allowResizing
        End Get
        Set(ByVal value As AllowResizingEnum)
            m_allowResizing = value
            AllowUserToResizeColumns = (value And AllowResizingEnum.Columns) <> 0
            AllowUserToResizeRows = (value And AllowResizingEnum.Rows) <> 0
        End Set
    End Property

    Public Property AutoResize() As Boolean

    ''' <summary>Typing moves to the first row whose cell in the current column starts with the text.</summary>
    Public Property AutoSearch() As AutoSearchEnum

    ''' <summary>The last visible column fills the rest of the grid's width.</summary>
    Public Property ExtendLastCol() As Boolean
        Get
            Return m_extendLastCol
        End Get
        Set(ByVal value As Boolean)
            m_extendLastCol = value
            ApplyExtendLastCol()
        End Set
    End Property

    Public Property FocusRect() As FocusRectEnum

    Public Property KeyActionEnter() As KeyActionEnum

    ''' <summary>Row selects one whole row, ListBox any set of whole rows.</summary>
    Public Shadows Property SelectionMode() As SelectionModeEnum
        Get
            Return m_selectionMode
        End Get
        Set(ByVal value As SelectionModeEnum)
            m_selectionMode = value
            Select Case value
                Case SelectionModeEnum.Row
                    MyBase.SelectionMode = DataGridViewSelectionMode.FullRowSelect
                    MultiSelect = False
                Case SelectionModeEnum.ListBox
                    MyBase.SelectionMode = DataGridViewSelectionMode.FullRowSelect
                    MultiSelect = True
                Case Else
                    MyBase.SelectionMode = DataGridViewSelectionMode.CellSelect
                    MultiSelect = False
            End Select
        End Set
    End Property

    ''' <summary>False while the caller makes many changes; True repaints.</summary>
    Public Property Redraw() As Boolean
        Get
            Return m_redraw
        End Get
        Set(ByVal value As Boolean)
            m_redraw = value
            If value Then Invalidate()
        End Set
    End Property

    ''' <summary>Cell styles in the vendor's text form; stored only.</summary>
    Public Property StyleInfo() As String

    Public Property VisualStyle() As VisualStyle

    ''' <summary>
    ''' The columns, as entries separated by "|", each "Name,Caption,Type,Width" with the last three
    ''' optional; Type is Boolean, String, Integer, Long, Double, Decimal or DateTime (a Boolean
    ''' column shows check boxes). For example "Update,,Boolean,50|Package|Object|Reason".
    ''' Setting it replaces the columns of an unbound grid.
    ''' </summary>
    Public Property ColumnInfo() As String
        Get
            Dim parts As New List(Of String)
            For Each column As DataGridViewColumn In Columns
                Dim typeName As String = If(column.ValueType Is Nothing, "", column.ValueType.Name)
                parts.Add(column.Name & "," & column.HeaderText & "," & typeName & "," & column.Width.ToString())
            Next
            Return String.Join("|", parts.ToArray())
        End Get
        Set(ByVal value As String)
            If MyBase.DataSource IsNot Nothing Then Exit Property
            MyBase.Rows.Clear()
            MyBase.Columns.Clear()
            If String.IsNullOrEmpty(value) Then Exit Property
            Dim entries() As String = value.Split("|"c)
            EnsureColumns(entries.Length)
            For i As Integer = 0 To entries.Length - 1
                Dim fields() As String = entries(i).Split(","c)
                Columns(i).Name = fields(0).Trim()
                Columns(i).HeaderText = If(fields.Length > 1 AndAlso fields(1).Length > 0, fields(1), fields(0).Trim())
                If fields.Length > 2 AndAlso fields(2).Trim().Length > 0 Then
                    SetColumnType(i, TypeFromName(fields(2).Trim()))
                End If
                If fields.Length > 3 AndAlso IsNumeric(fields(3)) Then
                    Columns(i).Width = CInt(fields(3))
                End If
            Next
            ApplyExtendLastCol()
        End Set
    End Property

#End Region

#Region "Helpers for the row and column objects"

    Private Shared Function TypeFromName(ByVal name As String) As Type
        Select Case name.ToLowerInvariant()
            Case "integer", "int32"
                Return GetType(Integer)
            Case "long", "int64"
                Return GetType(Long)
            Case Else
                Return Type.GetType("System." & name, False, True)
        End Select
    End Function

    ''' <summary>Adds empty columns until the grid has count of them (unbound grids).</summary>
    Friend Sub EnsureColumns(ByVal count As Integer)
        If MyBase.DataSource IsNot Nothing Then Exit Sub
        While Columns.Count < count
            Dim column As New DataGridViewTextBoxColumn()
            column.SortMode = DataGridViewColumnSortMode.Programmatic
            column.HeaderText = ""
            Columns.Add(column)
        End While
    End Sub

    ''' <summary>Index of the column named name (case ignored); throws if there is none.</summary>
    Friend Function ColumnIndex(ByVal name As String) As Integer
        For Each column As DataGridViewColumn In Columns
            If String.Equals(column.Name, name, StringComparison.OrdinalIgnoreCase) OrElse _
                String.Equals(column.DataPropertyName, name, StringComparison.OrdinalIgnoreCase) Then
                Return column.Index
            End If
        Next
        Throw New ArgumentException("The grid has no column named '" & name & "'.", "name")
    End Function

    ''' <summary>Gives column index the value type t; Boolean turns it into a check box column.</summary>
    Friend Sub SetColumnType(ByVal index As Integer, ByVal t As Type)
        Dim old As DataGridViewColumn = Columns(index)
        Dim wantCheck As Boolean = (t Is GetType(Boolean))
        If old.IsDataBound OrElse wantCheck = (TypeOf old Is DataGridViewCheckBoxColumn) Then
            old.ValueType = t
            Exit Sub
        End If
        Dim column As DataGridViewColumn
        If wantCheck Then
            column = New DataGridViewCheckBoxColumn()
        Else
            column = New DataGridViewTextBoxColumn()
        End If
        column.Name = old.Name
        column.HeaderText = old.HeaderText
        column.Width = old.Width
        column.Visible = old.Visible
        column.ReadOnly = old.ReadOnly
        column.Resizable = old.Resizable
        column.Tag = old.Tag
        column.SortMode = DataGridViewColumnSortMode.Programmatic
        column.ValueType = t
        Dim values As New List(Of Object)
        For Each r As DataGridViewRow In MyBase.Rows
            values.Add(r.Cells(index).Value)
        Next
        Columns.RemoveAt(index)
        Columns.Insert(index, column)
        For i As Integer = 0 To values.Count - 1
            MyBase.Rows(i).Cells(index).Value = values(i)
        Next
        ApplyExtendLastCol()
    End Sub

    ''' <summary>Makes the last visible column fill the grid when ExtendLastCol is set.</summary>
    Friend Sub ApplyExtendLastCol()
        Dim last As DataGridViewColumn = Columns.GetLastColumn(DataGridViewElementStates.Visible, DataGridViewElementStates.None)
        For Each column As DataGridViewColumn In Columns
            Dim mode As DataGridViewAutoSizeColumnMode = DataGridViewAutoSizeColumnMode.NotSet
            If m_extendLastCol AndAlso column Is last Then mode = DataGridViewAutoSizeColumnMode.Fill
            If column.AutoSizeMode <> mode Then column.AutoSizeMode = mode
        Next
    End Sub

    Private Function FirstVisibleCell(ByVal r As DataGridViewRow) As DataGridViewCell
        For Each cell As DataGridViewCell In r.Cells
            If cell.Visible Then Return cell
        Next
        Return Nothing
    End Function

    Private Sub SortColumn(ByVal col As Integer, ByVal descending As Boolean)
        Dim direction As ListSortDirection = If(descending, ListSortDirection.Descending, ListSortDirection.Ascending)
        If MyBase.DataSource IsNot Nothing Then
            MyBase.Sort(Columns(col), direction)
        Else
            Dim order As New Dictionary(Of DataGridViewRow, Integer)
            For Each r As DataGridViewRow In MyBase.Rows
                order(r) = r.Index
            Next
            MyBase.Sort(New RowComparer(col, descending, order))
            Columns(col).HeaderCell.SortGlyphDirection = If(descending, SortOrder.Descending, SortOrder.Ascending)
        End If
    End Sub

    ''' <summary>Orders rows by one cell, keeping the earlier order for equal cells.</summary>
    Private Class RowComparer
        Implements IComparer

        Private ReadOnly m_col As Integer
        Private ReadOnly m_descending As Boolean
        Private ReadOnly m_order As Dictionary(Of DataGridViewRow, Integer)

        Public Sub New(ByVal col As Integer, ByVal descending As Boolean, ByVal order As Dictionary(Of DataGridViewRow, Integer))
            m_col = col
            m_descending = descending
            m_order = order
        End Sub

        Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
            Dim a As DataGridViewRow = DirectCast(x, DataGridViewRow)
            Dim b As DataGridViewRow = DirectCast(y, DataGridViewRow)
            Dim result As Integer = CompareValues(a.Cells(m_col).Value, b.Cells(m_col).Value)
            If m_descending Then result = -result
            If result = 0 Then result = m_order(a).CompareTo(m_order(b))
            Return result
        End Function

        Private Shared Function CompareValues(ByVal a As Object, ByVal b As Object) As Integer
            Dim aEmpty As Boolean = a Is Nothing OrElse Convert.IsDBNull(a)
            Dim bEmpty As Boolean = b Is Nothing OrElse Convert.IsDBNull(b)
            If aEmpty OrElse bEmpty Then Return If(aEmpty, 0, 1) - If(bEmpty, 0, 1)
            If a.GetType() Is b.GetType() AndAlso TypeOf a Is IComparable Then
                If TypeOf a Is String Then
                    Return String.Compare(CStr(a), CStr(b), StringComparison.CurrentCultureIgnoreCase)
                End If
                Return DirectCast(a, IComparable).CompareTo(b)
            End If
            If IsNumeric(a) AndAlso IsNumeric(b) Then Return CDbl(a).CompareTo(CDbl(b))
            Return String.Compare(a.ToString(), b.ToString(), StringComparison.CurrentCultureIgnoreCase)
        End Function
    End Class

#End Region

#Region "Events of the DataGridView turned into the grid's own"

    Protected Overrides Sub OnColumnAdded(ByVal e As DataGridViewColumnEventArgs)
        ' Sorting is done here (header clicks and Sort), not by the DataGridView itself.
        e.Column.SortMode = DataGridViewColumnSortMode.Programmatic
        MyBase.OnColumnAdded(e)
    End Sub

    Protected Overrides Sub OnColumnHeaderMouseClick(ByVal e As DataGridViewCellMouseEventArgs)
        MyBase.OnColumnHeaderMouseClick(e)
        If e.Button <> MouseButtons.Left OrElse e.ColumnIndex < 0 Then Exit Sub
        Dim descending As Boolean = (Columns(e.ColumnIndex).HeaderCell.SortGlyphDirection = SortOrder.Ascending)
        SortColumn(e.ColumnIndex, descending)
        RaiseEvent AfterSort(Me, New SortColEventArgs(e.ColumnIndex, If(descending, SortFlags.Descending, SortFlags.Ascending)))
    End Sub

    Protected Overrides Sub OnCellEndEdit(ByVal e As DataGridViewCellEventArgs)
        MyBase.OnCellEndEdit(e)
        If e.RowIndex >= 0 AndAlso Not TypeOf Columns(e.ColumnIndex) Is DataGridViewCheckBoxColumn Then
            RaiseEvent AfterEdit(Me, New RowColEventArgs(e.RowIndex + 1, e.ColumnIndex))
        End If
    End Sub

    Protected Overrides Sub OnCurrentCellDirtyStateChanged(ByVal e As EventArgs)
        MyBase.OnCurrentCellDirtyStateChanged(e)
        ' A check box takes its new value at once, as a flex grid check box does.
        If IsCurrentCellDirty AndAlso TypeOf CurrentCell Is DataGridViewCheckBoxCell Then
            CommitEdit(DataGridViewDataErrorContexts.Commit)
            RaiseEvent AfterEdit(Me, New RowColEventArgs(CurrentCell.RowIndex + 1, CurrentCell.ColumnIndex))
        End If
    End Sub

    Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
        TrackMouse(e.X, e.Y)
        m_dragFrom = -1
        If e.Button = MouseButtons.Left AndAlso (m_allowDragging And AllowDraggingEnum.Rows) <> 0 _
            AndAlso MyBase.DataSource Is Nothing AndAlso m_mouseRow > 0 Then
            m_dragFrom = m_mouseRow
        End If
        MyBase.OnMouseDown(e)
    End Sub

    Protected Overrides Sub OnMouseMove(ByVal e As MouseEventArgs)
        TrackMouse(e.X, e.Y)
        MyBase.OnMouseMove(e)
    End Sub

    Protected Overrides Sub OnMouseUp(ByVal e As MouseEventArgs)
        MyBase.OnMouseUp(e)
        TrackMouse(e.X, e.Y)
        Dim target As Integer = m_mouseRow
        If m_dragFrom > 0 AndAlso target > 0 AndAlso target <> m_dragFrom Then
            Dim moved As DataGridViewRow = MyBase.Rows(m_dragFrom - 1)
            MyBase.Rows.RemoveAt(m_dragFrom - 1)
            MyBase.Rows.Insert(target - 1, moved)
            RaiseEvent AfterDragRow(Me, New RowColEventArgs(target, -1))
        End If
        m_dragFrom = -1
    End Sub

    Private Sub TrackMouse(ByVal x As Integer, ByVal y As Integer)
        Dim hit As HitTestInfo = HitTest(x, y)
        m_mouseCol = hit.ColumnIndex
        If hit.Type = DataGridViewHitTestType.ColumnHeader Then
            m_mouseRow = 0
        ElseIf hit.RowIndex >= 0 Then
            m_mouseRow = hit.RowIndex + 1
        Else
            m_mouseRow = -1
        End If
    End Sub

    Protected Overrides Sub OnKeyPress(ByVal e As KeyPressEventArgs)
        MyBase.OnKeyPress(e)
        If e.Handled OrElse AutoSearch = AutoSearchEnum.None OrElse Char.IsControl(e.KeyChar) Then Exit Sub
        If CurrentCell Is Nothing OrElse IsCurrentCellInEditMode Then Exit Sub
        If (DateTime.Now - m_searchTime).TotalSeconds > 1 Then m_searchText = ""
        m_searchTime = DateTime.Now
        m_searchText &= e.KeyChar
        Dim col As Integer = CurrentCell.ColumnIndex
        Dim start As Integer = If(AutoSearch = AutoSearchEnum.FromCursor, CurrentCell.RowIndex, 0)
        For i As Integer = start To MyBase.Rows.Count - 1
            Dim value As Object = MyBase.Rows(i).Cells(col).Value
            If value IsNot Nothing AndAlso value.ToString().StartsWith(m_searchText, StringComparison.CurrentCultureIgnoreCase) Then
                CurrentCell = MyBase.Rows(i).Cells(col)
                e.Handled = True
                Exit For
            End If
        Next
    End Sub

    Protected Overrides Sub OnCellPainting(ByVal e As DataGridViewCellPaintingEventArgs)
        MyBase.OnCellPainting(e)
        If e.Handled OrElse e.RowIndex < 0 OrElse e.ColumnIndex < 0 Then Exit Sub
        Dim image As Image = TryCast(MyBase.Rows(e.RowIndex).Cells(e.ColumnIndex).Tag, Image)
        If image Is Nothing Then Exit Sub
        ' The cell's image goes at its left, and its text after the image.
        e.Paint(e.CellBounds, DataGridViewPaintParts.All And Not DataGridViewPaintParts.ContentForeground)
        Dim size As Integer = Math.Min(image.Height, e.CellBounds.Height - 2)
        Dim top As Integer = e.CellBounds.Top + (e.CellBounds.Height - size) \ 2
        e.Graphics.DrawImage(image, e.CellBounds.Left + 2, top, size, size)
        Dim textBounds As New Rectangle(e.CellBounds.Left + size + 6, e.CellBounds.Top, Math.Max(0, e.CellBounds.Width - size - 6), e.CellBounds.Height)
        Dim selected As Boolean = (e.State And DataGridViewElementStates.Selected) <> 0
        TextRenderer.DrawText(e.Graphics, CStr(If(e.FormattedValue, "")), e.CellStyle.Font, textBounds, _
            If(selected, e.CellStyle.SelectionForeColor, e.CellStyle.ForeColor), _
            TextFormatFlags.VerticalCenter Or TextFormatFlags.Left Or TextFormatFlags.EndEllipsis)
        e.Handled = True
    End Sub

    Protected Overrides Sub OnDataError(ByVal displayErrorDialogIfNoHandler As Boolean, ByVal e As DataGridViewDataErrorEventArgs)
        ' A value of the wrong type in a cell is shown as it is, not as an error dialog.
        MyBase.OnDataError(False, e)
    End Sub

#End Region

End Class
