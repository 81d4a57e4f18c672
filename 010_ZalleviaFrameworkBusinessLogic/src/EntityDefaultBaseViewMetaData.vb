''' <summary>
''' Exposes one row of default-base-view metadata at a time. Every property reads a column of the
''' row held in CurrentRow through the inherited Item accessor, so one object stands for whichever
''' row was selected last. The list subclass holds a parent's rows, selects one by index and returns
''' itself, and its enumerator walks those indexes through that indexer. BaseViewMetaData resolves
''' the view name through the owning entity's BaseViews collection unless the default names the
''' entity itself.
''' </summary>
Public MustInherit Class EntityDefaultBaseViewMetaData
    Inherits ReadDataRow

    Private mDt As System.Data.DataTable
    ''' <summary>
    ''' Key values for Dt.Rows.Find: slot 0 gets the parent key in the constructor, and slot 1 is
    ''' left for a second key part that a subclass fills before a lookup.
    ''' </summary>
    Private mPkeys(1) As Object
    ''' <summary>
    ''' The parent's rows in index order; Count and positional access work only over this array, not
    ''' over all of Dt.
    ''' </summary>
    Private mRows() As System.Data.DataRow
    Private mPos As Integer = -1
    Private mEntity As EntityLevelMetaData

    Protected Property Dt() As System.Data.DataTable
        Get
            Return mDt
        End Get
        Set(ByVal Value As System.Data.DataTable)
            mDt = Value
        End Set
    End Property
    Protected Property Pkeys() As Object()
        Get
            Return mPkeys
        End Get
        Set(ByVal Value As Object())
            mPkeys = Value
        End Set
    End Property
    Protected Property Rows() As System.Data.DataRow()
        Get
            Return mRows
        End Get
        Set(ByVal Value As System.Data.DataRow())
            mRows = Value
        End Set
    End Property

    Protected Property Pos() As Integer
        Get
            Return mPos
        End Get
        Set(ByVal Value As Integer)
            mPos = Value
        End Set
    End Property

    Friend Sub New(ByVal Entity As EntityLevelMetaData, _
                   ByVal Dt As System.Data.DataTable, _
                   ByVal ParentPkey As Long, _
                   ByVal Rows() As System.Data.DataRow)
        mEntity = Entity
        Me.Dt = Dt
        ' The parent key stays in the shared key array, so every later Find made with Pkeys is
        ' confined to this parent.
        Pkeys(0) = ParentPkey
        Me.Rows = Rows
    End Sub
    Public ReadOnly Property ID() As Long
        Get
            Return CType(Item("ID", TypeCode.Int64), Long)
        End Get
    End Property
    Public ReadOnly Property Entity() As EntityLevelMetaData
        Get
            Return mEntity
        End Get
    End Property
    Public ReadOnly Property EntityID() As Long
        Get
            Return CType(Item("EntityID", TypeCode.Int64), Long)
        End Get
    End Property
    Public ReadOnly Property Sequence() As Integer
        Get
            Return CType(Item("Sequence", TypeCode.Int32), Integer)
        End Get
    End Property
    Public ReadOnly Property BaseView() As String
        Get
            Return Trim(CType(Item("BaseView", TypeCode.String), String))
        End Get
    End Property
    Public ReadOnly Property IsEntityBaseView() As Boolean
        Get
            ' Case-insensitive match of the trimmed BaseView column against the entity name, e.g.
            ' "Customer " and "customer" compare equal, which means the default is the entity's
            ' own view.
            Return String.Compare(BaseView, Entity.Name, True) = 0
        End Get
    End Property

    Public ReadOnly Property BaseViewMetaData() As EntityBaseViewMetaData
        Get
            ' The entity's own view is not looked up, so Nothing is returned; any other name is
            ' resolved through the entity's BaseViews collection.
            If IsEntityBaseView Then
                Return Nothing
            Else
                Return mEntity.BaseViews.Item(BaseView)
            End If
        End Get
    End Property
    Public ReadOnly Property DefaultType() As String
        Get
            Return Trim(CType(Item("DefaultType", TypeCode.String), String))
        End Get
    End Property
    Public ReadOnly Property AppliesToViewingSystem() As Boolean
        Get
            Return CType(Item("AppliesToViewingSystem", TypeCode.Boolean), Boolean)
        End Get
    End Property
    Public ReadOnly Property AppliesToFind() As Boolean
        Get
            Return CType(Item("AppliesToFind", TypeCode.Boolean), Boolean)
        End Get
    End Property

End Class
''' <summary>
''' Flyweight list: it inherits the row properties and repositions itself, so each element handed
''' out is this same instance, and a reference kept from an earlier index reads whatever row was
''' selected last.
''' </summary>
Public NotInheritable Class EntityDefaultBaseViewMetaDataList
    Inherits EntityDefaultBaseViewMetaData
    Implements System.Collections.IEnumerable
    Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Dim enumerator As EntityDefaultBaseViewMetaDataEnumerator = New EntityDefaultBaseViewMetaDataEnumerator(Me)
        Return CType(enumerator, System.Collections.IEnumerator)
    End Function
    Public ReadOnly Property Count() As Integer
        Get
            ' An empty Rows array has upper bound -1, giving 0; three rows give 2 + 1 = 3.
            Return Rows.GetUpperBound(0) + 1
        End Get
    End Property
    Default Public ReadOnly Property Item(ByVal Index As Integer) As EntityDefaultBaseViewMetaData
        Get
            ' An index past the end yields Nothing and leaves CurrentRow unchanged.
            If Index <= Rows.GetUpperBound(0) Then
                CurrentRow = Rows(Index)
                Return Me
            Else
                Return Nothing
            End If
        End Get
    End Property
    Friend Sub New(ByVal Entity As EntityLevelMetaData, _
                   ByVal Dt As System.Data.DataTable, _
                   ByVal ParentPkey As Long, _
                   ByVal Rows() As System.Data.DataRow)
        MyBase.New(Entity, Dt, ParentPkey, Rows)
    End Sub
End Class

Class EntityDefaultBaseViewMetaDataEnumerator
    Implements System.Collections.IEnumerator
    Private mEnumerationOf As Zallevia.Framework.BusinessLogic.EntityDefaultBaseViewMetaDataList
    Private CollectionIndex As Integer = -1
    Friend Sub New(ByVal collectionToEnumerate As Zallevia.Framework.BusinessLogic.EntityDefaultBaseViewMetaDataList)
        mEnumerationOf = collectionToEnumerate
    End Sub

    Public ReadOnly Property Current() As Object Implements System.Collections.IEnumerator.Current
        Get
            Return mEnumerationOf.Item(CollectionIndex)
        End Get
    End Property

    Public Function MoveNext() As Boolean Implements System.Collections.IEnumerator.MoveNext
        ' With Count 3 the index goes from -1 to 0, 1 and 2; the fourth call fails, and Reset puts
        ' the index back to -1, so a later pass starts again at the first row.
        If CollectionIndex + 1 < mEnumerationOf.Count Then
            CollectionIndex += 1
            Return True
        Else
            Reset()
            Return False
        End If
    End Function
    Public Sub Reset() Implements System.Collections.IEnumerator.Reset
        CollectionIndex = -1
    End Sub


End Class
