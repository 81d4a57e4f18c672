Option Strict On
Imports System.Data

Public NotInheritable Class EntityBaseViewMetaDataList
    Inherits EntityBaseViewMetaData
    Implements System.Collections.IEnumerable


    Friend Sub New(ByVal Entity As EntityLevelMetaData, ByVal Dt As DataTable, ByVal ParentPkey As Long, ByVal Rows() As DataRow)
        MyBase.New(Entity, Dt, ParentPkey, Rows)
    End Sub

    ''' <summary>
    ''' returns an enumerator by which to iterate over our metadata collection.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Return New EntityBaseViewMetaDataEnumerator(Me)
    End Function


    ''' <summary>
    ''' returns the number of rows in the collection
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Count() As Integer
        Get
            ' GetUpperBound(0) is -1 for an empty array, so Count is 0. For example, with 3
            ' rows it is 2 + 1 = 3.
            Return Rows.GetUpperBound(0) + 1
        End Get
    End Property

    ''' <summary>
    ''' allows indexing from EntityBaseViewMetaDataList(Index)
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Default Public Overloads ReadOnly Property Item(ByVal Index As Integer) As EntityBaseViewMetaData
        Get
            ' Only the upper bound is checked. A negative index reaches Rows(Index) and throws
            ' IndexOutOfRangeException. Past the end, CurrentRow is left unchanged.
            If Index <= Rows.GetUpperBound(0) Then
                ' set currentrow
                CurrentRow = Rows(Index)
            Else
                Return Nothing
            End If
            ' Every indexer returns this same instance after moving CurrentRow. A reference
            ' kept from an earlier call follows later moves.
            Return Me
        End Get
    End Property

    ''' <summary>
    ''' allows indexing from EntityBaseViewMetaDataList(Name)
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Default Public Overloads ReadOnly Property Item(ByVal Name As String) As EntityBaseViewMetaData
        Get

            'get the row
            Pkeys(1) = Name
            ' Rows.Find needs a primary key on Dt and throws MissingPrimaryKeyException
            ' without one. On a miss, CurrentRow becomes Nothing, unlike ItemByBaseView, which
            ' leaves it unchanged.
            CurrentRow = Dt.Rows.Find(Pkeys)

            If CurrentRow Is Nothing Then
                Return Nothing
            End If
            Return Me
        End Get
    End Property

    ''' <summary>
    ''' Allows indexing from object(BaseViewName)
    ''' </summary>
    ''' <param name="BaseView">The BaseView of the record or view</param>
    ''' <value></value>
    ''' <returns>Returns this object if the base view was found in the collection, 
    ''' Nothing if the base view was not found.  Note that if the base view is found,
    ''' then the CurrentRow in the EntityBaseViewMetadatList object will be set to the 
    ''' correct record.  </returns>
    ''' <remarks></remarks>
    Public ReadOnly Property ItemByBaseView(ByVal BaseView As String) As EntityBaseViewMetaData
        Get
            Dim dr As DataRow
            Dim bFound As Boolean = False

            ' The loop does not stop at a match, so when several rows share a base view, the
            ' last one wins. The comparison ignores case.
            For Each dr In Rows
                If String.Compare(dr(FLD_BASEVIEW).ToString, BaseView, True) = 0 Then
                    CurrentRow = dr
                    bFound = True
                End If
            Next

            If bFound = False Then
                Return Nothing
            End If
            Return Me

        End Get
    End Property

End Class

''' <summary>
''' enumerates the rows of an EntityBaseViewMetaDataList
''' </summary>
''' <remarks></remarks>
Friend Class EntityBaseViewMetaDataEnumerator
    Implements System.Collections.IEnumerator

    Private m_Collection As Zallevia.Framework.BusinessLogic.EntityBaseViewMetaDataList
    ''' <summary>
    ''' -1 sits before the first row; MoveNext must run before Current is read.
    ''' </summary>
    Private m_Index As Integer = -1 ' set the initial v. before the first record

    Friend Sub New(ByVal collectionToEnumerate As Zallevia.Framework.BusinessLogic.EntityBaseViewMetaDataList)
        Me.m_Collection = collectionToEnumerate
    End Sub

    Public ReadOnly Property Current() As Object Implements System.Collections.IEnumerator.Current
        Get
            ' Reading Current before MoveNext uses index -1, which throws. Each read also moves
            ' the list's CurrentRow and returns the list itself, not a separate row object.
            Return Me.m_Collection.Item(Me.m_Index)
        End Get
    End Property

    Public Function MoveNext() As Boolean Implements System.Collections.IEnumerator.MoveNext
        If Me.m_Index + 1 < Me.m_Collection.Count Then
            ' bump the current index up by one
            Me.m_Index += 1
            ' indicate that we have successfully moved to the next record
            Return True
        Else
            ' After the last row, the index is reset, so a further MoveNext starts again from the
            ' first row instead of staying at the end.
            Reset() ' reset our index
            Return False
        End If
    End Function

    Public Sub Reset() Implements System.Collections.IEnumerator.Reset
        Me.m_Index = -1
    End Sub
End Class
