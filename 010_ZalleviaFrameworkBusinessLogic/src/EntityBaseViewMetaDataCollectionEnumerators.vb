' Turns the record wrappers into indexable, enumerable lists, where each list class is itself a
' single record object whose current row is moved by its Item indexer. Count is taken from the
' length of the Rows array the list was given. Each enumerator walks indexes 0 to Count - 1 and
' returns the list through Item. For Each therefore hands back the same object every time,
' positioned on the next row. The field list can also find a record by name, pairing it with the
' parent key already stored in key slot 0.
#Region "EntityBaseViewFieldMetaDataList"

''' <summary>
''' Sealed list of field records. Because it inherits the record type, the list itself acts as
''' whichever field it was last positioned on.
''' </summary>
Public NotInheritable Class EntityBaseViewFieldMetaDataList
    Inherits EntityBaseViewFieldMetaData
    Implements IEnumerable
    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return New FieldMetaDataEnumerator(Me)
    End Function

    ''' <summary>
    ''' GetUpperBound(0) is -1 for an empty array, so a view with no fields gives Count 0.
    ''' </summary>
    Public ReadOnly Property Count() As Integer
        Get
            Return Rows.GetUpperBound(0) + 1
        End Get
    End Property

    ''' <summary>
    ''' Callers must pass an index of 0 or more. Past the last row the result is Nothing and
    ''' CurrentRow is left unchanged. The returned object is the list itself, so a = list(0)
    ''' followed by b = list(1) leaves a.Name reading row 1, because a and b are one object.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal Index As Integer) As EntityBaseViewFieldMetaData
        Get
            If Index <= Rows.GetUpperBound(0) Then
                ' Set the "live" dataset to this record.
                CurrentRow = Rows(Index)
                Return Me
            Else
                Return Nothing
            End If
        End Get
    End Property

    ' Find a record searching for the given string.
    ' Returns NULL if not found.
    Default Public ReadOnly Property Item(ByVal Name As String) As EntityBaseViewFieldMetaData
        Get
            ' For performance work with the raw arrays and objects (so we don't
            ' generate excessive garbage).

            ' Prepare the keys (parameter array).
            Pkeys(1) = Name

            ' Make the record "live" (copy it into our DataRow).
            CurrentRow = Dt.Rows.Find(Pkeys)

            ' If the record was found, return "Me" otherwise return NULL.
            If CurrentRow Is Nothing Then Return Nothing Else Return Me
        End Get

    End Property

    ' The sub classes need a special constructor.
    Friend Sub New( _
                        ByVal EntityBaseView As EntityBaseViewMetaData, _
                        ByVal Dt As DataTable, _
                        ByVal ParentPkey As Long, _
                        ByVal Rows() As DataRow _
                        )
        ' The view's ID arrives as ParentPkey and fills key slot 0, which the name lookup pairs
        ' with the name in slot 1 to search Dt. That table's primary key must therefore be two
        ' columns, parent key first and name second. An unmatched name leaves CurrentRow as
        ' Nothing.
        MyBase.New(EntityBaseView, Dt, ParentPkey, Rows)
    End Sub
End Class
#End Region

#Region "EntityBaseViewFilterMetaDataList"

''' <summary>
''' Positioning list for filter records. It works like the field list but has no lookup by name.
''' </summary>
Public NotInheritable Class EntityBaseViewFilterMetaDataList
    Inherits EntityBaseViewFilterMetaData
    Implements IEnumerable
    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return New FilterMetaDataEnumerator(Me)
    End Function

    Public ReadOnly Property Count() As Integer
        Get
            Return Rows.GetUpperBound(0) + 1
        End Get
    End Property

    ''' <summary>
    ''' Same bounds rule and shared-object behaviour as the field list's index lookup.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal Index As Integer) As EntityBaseViewFilterMetaData
        Get
            If Index <= Rows.GetUpperBound(0) Then
                ' Set the "live" dataset to this record.
                CurrentRow = Rows(Index)
                Return Me
            Else
                Return Nothing
            End If
        End Get
    End Property

    ' The sub classes need a special constructor.
    Friend Sub New( _
                        ByVal EntityBaseView As EntityBaseViewMetaData, _
                        ByVal Dt As DataTable, _
                        ByVal ParentPkey As Long, _
                        ByVal Rows() As DataRow _
                        )
        MyBase.New(EntityBaseView, Dt, ParentPkey, Rows)
    End Sub
End Class
#End Region

#Region "EntityBaseViewGroupPermissionMetaDataList"

''' <summary>
''' Positioning list for group permission records, indexed and counted the same way as the filter
''' list.
''' </summary>
Public NotInheritable Class EntityBaseViewGroupPermissionMetaDataList
    Inherits EntityBaseViewGroupPermissionMetaData
    Implements IEnumerable
    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return New GroupPermissionMetaDataEnumerator(Me)
    End Function

    Public ReadOnly Property Count() As Integer
        Get
            Return Rows.GetUpperBound(0) + 1
        End Get
    End Property

    Default Public ReadOnly Property Item(ByVal Index As Integer) As EntityBaseViewGroupPermissionMetaData
        Get
            If Index <= Rows.GetUpperBound(0) Then
                ' Set the "live" dataset to this record.
                CurrentRow = Rows(Index)
                Return Me
            Else
                Return Nothing
            End If
        End Get
    End Property

    ' The sub classes need a special constructor.
    Friend Sub New( _
                        ByVal EntityBaseView As EntityBaseViewMetaData, _
                        ByVal Dt As DataTable, _
                        ByVal ParentPkey As Long, _
                        ByVal Rows() As DataRow _
                        )
        MyBase.New(EntityBaseView, Dt, ParentPkey, Rows)
    End Sub
End Class
#End Region

#Region "EntityBaseViewUserPermissionMetaDataList"

''' <summary>
''' Positioning list for user permission records, indexed and counted the same way as the filter
''' list.
''' </summary>
Public NotInheritable Class EntityBaseViewUserPermissionMetaDataList
    Inherits EntityBaseViewUserPermissionMetaData
    Implements IEnumerable
    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return New UserPermissionMetaDataEnumerator(Me)
    End Function

    Public ReadOnly Property Count() As Integer
        Get
            Return Rows.GetUpperBound(0) + 1
        End Get
    End Property

    Default Public ReadOnly Property Item(ByVal Index As Integer) As EntityBaseViewUserPermissionMetaData
        Get
            If Index <= Rows.GetUpperBound(0) Then
                ' Set the "live" dataset to this record.
                CurrentRow = Rows(Index)
                Return Me
            Else
                Return Nothing
            End If
        End Get
    End Property

    ' The sub classes need a special constructor.
    Friend Sub New( _
                        ByVal EntityBaseView As EntityBaseViewMetaData, _
                        ByVal Dt As DataTable, _
                        ByVal ParentPkey As Long, _
                        ByVal Rows() As DataRow _
                        )
        MyBase.New(EntityBaseView, Dt, ParentPkey, Rows)
    End Sub
End Class
#End Region

''' <summary>
''' Enumerates a field list by index. It holds no row of its own, so the list's position is the only
''' state that Current reflects.
''' </summary>
Friend Class FieldMetaDataEnumerator
    Implements IEnumerator
    Private collection As Zallevia.Framework.BusinessLogic.EntityBaseViewFieldMetaDataList
    ''' <summary>
    ''' -1 means before the first row. Current is only valid after MoveNext has returned True, since
    ''' Item(-1) would index Rows(-1).
    ''' </summary>
    Private index As Integer = -1

    Friend Sub New(ByVal collectionToEnumerate As Zallevia.Framework.BusinessLogic.EntityBaseViewFieldMetaDataList)
        collection = collectionToEnumerate
    End Sub

    ''' <summary>
    ''' Goes through the list's Item indexer on each access, which moves the list's current row. A
    ''' nested loop over the same list therefore moves the outer loop's record too.
    ''' </summary>
    Public ReadOnly Property Current() As Object Implements IEnumerator.Current
        Get
            Return collection.Item(index)
        End Get
    End Property

    ''' <summary>
    ''' With two rows, successive calls return True at index 0, True at index 1, then False. At that
    ''' point Reset puts index back to -1, so the same enumerator can start over.
    ''' </summary>
    Public Function MoveNext() As Boolean Implements IEnumerator.MoveNext
        If index + 1 < collection.Count Then
            index += 1
            Return True
        Else
            Reset()
            Return False
        End If
    End Function

    Public Sub Reset() Implements IEnumerator.Reset
        index = -1
    End Sub

End Class

''' <summary>
''' Same walking logic as FieldMetaDataEnumerator, applied to a filter list.
''' </summary>
Friend Class FilterMetaDataEnumerator
    Implements IEnumerator
    Private collection As Zallevia.Framework.BusinessLogic.EntityBaseViewFilterMetaDataList
    Private index As Integer = -1

    Friend Sub New(ByVal collectionToEnumerate As Zallevia.Framework.BusinessLogic.EntityBaseViewFilterMetaDataList)
        collection = collectionToEnumerate
    End Sub

    Public ReadOnly Property Current() As Object Implements IEnumerator.Current
        Get
            Return collection.Item(index)
        End Get
    End Property

    Public Function MoveNext() As Boolean Implements IEnumerator.MoveNext
        If index + 1 < collection.Count Then
            index += 1
            Return True
        Else
            Reset()
            Return False
        End If
    End Function

    Public Sub Reset() Implements IEnumerator.Reset
        index = -1
    End Sub

End Class

''' <summary>
''' Same walking logic as FieldMetaDataEnumerator, applied to a group permission list.
''' </summary>
Friend Class GroupPermissionMetaDataEnumerator
    Implements IEnumerator
    Private collection As Zallevia.Framework.BusinessLogic.EntityBaseViewGroupPermissionMetaDataList
    Private index As Integer = -1

    Friend Sub New(ByVal collectionToEnumerate As Zallevia.Framework.BusinessLogic.EntityBaseViewGroupPermissionMetaDataList)
        collection = collectionToEnumerate
    End Sub

    Public ReadOnly Property Current() As Object Implements IEnumerator.Current
        Get
            Return collection.Item(index)
        End Get
    End Property

    Public Function MoveNext() As Boolean Implements IEnumerator.MoveNext
        If index + 1 < collection.Count Then
            index += 1
            Return True
        Else
            Reset()
            Return False
        End If
    End Function

    Public Sub Reset() Implements IEnumerator.Reset
        index = -1
    End Sub

End Class

''' <summary>
''' Same walking logic as FieldMetaDataEnumerator, applied to a user permission list.
''' </summary>
Friend Class UserPermissionMetaDataEnumerator
    Implements IEnumerator
    Private collection As Zallevia.Framework.BusinessLogic.EntityBaseViewUserPermissionMetaDataList
    Private index As Integer = -1

    Friend Sub New(ByVal collectionToEnumerate As Zallevia.Framework.BusinessLogic.EntityBaseViewUserPermissionMetaDataList)
        collection = collectionToEnumerate
    End Sub

    Public ReadOnly Property Current() As Object Implements IEnumerator.Current
        Get
            Return collection.Item(index)
        End Get
    End Property

    Public Function MoveNext() As Boolean Implements IEnumerator.MoveNext
        If index + 1 < collection.Count Then
            index += 1
            Return True
        Else
            Reset()
            Return False
        End If
    End Function

    Public Sub Reset() Implements IEnumerator.Reset
        index = -1
    End Sub

End Class
