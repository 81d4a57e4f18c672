' Stand-in for the ComponentOne C1FlexGrid library: the enumerations and event arguments that the
' framework's forms use. It is not the vendor's code; it holds only the values the callers name.
' Values that callers read from the database (AggregateEnum, SubtotalPositionEnum) are kept as
' plain integers of the enum type.

''' <summary>Which parts of the grid the user may drag.</summary>
Public Enum AllowDraggingEnum
    None = 0
    Columns = 1
    Rows = 2
    Both = 3
End Enum

''' <summary>Cell merging; stored only.</summary>
Public Enum AllowMergingEnum
    None = 0
    Free = 1
End Enum

''' <summary>Which of columns and rows the user may resize.</summary>
Public Enum AllowResizingEnum
    None = 0
    Columns = 1
    Rows = 2
    Both = 3
End Enum

''' <summary>Where typing in the grid starts looking for a matching row.</summary>
Public Enum AutoSearchEnum
    None = 0
    FromTop = 1
    FromCursor = 2
End Enum

''' <summary>Focus rectangle style; stored only.</summary>
Public Enum FocusRectEnum
    Light = 0
    None = 1
End Enum

''' <summary>What the Enter key does; stored only.</summary>
Public Enum KeyActionEnum
    MoveDown = 0
    None = 1
End Enum

''' <summary>How clicks select cells.</summary>
Public Enum SelectionModeEnum
    ''' <summary>A single cell.</summary>
    [Default] = 0
    ''' <summary>One whole row.</summary>
    Row = 1
    ''' <summary>Any set of whole rows, as in a list box.</summary>
    ListBox = 2
End Enum

''' <summary>Colour scheme of the grid; stored only.</summary>
Public Enum VisualStyle
    Custom = 0
    Office2007Blue = 1
    Office2007Silver = 2
    Office2007Black = 3
End Enum

''' <summary>Sort direction for Sort and Column.Sort.</summary>
<Flags()> _
Public Enum SortFlags
    None = 0
    Ascending = 1
    Descending = 2
    ''' <summary>Sort each column in the direction its own Column.Sort names.</summary>
    UseColSort = 4
End Enum

''' <summary>State of a check box cell, as GetCellCheck returns it.</summary>
Public Enum CheckEnum
    None = 0
    Checked = 1
    Unchecked = 2
End Enum

''' <summary>Aggregate of a grouped column; only None is named, other values come from the database.</summary>
Public Enum AggregateEnum
    None = 0
End Enum

''' <summary>Where subtotal rows go; the values come from the database.</summary>
Public Enum SubtotalPositionEnum
    AboveData = 0
    BelowData = 1
End Enum

''' <summary>Arguments naming one grid cell (row 0 is the header row).</summary>
Public Class RowColEventArgs
    Inherits EventArgs

    Private ReadOnly m_row As Integer
    Private ReadOnly m_col As Integer

    Public Sub New(ByVal row As Integer, ByVal col As Integer)
        m_row = row
        m_col = col
    End Sub

    Public ReadOnly Property Row() As Integer
        Get
            Return m_row
        End Get
    End Property

    Public ReadOnly Property Col() As Integer
        Get
            Return m_col
        End Get
    End Property
End Class

''' <summary>Arguments of AfterSort: the sorted column and the direction.</summary>
Public Class SortColEventArgs
    Inherits EventArgs

    Private ReadOnly m_col As Integer
    Private ReadOnly m_order As SortFlags

    Public Sub New(ByVal col As Integer, ByVal order As SortFlags)
        m_col = col
        m_order = order
    End Sub

    Public ReadOnly Property Col() As Integer
        Get
            Return m_col
        End Get
    End Property

    Public ReadOnly Property Order() As SortFlags
        Get
            Return m_order
        End Get
    End Property
End Class
