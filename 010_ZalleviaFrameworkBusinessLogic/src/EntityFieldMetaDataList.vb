''' <summary>
''' Lists the field metadata rows of one parent by repositioning this single instance on each access
''' instead of creating an object per field. Rows can be reached by position over the constructor's
''' array, by name through the DataTable's primary key, or with For Each through the enumerator,
''' which indexes by position.
''' </summary>
Public NotInheritable Class EntityFieldMetaDataList
    Inherits EntityFieldMetaData
    Implements System.Collections.IEnumerable
    Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Dim enumerator As EntityFieldMetaDataEnumerator = New EntityFieldMetaDataEnumerator(Me)
        Return enumerator
    End Function
    Public ReadOnly Property Count() As Integer
        Get
            Return Rows.GetUpperBound(0) + 1
        End Get
    End Property
    Default Public ReadOnly Property Item(ByVal Index As Integer) As EntityFieldMetaData
        Get
            If Index <= Rows.GetUpperBound(0) Then
                CurrentRow = Rows(Index)
                Return Me
            Else
                Return Nothing
            End If
        End Get
    End Property
    Default Public ReadOnly Property Item(ByVal Name As String) As EntityFieldMetaData
        Get
            ' The name goes in the second key slot beside the parent key, so Find needs Dt's
            ' primary key to be those two columns in that order.
            Pkeys(1) = Name
            CurrentRow = Dt.Rows.Find(Pkeys)
            ' An unknown name leaves CurrentRow as Nothing, so this instance has no row until
            ' another selection succeeds.
            If CurrentRow Is Nothing Then
                Return Nothing
            Else
                Return Me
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

''' <summary>
''' Current returns the list positioned at CollectionIndex, and MoveNext resets the index to -1 once
''' the end is passed.
''' </summary>
Class EntityFieldMetaDataEnumerator
    Implements System.Collections.IEnumerator
    Private mEnumerationOf As Zallevia.Framework.BusinessLogic.EntityFieldMetaDataList
    Private CollectionIndex As Integer = -1
    Friend Sub New(ByVal collectionToEnumerate As Zallevia.Framework.BusinessLogic.EntityFieldMetaDataList)
        mEnumerationOf = collectionToEnumerate
    End Sub

    Public ReadOnly Property Current() As Object Implements System.Collections.IEnumerator.Current
        Get
            Return mEnumerationOf.Item(CollectionIndex)
        End Get
    End Property

    Public Function MoveNext() As Boolean Implements System.Collections.IEnumerator.MoveNext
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
