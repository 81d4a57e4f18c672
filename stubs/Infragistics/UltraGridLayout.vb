' Stand-in for the Infragistics grid library (namespace Infragistics.Win.UltraWinGrid): the layout
' objects of UltraGrid and UltraCombo. It is not the vendor's code. A layout sits on a Windows Forms
' DataGridView; its band 0 holds column settings by key, and every setting is applied to the
' DataGridView column of the same key (its DataPropertyName, or its Name), whether that column
' exists already or comes with a later binding. Settings that only change the look are stored.

Imports System.ComponentModel
Imports Infragistics.Win.UltraWinScrollBar

Namespace UltraWinGrid

    ''' <summary>
    ''' Every setter in these layout classes stores its value and then calls Apply on its column or
    ''' ApplyAll on the layout. The layout applies the stored settings again whenever the
    ''' DataGridView adds a column or is bound anew, so settings may be made before or after
    ''' binding. Only band 0 reaches the DataGridView, and a column's settings find their grid
    ''' column by key, ignoring case.
    ''' </summary>
    Public Enum AutoFitStyle
        None = 0
        ResizeAllColumns = 1
    End Enum

    Public Enum ScrollBounds
        ScrollToLastItem = 0
        ScrollToFill = 1
    End Enum

    Public Enum ScrollStyle
        Deferred = 0
        Immediate = 1
    End Enum

    Public Enum TabNavigation
        NextCell = 0
        NextControl = 1
    End Enum

    Public Enum ViewStyle
        MultiBand = 0
        SingleBand = 1
    End Enum

    Public Enum ColumnAutoSizeMode
        [Default] = 0
        None = 1
        VisibleRows = 2
        AllRowsInBand = 3
    End Enum

    Public Enum PerformAutoSizeType
        None = 0
        VisibleRows = 1
        AllRowsInBand = 2
    End Enum

    Public Enum AllowAddNew
        [Default] = 0
        No = 1
        Yes = 2
    End Enum

    Public Enum CellClickAction
        [Default] = 0
        Edit = 1
        RowSelect = 2
        CellSelect = 3
    End Enum

    Public Enum HeaderClickAction
        [Default] = 0
        [Select] = 1
        SortSingle = 2
        SortMulti = 3
    End Enum

    Public Enum RowSizing
        [Default] = 0
        Fixed = 1
        Free = 2
        AutoFixed = 3
        AutoFree = 4
    End Enum

    Public Enum SelectType
        [Default] = 0
        None = 1
        [Single] = 2
        Extended = 3
    End Enum

    ''' <summary>The layout of a grid or combo: bands, columns and behaviour settings.</summary>
    Public Class UltraGridLayout
        Private ReadOnly m_grid As DataGridView
        Private ReadOnly m_bands As BandsCollection
        Private m_override As UltraGridOverride
        Private m_autoFitStyle As AutoFitStyle

        Friend Sub New(ByVal grid As DataGridView)
            m_grid = grid
            m_bands = New BandsCollection(Me)
            Override = New UltraGridOverride()
            AddHandler grid.ColumnAdded, AddressOf OnGridColumnAdded
        End Sub

        Friend ReadOnly Property Grid() As DataGridView
            Get
                Return m_grid
            End Get
        End Property

        Public ReadOnly Property Bands() As BandsCollection
            Get
                Return m_bands
            End Get
        End Property

        ''' <summary>The designer adds its bands here.</summary>
        Public ReadOnly Property BandsSerializer() As BandsCollection
            Get
                Return m_bands
            End Get
        End Property

        Public Property Override() As UltraGridOverride
            Get
                Return m_override
            End Get
            Set(ByVal value As UltraGridOverride)
                m_override = value
                m_override.Layout = Me
                ApplyOverride()
            End Set
        End Property

        ''' <summary>ResizeAllColumns makes the columns share the grid's width, in proportion to their Width.</summary>
        Public Property AutoFitStyle() As AutoFitStyle
            Get
                Return m_autoFitStyle
            End Get
            Set(ByVal value As AutoFitStyle)
                m_autoFitStyle = value
                ApplyAll()
            End Set
        End Property

        Public Property Appearance() As Appearance = New Appearance()
        Public Property BorderStyle() As UIElementBorderStyle
        Public Property ScrollBarLook() As ScrollBarLook = New ScrollBarLook()
        Public Property ScrollBounds() As ScrollBounds
        Public Property ScrollStyle() As ScrollStyle
        Public Property SplitterBarHorizontalAppearance() As Appearance = New Appearance()
        Public Property TabNavigation() As TabNavigation
        Public Property ViewStyle() As ViewStyle

        ''' <summary>Key of a DataGridView column: the data field it shows, else its name.</summary>
        Friend Shared Function ColumnKey(ByVal column As DataGridViewColumn) As String
            If Not String.IsNullOrEmpty(column.DataPropertyName) Then Return column.DataPropertyName
            Return column.Name
        End Function

        Friend Function FindGridColumn(ByVal key As String) As DataGridViewColumn
            For Each column As DataGridViewColumn In m_grid.Columns
                If String.Equals(ColumnKey(column), key, StringComparison.OrdinalIgnoreCase) Then Return column
            Next
            Return Nothing
        End Function

        Private Sub OnGridColumnAdded(ByVal sender As Object, ByVal e As DataGridViewColumnEventArgs)
            Dim column As UltraGridColumn = m_bands(0).Columns.Find(ColumnKey(e.Column))
            If column IsNot Nothing Then
                column.ApplyTo(e.Column)
            Else
                UltraGridColumn.ApplyDefaults(Me, e.Column)
            End If
        End Sub

        ''' <summary>Applies every column setting and the behaviour settings to the DataGridView.</summary>
        Friend Sub ApplyAll()
            ApplyOverride()
            For Each column As DataGridViewColumn In m_grid.Columns
                Dim settings As UltraGridColumn = m_bands(0).Columns.Find(ColumnKey(column))
                If settings IsNot Nothing Then
                    settings.ApplyTo(column)
                Else
                    UltraGridColumn.ApplyDefaults(Me, column)
                End If
            Next
        End Sub

        ''' <summary>Sorts the rows again by band 0's sorted columns, after new data is bound.</summary>
        Friend Sub ReapplySort()
            m_bands(0).SortedColumns.Apply()
        End Sub

        Friend Sub ApplyOverride()
            If m_override Is Nothing OrElse Not TypeOf m_grid Is UltraGrid Then Exit Sub
            With m_override
                m_grid.AllowUserToAddRows = (.AllowAddNew = AllowAddNew.Yes)
                m_grid.AllowUserToDeleteRows = (.AllowDelete = DefaultableBoolean.True)
                m_grid.ReadOnly = (.AllowUpdate = DefaultableBoolean.False)
                Select Case .CellClickAction
                    Case CellClickAction.RowSelect
                        m_grid.SelectionMode = DataGridViewSelectionMode.FullRowSelect
                    Case CellClickAction.CellSelect, CellClickAction.Edit
                        m_grid.SelectionMode = DataGridViewSelectionMode.CellSelect
                    Case Else
                        m_grid.SelectionMode = DataGridViewSelectionMode.RowHeaderSelect
                End Select
                m_grid.MultiSelect = (.SelectTypeRow <> SelectType.Single AndAlso .SelectTypeRow <> SelectType.None)
                If .RowSizing = RowSizing.AutoFixed OrElse .RowSizing = RowSizing.AutoFree Then
                    m_grid.AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.AllCells
                Else
                    m_grid.AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.None
                End If
            End With
        End Sub
    End Class

    ''' <summary>Behaviour and look settings of a grid, or of one band.</summary>
    Public Class UltraGridOverride
        Private m_allowAddNew As AllowAddNew
        Private m_allowDelete As DefaultableBoolean
        Private m_allowUpdate As DefaultableBoolean
        Private m_cellClickAction As CellClickAction
        Private m_headerClickAction As HeaderClickAction
        Private m_rowSizing As RowSizing
        Private m_selectTypeRow As SelectType

        Friend Property Layout() As UltraGridLayout

        Private Sub Changed()
            If Layout IsNot Nothing Then Layout.ApplyAll()
        End Sub

        Public Property AllowAddNew() As AllowAddNew
            Get
                Return m_allowAddNew
            End Get
            Set(ByVal value As AllowAddNew)
                m_allowAddNew = value
                Changed()
            End Set
        End Property

        Public Property AllowDelete() As DefaultableBoolean
            Get
                Return m_allowDelete
            End Get
            Set(ByVal value As DefaultableBoolean)
                m_allowDelete = value
                Changed()
            End Set
        End Property

        Public Property AllowUpdate() As DefaultableBoolean
            Get
                Return m_allowUpdate
            End Get
            Set(ByVal value As DefaultableBoolean)
                m_allowUpdate = value
                Changed()
            End Set
        End Property

        Public Property CellClickAction() As CellClickAction
            Get
                Return m_cellClickAction
            End Get
            Set(ByVal value As CellClickAction)
                m_cellClickAction = value
                Changed()
            End Set
        End Property

        ''' <summary>Select turns off sorting by a header click; any other value sorts.</summary>
        Public Property HeaderClickAction() As HeaderClickAction
            Get
                Return m_headerClickAction
            End Get
            Set(ByVal value As HeaderClickAction)
                m_headerClickAction = value
                Changed()
            End Set
        End Property

        Public Property RowSizing() As RowSizing
            Get
                Return m_rowSizing
            End Get
            Set(ByVal value As RowSizing)
                m_rowSizing = value
                Changed()
            End Set
        End Property

        ''' <summary>Single or None allow one selected row, any other value several.</summary>
        Public Property SelectTypeRow() As SelectType
            Get
                Return m_selectTypeRow
            End Get
            Set(ByVal value As SelectType)
                m_selectTypeRow = value
                Changed()
            End Set
        End Property

        ''' <summary>
        ''' SelectTypeCell, SelectTypeCol and ColumnAutoSizeMode are only stored in this stub and
        ''' never change the DataGridView, unlike the library, where these override settings take
        ''' effect on the grid.
        ''' </summary>
        Public Property SelectTypeCell() As SelectType
        Public Property SelectTypeCol() As SelectType
        Public Property ColumnAutoSizeMode() As ColumnAutoSizeMode
        Public Property HeaderAppearance() As Appearance = New Appearance()
        Public Property RowSelectorAppearance() As Appearance = New Appearance()
    End Class

    ''' <summary>The bands of a layout; band 0 always exists.</summary>
    Public Class BandsCollection
        Implements IEnumerable

        Private ReadOnly m_layout As UltraGridLayout
        Private ReadOnly m_list As New List(Of UltraGridBand)
        ' True while band 0 is the empty band the layout started with.
        Private m_firstIsDefault As Boolean = True

        Friend Sub New(ByVal layout As UltraGridLayout)
            m_layout = layout
            Dim band As New UltraGridBand("", -1)
            band.Layout = layout
            m_list.Add(band)
        End Sub

        Public ReadOnly Property Count() As Integer
            Get
                Return m_list.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal index As Integer) As UltraGridBand
            Get
                Return m_list(index)
            End Get
        End Property

        ''' <summary>Adds a band; the first one added takes the place of the starting empty band.</summary>
        Public Sub Add(ByVal band As UltraGridBand)
            band.Layout = m_layout
            If m_firstIsDefault AndAlso m_list(0).Columns.Defined.Count = 0 Then
                m_list(0) = band
            Else
                m_list.Add(band)
            End If
            m_firstIsDefault = False
            m_layout.ApplyAll()
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return m_list.GetEnumerator()
        End Function
    End Class

    ''' <summary>A band: the columns of one level of the data.</summary>
    Public Class UltraGridBand
        Private ReadOnly m_key As String
        Private ReadOnly m_columns As ColumnsCollection
        Private ReadOnly m_sortedColumns As SortedColumnsCollection

        ''' <summary>
        ''' parentIndex is ignored in this stub, so no band gets a parent, unlike the library, where
        ''' it names the band's parent band.
        ''' </summary>
        Public Sub New(ByVal key As String, ByVal parentIndex As Integer)
            m_key = key
            m_columns = New ColumnsCollection(Me)
            m_sortedColumns = New SortedColumnsCollection(Me)
        End Sub

        Friend Property Layout() As UltraGridLayout

        ''' <summary>True for the band whose columns are the grid's own (band 0).</summary>
        Friend ReadOnly Property IsRoot() As Boolean
            Get
                Return Layout IsNot Nothing AndAlso Layout.Bands(0) Is Me
            End Get
        End Property

        Public ReadOnly Property Key() As String
            Get
                Return m_key
            End Get
        End Property

        Public ReadOnly Property Columns() As ColumnsCollection
            Get
                Return m_columns
            End Get
        End Property

        Public ReadOnly Property SortedColumns() As SortedColumnsCollection
            Get
                Return m_sortedColumns
            End Get
        End Property

        ''' <summary>
        ''' A band's own Override is only stored in this stub; ApplyOverride reads just the layout's
        ''' Override, unlike the library, where band override settings take effect for that band.
        ''' </summary>
        Public Property Override() As UltraGridOverride = New UltraGridOverride()
    End Class

    ''' <summary>
    ''' The columns of a band: those of the bound data, in their order, then those defined by key
    ''' that no data column matches yet.
    ''' </summary>
    Public Class ColumnsCollection
        Implements IEnumerable

        Private ReadOnly m_band As UltraGridBand
        ' Columns defined by the caller or the designer, kept across bindings.
        Private ReadOnly m_defined As New List(Of UltraGridColumn)
        ' Columns made for data columns that nobody defined; dropped with their data column.
        Private ReadOnly m_auto As New List(Of UltraGridColumn)

        Friend Sub New(ByVal band As UltraGridBand)
            m_band = band
        End Sub

        Friend ReadOnly Property Defined() As List(Of UltraGridColumn)
            Get
                Return m_defined
            End Get
        End Property

        ''' <summary>The columns in order: grid columns first, then defined columns with no grid column.</summary>
        Private Function Current() As List(Of UltraGridColumn)
            Dim result As New List(Of UltraGridColumn)
            If m_band.IsRoot Then
                Dim autoNow As New List(Of UltraGridColumn)
                For Each gridColumn As DataGridViewColumn In m_band.Layout.Grid.Columns
                    Dim key As String = UltraGridLayout.ColumnKey(gridColumn)
                    Dim column As UltraGridColumn = FindIn(m_defined, key)
                    If column Is Nothing Then
                        column = FindIn(m_auto, key)
                        If column Is Nothing Then
                            column = New UltraGridColumn(key)
                            column.Band = m_band
                        End If
                        autoNow.Add(column)
                    End If
                    result.Add(column)
                Next
                m_auto.Clear()
                m_auto.AddRange(autoNow)
            End If
            For Each column As UltraGridColumn In m_defined
                If Not result.Contains(column) Then result.Add(column)
            Next
            Return result
        End Function

        Private Shared Function FindIn(ByVal list As List(Of UltraGridColumn), ByVal key As String) As UltraGridColumn
            For Each column As UltraGridColumn In list
                If String.Equals(column.Key, key, StringComparison.OrdinalIgnoreCase) Then Return column
            Next
            Return Nothing
        End Function

        ''' <summary>The defined column of this key, or Nothing.</summary>
        Friend Function Find(ByVal key As String) As UltraGridColumn
            Return FindIn(m_defined, key)
        End Function

        Public ReadOnly Property Count() As Integer
            Get
                Return Current().Count
            End Get
        End Property

        ''' <summary>The column at index, or Nothing.</summary>
        Default Public ReadOnly Property Item(ByVal index As Integer) As UltraGridColumn
            Get
                Dim list As List(Of UltraGridColumn) = Current()
                If index < 0 OrElse index >= list.Count Then Return Nothing
                Return Promote(list(index))
            End Get
        End Property

        ''' <summary>The column with this key (case ignored), or Nothing.</summary>
        Default Public ReadOnly Property Item(ByVal key As String) As UltraGridColumn
            Get
                Dim column As UltraGridColumn = FindIn(Current(), key)
                ' A key with no column gives Nothing in this stub, unlike the library, whose keyed
                ' indexer throws for an unknown key.
                If column Is Nothing Then Return Nothing
                Return Promote(column)
            End Get
        End Property

        ' A column handed to a caller keeps its settings from then on, also through rebinding.
        Private Function Promote(ByVal column As UltraGridColumn) As UltraGridColumn
            If Not m_defined.Contains(column) Then
                m_auto.Remove(column)
                m_defined.Add(column)
            End If
            Return column
        End Function

        ''' <summary>Defines a column by key; its settings apply once data with that key is bound.</summary>
        Public Function Add(ByVal key As String) As UltraGridColumn
            Dim column As UltraGridColumn = FindIn(m_defined, key)
            If column Is Nothing Then
                column = New UltraGridColumn(key)
                AddColumn(column)
            End If
            Return column
        End Function

        Public Sub AddRange(ByVal columns() As Object)
            For Each column As UltraGridColumn In columns
                AddColumn(column)
            Next
        End Sub

        Private Sub AddColumn(ByVal column As UltraGridColumn)
            column.Band = m_band
            m_auto.RemoveAll(Function(c) String.Equals(c.Key, column.Key, StringComparison.OrdinalIgnoreCase))
            m_defined.Add(column)
            column.Apply()
        End Sub

        ''' <summary>Drops the defined columns that no bound data column matches.</summary>
        Public Sub ClearUnbound()
            m_defined.RemoveAll(Function(c) c.GridColumn Is Nothing)
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Current().GetEnumerator()
        End Function
    End Class

    ''' <summary>The columns a band is sorted by.</summary>
    Public Class SortedColumnsCollection
        Private ReadOnly m_band As UltraGridBand
        Private ReadOnly m_list As New List(Of KeyValuePair(Of UltraGridColumn, Boolean))

        Friend Sub New(ByVal band As UltraGridBand)
            m_band = band
        End Sub

        ''' <summary>Sorts the rows by column, descending when descending is True.</summary>
        Public Sub Add(ByVal column As UltraGridColumn, ByVal descending As Boolean)
            If column Is Nothing Then Exit Sub
            m_list.RemoveAll(Function(p) p.Key Is column)
            m_list.Add(New KeyValuePair(Of UltraGridColumn, Boolean)(column, descending))
            Apply()
        End Sub

        Friend Sub Apply()
            ' The DataGridView sorts by one column: the one added last.
            If m_list.Count = 0 OrElse Not m_band.IsRoot Then Exit Sub
            Dim last As KeyValuePair(Of UltraGridColumn, Boolean) = m_list(m_list.Count - 1)
            Dim gridColumn As DataGridViewColumn = last.Key.GridColumn
            If gridColumn Is Nothing Then Exit Sub
            Dim grid As DataGridView = m_band.Layout.Grid
            If grid.DataSource IsNot Nothing AndAlso Not gridColumn.IsDataBound Then Exit Sub
            If gridColumn.SortMode = DataGridViewColumnSortMode.NotSortable Then
                gridColumn.SortMode = DataGridViewColumnSortMode.Programmatic
            End If
            grid.Sort(gridColumn, If(last.Value, ListSortDirection.Descending, ListSortDirection.Ascending))
        End Sub
    End Class

    ''' <summary>A column's header settings.</summary>
    Public Class ColumnHeader
        Private ReadOnly m_column As UltraGridColumn
        Private m_caption As String

        Friend Sub New(ByVal column As UltraGridColumn)
            m_column = column
        End Sub

        ''' <summary>Header text; by default the grid column's header, or the key.</summary>
        Public Property Caption() As String
            Get
                If m_caption IsNot Nothing Then Return m_caption
                Dim gridColumn As DataGridViewColumn = m_column.GridColumn
                If gridColumn IsNot Nothing Then Return gridColumn.HeaderText
                Return m_column.Key
            End Get
            Set(ByVal value As String)
                m_caption = value
                m_column.Apply()
            End Set
        End Property

        Friend ReadOnly Property CaptionSet() As String
            Get
                Return m_caption
            End Get
        End Property

        ''' <summary>Position among the shown columns; stored only (the data order is used).</summary>
        Public Property VisiblePosition() As Integer
    End Class

    ''' <summary>Settings of one column, found by key.</summary>
    Public Class UltraGridColumn
        Private ReadOnly m_key As String
        Private ReadOnly m_header As ColumnHeader
        Private m_width As Integer
        Private m_hidden As Boolean
        Private m_format As String
        Private m_cellMultiLine As DefaultableBoolean
        Private m_cellAppearance As Appearance

        Public Sub New(ByVal key As String)
            m_key = key
            m_header = New ColumnHeader(Me)
        End Sub

        Friend Property Band() As UltraGridBand

        Public ReadOnly Property Key() As String
            Get
                Return m_key
            End Get
        End Property

        Public ReadOnly Property Header() As ColumnHeader
            Get
                Return m_header
            End Get
        End Property

        Public Property Width() As Integer
            Get
                Dim column As DataGridViewColumn = GridColumn
                If column IsNot Nothing Then Return column.Width
                Return m_width
            End Get
            Set(ByVal value As Integer)
                m_width = value
                Apply()
            End Set
        End Property

        Public Property Hidden() As Boolean
            Get
                Return m_hidden
            End Get
            Set(ByVal value As Boolean)
                m_hidden = value
                Apply()
            End Set
        End Property

        ''' <summary>.NET format string of the cells, such as "g" for dates.</summary>
        Public Property Format() As String
            Get
                Return m_format
            End Get
            Set(ByVal value As String)
                m_format = value
                Apply()
            End Set
        End Property

        ''' <summary>True wraps long cell text over several lines.</summary>
        Public Property CellMultiLine() As DefaultableBoolean
            Get
                Return m_cellMultiLine
            End Get
            Set(ByVal value As DefaultableBoolean)
                m_cellMultiLine = value
                Apply()
            End Set
        End Property

        ''' <summary>Cell look; TextVAlign is used, the rest stored.</summary>
        Public ReadOnly Property CellAppearance() As Appearance
            Get
                If m_cellAppearance Is Nothing Then m_cellAppearance = New Appearance()
                Return m_cellAppearance
            End Get
        End Property

        ''' <summary>
        ''' Stored only in this stub and never read, so it does not change how the column sizes,
        ''' unlike the library, where it governs the column's auto-sizing.
        ''' </summary>
        Public Property AutoSizeMode() As ColumnAutoSizeMode

        ''' <summary>Sizes the column to its cells (and header when includeHeader is True).</summary>
        Public Sub PerformAutoResize(ByVal type As PerformAutoSizeType, ByVal includeHeader As Boolean)
            Dim column As DataGridViewColumn = GridColumn
            If column Is Nothing OrElse column.InheritedAutoSizeMode = DataGridViewAutoSizeColumnMode.Fill Then Exit Sub
            Dim mode As DataGridViewAutoSizeColumnMode
            If type = PerformAutoSizeType.VisibleRows Then
                mode = If(includeHeader, DataGridViewAutoSizeColumnMode.DisplayedCells, DataGridViewAutoSizeColumnMode.DisplayedCellsExceptHeader)
            Else
                mode = If(includeHeader, DataGridViewAutoSizeColumnMode.AllCells, DataGridViewAutoSizeColumnMode.AllCellsExceptHeader)
            End If
            column.DataGridView.AutoResizeColumn(column.Index, mode)
        End Sub

        ''' <summary>The DataGridView column this column's settings go to, or Nothing.</summary>
        Friend ReadOnly Property GridColumn() As DataGridViewColumn
            Get
                If Band Is Nothing OrElse Not Band.IsRoot Then Return Nothing
                Return Band.Layout.FindGridColumn(m_key)
            End Get
        End Property

        Friend Sub Apply()
            Dim column As DataGridViewColumn = GridColumn
            If column IsNot Nothing Then ApplyTo(column)
        End Sub

        Friend Sub ApplyTo(ByVal column As DataGridViewColumn)
            Dim layout As UltraGridLayout = Band.Layout
            ApplyDefaults(layout, column)
            If m_header.CaptionSet IsNot Nothing Then column.HeaderText = m_header.CaptionSet
            If column.Visible = m_hidden Then column.Visible = Not m_hidden
            If m_width > 0 Then
                If layout.AutoFitStyle = AutoFitStyle.ResizeAllColumns Then
                    column.FillWeight = Math.Min(m_width, 10000)
                Else
                    column.Width = m_width
                End If
            End If
            If m_format IsNot Nothing Then column.DefaultCellStyle.Format = m_format
            If m_cellMultiLine = DefaultableBoolean.True Then column.DefaultCellStyle.WrapMode = DataGridViewTriState.True
            If m_cellAppearance IsNot Nothing Then
                Select Case m_cellAppearance.TextVAlign
                    Case VAlign.Top
                        column.DefaultCellStyle.Alignment = DataGridViewContentAlignment.TopLeft
                    Case VAlign.Bottom
                        column.DefaultCellStyle.Alignment = DataGridViewContentAlignment.BottomLeft
                End Select
            End If
        End Sub

        ''' <summary>The settings every column gets from the layout: sorting and fitting.</summary>
        Friend Shared Sub ApplyDefaults(ByVal layout As UltraGridLayout, ByVal column As DataGridViewColumn)
            If layout.Override.HeaderClickAction = HeaderClickAction.Select Then
                column.SortMode = DataGridViewColumnSortMode.Programmatic
            Else
                column.SortMode = DataGridViewColumnSortMode.Automatic
            End If
            Dim mode As DataGridViewAutoSizeColumnMode = DataGridViewAutoSizeColumnMode.NotSet
            If layout.AutoFitStyle = AutoFitStyle.ResizeAllColumns Then mode = DataGridViewAutoSizeColumnMode.Fill
            If column.AutoSizeMode <> mode Then column.AutoSizeMode = mode
        End Sub
    End Class

End Namespace
