' Stand-in for the Infragistics UltraDataSource component
' (Infragistics.Win.UltraWinDataSource.UltraDataSource), which no package registry serves. It is not
' the vendor's code: it keeps its rows in a DataTable, and a grid binds to it as to that table
' (through IListSource). Band.Columns defines the columns, Rows.Add() appends a row whose cells are
' set by index, and Rows.Clear() empties it.

Imports System.ComponentModel

Namespace UltraWinDataSource

    Public Class UltraDataSource
        Inherits Component
        Implements IListSource, ISupportInitialize

        Private ReadOnly m_table As New DataTable("Band 0")
        Private ReadOnly m_band As UltraDataBand
        Private ReadOnly m_rows As UltraDataRowsCollection

        ''' <summary>Raised when columns are added, so that bound grids bind again.</summary>
        Friend Event SchemaChanged As EventHandler

        Public Sub New()
            m_band = New UltraDataBand(Me)
            m_rows = New UltraDataRowsCollection(m_table)
        End Sub

        Friend ReadOnly Property Table() As DataTable
            Get
                Return m_table
            End Get
        End Property

        Friend Sub OnSchemaChanged()
            RaiseEvent SchemaChanged(Me, EventArgs.Empty)
        End Sub

        Public ReadOnly Property Band() As UltraDataBand
            Get
                Return m_band
            End Get
        End Property

        Public ReadOnly Property Rows() As UltraDataRowsCollection
            Get
                Return m_rows
            End Get
        End Property

        ''' <summary>Whether a bound grid may add rows.</summary>
        Public Property AllowAdd() As Boolean
            Get
                Return m_table.DefaultView.AllowNew
            End Get
            Set(ByVal value As Boolean)
                m_table.DefaultView.AllowNew = value
            End Set
        End Property

        ''' <summary>Whether a bound grid may delete rows.</summary>
        Public Property AllowDelete() As Boolean
            Get
                Return m_table.DefaultView.AllowDelete
            End Get
            Set(ByVal value As Boolean)
                m_table.DefaultView.AllowDelete = value
            End Set
        End Property

        ''' <summary>True keeps a bound grid from editing cells; code can still set them.</summary>
        Public Property [ReadOnly]() As Boolean
            Get
                Return Not m_table.DefaultView.AllowEdit
            End Get
            Set(ByVal value As Boolean)
                m_table.DefaultView.AllowEdit = Not value
            End Set
        End Property

        Private ReadOnly Property ContainsListCollection() As Boolean Implements IListSource.ContainsListCollection
            Get
                Return False
            End Get
        End Property

        Private Function GetList() As IList Implements IListSource.GetList
            Return m_table.DefaultView
        End Function

        Private Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Private Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    ''' <summary>The band of an UltraDataSource: its columns.</summary>
    Public Class UltraDataBand
        Private ReadOnly m_columns As UltraDataColumnsCollection

        Friend Sub New(ByVal source As UltraDataSource)
            m_columns = New UltraDataColumnsCollection(source)
        End Sub

        Public ReadOnly Property Columns() As UltraDataColumnsCollection
            Get
                Return m_columns
            End Get
        End Property
    End Class

    Public Class UltraDataColumnsCollection
        Private ReadOnly m_source As UltraDataSource

        Friend Sub New(ByVal source As UltraDataSource)
            m_source = source
        End Sub

        ''' <summary>Adds UltraDataColumn objects, in order.</summary>
        Public Sub AddRange(ByVal columns() As Object)
            For Each column As UltraDataColumn In columns
                column.Attach(m_source.Table)
            Next
            m_source.OnSchemaChanged()
        End Sub
    End Class

    ''' <summary>A column of an UltraDataSource; DataType defaults to String.</summary>
    Public Class UltraDataColumn
        Private ReadOnly m_key As String
        Private m_dataType As Type = GetType(String)
        Private m_column As DataColumn

        Public Sub New(ByVal key As String)
            m_key = key
        End Sub

        Public ReadOnly Property Key() As String
            Get
                Return m_key
            End Get
        End Property

        Public Property DataType() As Type
            Get
                Return m_dataType
            End Get
            Set(ByVal value As Type)
                m_dataType = value
                If m_column IsNot Nothing AndAlso m_column.Table.Rows.Count = 0 Then m_column.DataType = value
            End Set
        End Property

        Friend Sub Attach(ByVal table As DataTable)
            m_column = table.Columns.Add(m_key, m_dataType)
        End Sub
    End Class

    Public Class UltraDataRowsCollection

        Private ReadOnly m_table As DataTable

        Friend Sub New(ByVal table As DataTable)
            m_table = table
        End Sub

        ''' <summary>Appends an empty row and returns it.</summary>
        Public Function Add() As UltraDataRow
            Dim row As DataRow = m_table.NewRow()
            m_table.Rows.Add(row)
            Return New UltraDataRow(row)
        End Function

        Public Sub Clear()
            m_table.Rows.Clear()
        End Sub
    End Class

    ''' <summary>A row of an UltraDataSource; its cells are set by column index.</summary>
    Public Class UltraDataRow
        Private ReadOnly m_row As DataRow

        Friend Sub New(ByVal row As DataRow)
            m_row = row
        End Sub

        Default Public Property Item(ByVal index As Integer) As Object
            Get
                Return m_row(index)
            End Get
            Set(ByVal value As Object)
                m_row(index) = If(value, DBNull.Value)
            End Set
        End Property
    End Class

End Namespace
