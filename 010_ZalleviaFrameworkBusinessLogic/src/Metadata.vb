''' <summary>
''' Sealed class to store a grouping of valid values, description and related meta data
''' for a given entity field.  
''' The class has a constructor that accepts information related to an entity field
''' and populates the object.
''' </summary>
''' <remarks>
''' Note that the class derives from the abstract base class EntityFieldValueMetaData.
''' </remarks>
''' <example>
''' <code language="Visual Basic">
''' ' Create an entity 
''' dim MyEntity as BusinessLogic.EntityInfo
''' dim MyFieldName as string
''' ' Get data for a given entity and field.  For our example, the field is the Ticket Flag field, which
''' ' accepts values of Open, Closed, and Pending Customer
''' MyFieldName = "ticket flag"
''' MyEntityFieldValueList = MyEntity.Fields(MyFieldName).ValidValues
''' ' display value, sequence number, and whether the value is active or not.
''' Dim MyValue as EntityFieldValueMetaData
''' For Each MyValue in MyEntityFieldValueList 
''' MsgBox (MyValue.Value &amp; "-" &amp; MyValue.Sequence &amp; "-" &amp; MyValue.IsActive)
''' Next 
''' </code>
''' </example>
Public NotInheritable Class EntityFieldValueMetaDataList
    Inherits EntityFieldValueMetaData
    Implements IEnumerable

    Private Property Dt() As DataTable
    ''' <summary>
    ''' Two slots: index 0 holds the parent key and index 1 holds the name being looked up.
    ''' </summary>
    Private Property Pkeys() As Object() = New Object(1) {}
    Private Property Rows() As DataRow()
    Private Property Pos() As Integer = -1

#Region "IEnumerable.GetEnumerator"
    ''' <summary>
    ''' Implementing IEnumerable allows us to use the foreach statement on the collection object.
    ''' </summary>
    ''' <returns>The enumerator</returns>
    Public Function GetEnumerator() As System.Collections.IEnumerator Implements IEnumerable.GetEnumerator
        ' The return statement will create an instance of the EntityFieldValueMetaDataListEnumerator class, passing it a 
        ' reference to the collection on which we're enumerating.
        Return New EntityFieldValueMetaDataListEnumerator(Me)
    End Function
#End Region

    ''' <summary>
    ''' Returns the ID of the entityfields object which relates to the EntityFieldValues of the current object instance
    ''' </summary>
    ''' <value>Long; read-only</value>
    Public ReadOnly Property EntityFieldsID() As Long
        Get
            ' Pkeys(0) holds the parent key given to the constructor. The result is -1 when it
            ' is not numeric, for example Nothing.
            If IsNumeric(Pkeys(0)) Then
                Return CLng(Pkeys(0))
            Else
                ' The Integer -1 widens to Long -1.
                Return CInt(-1)
            End If
        End Get
    End Property

    ''' <summary>
    ''' Returns the number of records for EntityFieldValues assigned to the EntityFields record
    ''' </summary>
    ''' <value>Integer; read-only.</value>
    Public ReadOnly Property Count() As Integer
        Get
            ' GetUpperBound(0) is -1 for an empty array, so an empty list has Count 0. Three
            ' rows give 2 + 1 = 3.
            Return Rows.GetUpperBound(0) + 1
        End Get
    End Property

    ''' <summary>
    ''' Allows the index to a specific EntityFieldValue to be accessed. 
    ''' </summary>
    ''' <param name="Index"></param>
    ''' <value>EntityFieldValueMetaData; read-only.</value>
    Default Public ReadOnly Property Item(ByVal Index As Integer) As EntityFieldValueMetaData
        Get
            ' Indexes above the last row return Nothing. Valid positions are 0 to Count - 1.
            If Index <= (Rows.GetUpperBound(0)) Then
                ' The list is a cursor over its rows. Indexing moves CurrentRow and returns
                ' this same object, so every item handed out is one instance. After a =
                ' list(0) and b = list(1), a.Value also reads row 1, so copy values out before
                ' indexing again.
                CurrentRow = Rows(Index)
                Return Me
            Else
                Return Nothing
            End If
        End Get
    End Property

    ''' <summary>
    ''' Allows the name of the EntityFieldValue to be accessed. 
    ''' </summary>
    ''' <param name="Name"></param>
    ''' <value>EntityFieldValueMetaData; read-only.</value>
    Default Public ReadOnly Property Item(ByVal Name As String) As EntityFieldValueMetaData
        Get
            ' Pkeys is kept between calls. Each lookup overwrites the name slot and leaves the
            ' parent key from the constructor in place.
            Pkeys(1) = Name
            ' Find treats the parent key and the name as one composite key, so Dt must have a
            ' two-column primary key in that order, or DataRowCollection.Find throws. The
            ' search covers all of Dt, not just Rows, and only Pkeys(0) narrows it to this
            ' parent. On no match CurrentRow is set to Nothing, so the row selected before is
            ' lost.
            CurrentRow = Dt.Rows.Find(Pkeys)
            If CurrentRow Is Nothing Then Return Nothing Else Return Me
        End Get
    End Property

    Friend Sub New(ByVal Dt As DataTable, ByVal ParentPkey() As Long, ByVal Rows() As DataRow)
        Me.Dt = Dt
        ' Only the first element of ParentPkey is used. It becomes the fixed first part of
        ' every name lookup.
        Pkeys(0) = ParentPkey(0)
        Me.Rows = Rows
    End Sub

End Class

''' <summary>
''' Row accessors for the value list. They read whatever CurrentRow the list selected last.
''' </summary>
Public MustInherit Class EntityFieldValueMetaData
    Inherits ReadDataRow

    'CONSTRUCTORS ********************************************

    Friend Sub New()

    End Sub

    Public ReadOnly Property Sequence() As Integer
        Get
            Return CInt(Item("sequence", TypeCode.Int32))
        End Get
    End Property
    Public ReadOnly Property Value() As String
        Get
            ' Text columns come back with leading and trailing spaces removed.
            Return Trim(Item("value", TypeCode.String))
        End Get
    End Property
    Public ReadOnly Property Description() As String
        Get
            Return Trim(Item("description", TypeCode.String))
        End Get
    End Property

    Public ReadOnly Property DisplayFields() As String
        Get
            Return Trim(Item("displayfields", TypeCode.String))
        End Get
    End Property

    Public ReadOnly Property WhereClause() As String
        Get
            Return Trim(Item("whereclause", TypeCode.String))
        End Get
    End Property

    Public ReadOnly Property OrderBy() As String
        Get
            Return Trim(Item("orderby", TypeCode.String))
        End Get
    End Property
End Class

''' <summary>
''' Each enumerator keeps its own Position, but all reads go through the collection's single cursor.
''' </summary>
Friend Class EntityFieldValueMetaDataListEnumerator
    Implements IEnumerator

    Private Collection As Zallevia.Framework.BusinessLogic.EntityFieldValueMetaDataList
    Private Position As Integer = -1

    Friend Sub New(ByVal collectionToEnumerate As Zallevia.Framework.BusinessLogic.EntityFieldValueMetaDataList)
        Collection = collectionToEnumerate
    End Sub

    Public ReadOnly Property Current() As Object Implements IEnumerator.Current
        Get
            ' Current returns the shared cursor object, moved to Position. Nested loops over the
            ' same list move one CurrentRow, so the outer loop's item ends up reading the inner
            ' loop's row. Current is only valid after MoveNext has returned True.
            Return Collection(Position)
        End Get
    End Property

    Public Function MoveNext() As Boolean Implements IEnumerator.MoveNext
        ' Count is read again on each call. With Count 3, Position steps through 0, 1 and 2, and
        ' the fourth call returns False.
        If Position + 1 < Collection.Count Then
            Position = Position + 1
            Return True
        End If
        ' At the end the position goes back to -1, so another MoveNext starts over at the first
        ' item instead of returning False again.
        Reset()
        Return False
    End Function

    Public Sub Reset() Implements IEnumerator.Reset
        Position = -1
    End Sub
End Class

''' <summary>
''' Dynamic Sharing Relationship (EntityFlowdownFields) meta data collection.
''' </summary>
Public NotInheritable Class DynamicSharingRelationshipMetaDataList
    Inherits DynamicSharingRelationshipMetaData
    Implements IEnumerable

    Private Property Dt() As DataTable
    Private Property Pkeys() As Object() = New Object(1) {}
    Private Property Rows() As DataRow()
    Private Property Pos() As Integer = -1

#Region "IEnumerable.GetEnumerator"
    ''' <summary>
    ''' Implementing IEnumerable allows us to use the foreach statement on the collection object.
    ''' </summary>
    ''' <returns>The enumerator</returns>
    Public Function GetEnumerator() As System.Collections.IEnumerator Implements IEnumerable.GetEnumerator
        ' The return statement will create an instance of the DynamicSharingRelationshipMetaDataListEnumerator class, passing it a 
        ' reference to the collection on which we're enumerating.
        Return New DynamicSharingRelationshipMetaDataListEnumerator(Me)
    End Function
#End Region

    ''' <summary>
    ''' Returns the ID of the entitydflowdownfields object which relates to the Dynamic Sharing Relationships of the
    ''' current object instance
    ''' </summary>
    ''' <value>Long; read-only</value>
    Public ReadOnly Property EntityFieldsID() As Long
        Get
            If IsNumeric(Pkeys(0)) Then
                Return CLng(Pkeys(0))
            Else
                Return CInt(-1)
            End If
        End Get
    End Property

    ''' <summary>
    ''' Returns the number of records for the Dynamic Sharing Relationships assigned to the Entity record
    ''' </summary>
    ''' <value>Integer; read-only.</value>
    Public ReadOnly Property Count() As Integer
        Get
            ' An empty Rows array gives 0.
            Return Rows.GetUpperBound(0) + 1
        End Get
    End Property

    ''' <summary>
    ''' Allows the index to a specific entityflowdownfields record to be accessed. 
    ''' </summary>
    ''' <param name="Index"></param>
    ''' <value>DynamicSharingRelationshipMetaData; read-only.</value>
    Default Public ReadOnly Property Item(ByVal Index As Integer) As DynamicSharingRelationshipMetaData
        Get
            If Index <= (Rows.GetUpperBound(0)) Then
                ' Works as a cursor, as in EntityFieldValueMetaDataList: this one object is
                ' returned for every index, so an earlier item follows the latest row.
                CurrentRow = Rows(Index)
                Return Me
            Else
                Return Nothing
            End If
        End Get
    End Property

    ''' <summary>
    ''' Allows the name of the EntityFlowdownFields record to be accessed.  The pertinent RelatedEntity items
    ''' can then be accessed.
    ''' </summary>
    ''' <param name="Name"></param>
    ''' <value>DynamicSharingRelationshipMetaData; read-only.</value>
    Default Public ReadOnly Property Item(ByVal Name As String) As DynamicSharingRelationshipMetaData
        Get
            Pkeys(1) = Name
            ' Needs a two-column primary key of parent key then name on Dt. A miss sets
            ' CurrentRow to Nothing and returns Nothing.
            CurrentRow = Dt.Rows.Find(Pkeys)
            If CurrentRow Is Nothing Then Return Nothing Else Return Me
        End Get
    End Property

    Friend Sub New(ByVal Dt As DataTable, ByVal ParentPkey() As Long, ByVal Rows() As DataRow)
        Me.Dt = Dt
        Pkeys(0) = ParentPkey(0)
        Me.Rows = Rows
    End Sub

End Class

Public MustInherit Class DynamicSharingRelationshipMetaData
    Inherits ReadDataRow

    'CONSTRUCTORS ********************************************

    Friend Sub New()

    End Sub

    ''' <summary>
    ''' Gets a value that indicates the sequence number for the entity being called.
    ''' </summary>
    ''' <value>Integer; Read-only</value>
    Public ReadOnly Property Sequence() As Integer
        Get
            Return CInt(Item("sequence", TypeCode.Int32))
        End Get
    End Property

    ''' <summary>
    ''' Gets the related entity information.
    ''' </summary>
    ''' <value>String</value>
    Public ReadOnly Property RelatedEntity() As String
        Get
            Return Trim(Item("relatedentity", TypeCode.String))
        End Get
    End Property

    ''' <summary>
    ''' Gets the related entity field information.
    ''' </summary>
    ''' <value>String</value>
    Public ReadOnly Property RelatedEntityField() As String
        Get
            Return Trim(Item("relatedentityfield", TypeCode.String))
        End Get
    End Property

    ''' <summary>
    ''' Gets the flowdown filter for the relationship.
    ''' </summary>
    ''' <value>String</value>
    Public ReadOnly Property DynamicFlowdownFilter() As String
        Get
            Return Trim(Item("dynamicflowdownfilter", TypeCode.String))
        End Get
    End Property
End Class

Friend Class DynamicSharingRelationshipMetaDataListEnumerator
    Implements IEnumerator

    Private Collection As Zallevia.Framework.BusinessLogic.DynamicSharingRelationshipMetaDataList
    Private Position As Integer = -1

    Friend Sub New(ByVal collectionToEnumerate As Zallevia.Framework.BusinessLogic.DynamicSharingRelationshipMetaDataList)
        Collection = collectionToEnumerate
    End Sub

    Public ReadOnly Property Current() As Object Implements IEnumerator.Current
        Get
            ' Returns the shared cursor, so nested loops over the same list interfere.
            Return Collection(Position)
        End Get
    End Property

    Public Function MoveNext() As Boolean Implements IEnumerator.MoveNext
        If Position + 1 < Collection.Count Then
            Position = Position + 1
            Return True
        End If
        ' Resetting at the end means a later MoveNext starts again at the first relationship.
        Reset()
        Return False
    End Function

    Public Sub Reset() Implements IEnumerator.Reset
        Position = -1
    End Sub
End Class

''' <summary>
''' Meta data collection for the EntityFullTextIndexFilter objects
''' </summary>
Public NotInheritable Class EntityFullTextIndexFilterList
    Inherits EntityFullTextIndexFilterMetaData
    Implements IEnumerable

#Region "IEnumerable.GetEnumerator"
    ''' <summary>
    ''' Implementing IEnumerable allows us to use the foreach statement on the collection object.
    ''' </summary>
    ''' <returns>The enumerator</returns>
    Public Function GetEnumerator() As System.Collections.IEnumerator Implements IEnumerable.GetEnumerator
        ' The return statement will create an instance of the EntityFullTextIndexFilterListEnumerator class, passing it a 
        ' reference to the collection on which we're enumerating.
        Return New EntityFullTextIndexFilterListEnumerator(Me)
    End Function
#End Region

    Public ReadOnly Property Count() As Integer
        Get
            Return Rows.GetUpperBound(0) + 1
        End Get
    End Property

    Default Public ReadOnly Property Item(ByVal Index As Integer) As EntityFullTextIndexFilterMetaData
        Get
            If Index <= Rows.GetUpperBound(0) Then
                ' Moves the shared cursor held in the base class and returns this same object.
                CurrentRow = Rows(Index)
                Return Me
            Else
                Return Nothing
            End If
        End Get
    End Property

    Default Public ReadOnly Property Item(ByVal Name As String) As EntityFullTextIndexFilterMetaData
        Get
            Pkeys(1) = Name
            ' Dt needs a primary key of parent key then name. Pkeys(0) is the single Long
            ' passed to the constructor.
            CurrentRow = Dt.Rows.Find(Pkeys)
            If CurrentRow Is Nothing Then Return Nothing Else Return Me
        End Get
    End Property

    Friend Sub New _
           (ByVal Entity As EntityLevelMetaData, ByVal Dt As DataTable, _
            ByVal ParentPkey As Long, ByVal Rows() As DataRow)
        ' All state lives in the base class, which stores the table, key and rows for indexing
        ' and name lookup.
        MyBase.New(Entity, Dt, ParentPkey, Rows)
    End Sub
End Class

Friend Class EntityFullTextIndexFilterListEnumerator
    Implements IEnumerator

    Private Collection As Zallevia.Framework.BusinessLogic.EntityFullTextIndexFilterList
    Private Position As Integer = -1

    Friend Sub New(ByVal collectionToEnumerate As Zallevia.Framework.BusinessLogic.EntityFullTextIndexFilterList)
        Collection = collectionToEnumerate
    End Sub

    Public ReadOnly Property Current() As Object Implements IEnumerator.Current
        Get
            ' Every item from this enumerator is the same object, moved to the current row.
            Return Collection(Position)
        End Get
    End Property

    Public Function MoveNext() As Boolean Implements IEnumerator.MoveNext
        If Position + 1 < Collection.Count Then
            Position = Position + 1
            Return True
        End If
        ' After the last filter the enumerator rewinds, so calling MoveNext again starts over.
        Reset()
        Return False
    End Function

    Public Sub Reset() Implements IEnumerator.Reset
        Position = -1
    End Sub
End Class

''' <summary>
''' Base for the full-text filter list. The table, key slots and rows are Protected so
''' EntityFullTextIndexFilterList can index and look up by name. Unlike the other lists, the
''' parent key arrives as a single Long, not an array.
''' </summary>
Public MustInherit Class EntityFullTextIndexFilterMetaData
    Inherits ReadDataRow

    Private mEntity As EntityLevelMetaData
    Protected Property Dt() As DataTable
    Protected Property Pkeys() As Object() = New Object(1) {}
    Protected Property Rows() As DataRow()
    Protected Property Pos() As Integer = -1
    Friend Sub New(ByVal Entity As EntityLevelMetaData, ByVal Dt As DataTable, ByVal ParentPkey As Long, ByVal Rows() As DataRow)
        mEntity = Entity
        Me.Dt = Dt
        ' The parent key fills slot 0 once. Name lookups only replace slot 1.
        Pkeys(0) = ParentPkey
        Me.Rows = Rows
    End Sub

    Public ReadOnly Property ID() As Long
        Get
            Return Item("ID", TypeCode.Int64)
        End Get
    End Property

    ''' <summary>
    ''' Refers to the entity level meta data object that owns the filter.
    ''' </summary>
    Public ReadOnly Property Entity() As EntityLevelMetaData
        Get
            ' The owning entity given at construction. It stays the same when the current row
            ' changes.
            Return mEntity
        End Get
    End Property

    ''' <summary>
    ''' Gets the ID of the entity of the filter.
    ''' </summary>
    ''' <value>Long; read-only.</value>
    Public ReadOnly Property EntityID() As Long
        Get
            Return Item("EntityID", TypeCode.Int64)
        End Get
    End Property

    ''' <summary>
    ''' Gets the sequence of the filter.
    ''' </summary>
    ''' <value>Integer; read-only.</value>
    Public ReadOnly Property Sequence() As Integer
        Get
            Return CInt(Item("sequence", TypeCode.Int32))
        End Get
    End Property

    ''' <summary>Gets the full text index ID.
    ''' 
    ''' Filters are used during the execution of a text seach and allow for the assignment of
    ''' fixed filter parameters.  Filters are initial ly defined
    ''' as fields within an entity.  If a field is found to frequently be used as a search parameter, it can be 
    ''' further defined as a parameter in the execution of the full text search query, thereby decreasing the number of search 
    ''' results and increasing the perceived performance of the text search.
    ''' </summary>
    Public ReadOnly Property FullTextIndexID() As Long
        Get
            Return Item("FullTextIndexID", TypeCode.Int64)
        End Get
    End Property

    ''' <summary>
    ''' Gets the name of the full text index associated with the filter.
    ''' </summary>
    Public ReadOnly Property FullTextIndex() As String
        Get
            Return Trim(Item("fulltextindex", TypeCode.String))
        End Get
    End Property

    ''' <summary>
    ''' Gets name of the entity associated with the full text index.
    ''' </summary>
    Public ReadOnly Property FullTextIndexEntity() As String
        Get
            Return Trim(Item("fulltextindexentity", TypeCode.String))
        End Get
    End Property

    ''' <summary>
    ''' Gets name of the  indexed view that is associated with the full text index created on the indexed view.
    ''' </summary>
    Public ReadOnly Property IndexedView() As String
        Get
            Return Trim(Item("indexedview", TypeCode.String))
        End Get
    End Property

    ''' <summary>
    ''' Gets name of the  database in which the indexed view resides that is associated with the full text index created on the indexed view.
    ''' </summary>
    Public ReadOnly Property IndexedViewDatabase() As String
        Get
            Return Trim(Item("indexedviewdatabase", TypeCode.String))
        End Get
    End Property

    ''' <summary>
    ''' Display name of the filter.
    ''' </summary>
    ''' <value>String</value>
    Public ReadOnly Property DisplayName() As String
        Get
            Return Trim(Item("DisplayName", TypeCode.String))

        End Get
    End Property

    ''' <summary>
    ''' Gets the ID of the culture string for the display name.
    ''' </summary>
    Public ReadOnly Property DisplayNameCultureStringID() As Long
        Get
            Return Item("DisplayNameCultureStringID", TypeCode.Int64)
        End Get
    End Property

    ''' <summary>
    ''' Gets the display name for the given culture.
    ''' </summary>
    Public ReadOnly Property DisplayNameWithCulture(ByVal CultureID As Long, ByVal UserCredentials As Zallevia.Framework.DataServices.UserCredentials) As String
        Get
            ' Passes the culture string ID, the requested culture and the untranslated
            ' DisplayName to the culture lookup.
            Return CultureUtility.GetDisplayNameWithCulture(Me.DisplayNameCultureStringID, CultureID, Me.DisplayName, UserCredentials)
        End Get
    End Property

    ''' <summary>
    ''' Description of the filter
    ''' </summary>
    ''' <value>String</value>
    Public ReadOnly Property Description() As String
        Get
            Return Trim(Item("description", TypeCode.String))
        End Get
    End Property

    ''' <summary>
    ''' Gets the ID of the culture string for the description.
    ''' </summary>
    ''' <value>Long</value>
    Public ReadOnly Property DescriptionCultureStringID() As Long
        Get
            Return Item("DescriptionCultureStringID", TypeCode.Int64)
        End Get
    End Property

    ''' <summary>
    ''' Description of the filter for the given culture
    ''' </summary>
    ''' <value>String</value>
    Public ReadOnly Property DescriptionWithCulture(ByVal CultureID As Long, ByVal UserCredentials As Zallevia.Framework.DataServices.UserCredentials) As String
        Get
            ' Uses the same culture lookup as DisplayNameWithCulture, but with the
            ' description's culture string ID and text.
            Return CultureUtility.GetDisplayNameWithCulture(Me.DescriptionCultureStringID, CultureID, Me.Description, UserCredentials)
        End Get
    End Property

    ''' <summary>
    ''' This will provide a comma delimited list of fields from the full text index entity to be used for querying. 
    ''' </summary>
    Public ReadOnly Property FullTextIndexSearchFields As String
        Get
            Return Trim(Item("fulltextindexsearchfields", TypeCode.String))
        End Get
    End Property

    ''' <summary>
    '''This will provide a comma delimited list of fields from the related entity under the current search entity.</summary>
    Public ReadOnly Property RelatedEntityFields As String
        Get
            Return Trim(Item("relatedentityfields", TypeCode.String))
        End Get
    End Property

End Class

''' <summary>
''' Meta data collection of entity level objects
''' </summary>
Public NotInheritable Class EntityLevelMetaDataList
    Implements IEnumerable

    Private Property Dt() As DataTable
    Private Property Rows() As DataRow()
    Private Property Pos() As Integer = -1
    Private Property mEntity() As EntityLevelMetaData
    Private Property mEntityPos() As Integer = -1
    Private Property mEntityName() As String
    Private mCredentials As Zallevia.Framework.DataServices.UserCredentials

    ''' <summary>
    ''' Returns the number of entities in the entity level collection.
    ''' </summary>
    ''' <value>Integer</value>
    ''' <remarks>Use Me.Count to determine the number of objects in the collection class</remarks>
    Public ReadOnly Property Count() As Integer
        Get
            ' An empty Rows array gives a Count of 0.
            Return Rows.GetUpperBound(0) + 1

        End Get
    End Property

    ''' <summary>
    ''' Accesses a given entity by position.
    ''' </summary>
    ''' <param name="Index"></param>
    ''' <value>EntityLevelMetaData</value>
    Default Public ReadOnly Property Item(ByVal Index As Integer) As EntityLevelMetaData
        Get
            ' Index must be 0 to Count - 1, because Rows(Index) is read without a range check.
            If Index <> mEntityPos Then
                ' Only one EntityLevelMetaData is cached. A new one is built whenever the
                ' index differs from the last one, so repeating an index returns the same
                ' instance and alternating list(0) and list(1) builds a new object each time.
                mEntity = New EntityLevelMetaData(Rows(Index), Dt, mCredentials)
                mEntityPos = Index
                ' Clearing the cached name stops a later name lookup from returning this
                ' entity under the previous entity's name.
                mEntityName = Nothing
            End If
            Return mEntity
        End Get
    End Property

    ''' <summary>
    ''' Accesses a given entity by name
    ''' </summary>
    ''' <param name="Name"></param>
    ''' <value>EntityLevelMetaData</value>
    Default Public ReadOnly Property Item(ByVal Name As String) As EntityLevelMetaData
        Get
            ' Only the most recent name is remembered, so looking up two names in turn
            ' searches the rows each time.
            If Name <> mEntityName Then
                ' Linear search on the Name column, where the first matching row wins. If no
                ' row matches, the loop ends and the property returns Nothing.
                For Pos As Integer = 0 To (Rows.Length - 1)
                    If CStr(Rows(Pos).Item("Name")) = Name Then
                        Dim Result As EntityLevelMetaData = Me(Pos)
                        ' This must run after Me(Pos), because indexing clears mEntityName. In
                        ' the other order the name cache would always be empty.
                        mEntityName = Name
                        Return Result
                    End If
                Next
            Else

                ' The name matches the last successful lookup, so the cached entity is
                ' returned without searching.
                Return mEntity

            End If
        End Get
    End Property

    Friend Sub New _
           (ByVal Rows() As DataRow, ByVal Dt As DataTable, ByVal UserCredential As Zallevia.Framework.DataServices.UserCredentials)
        Me.Dt = Dt
        Me.Rows = Rows
        ' The credentials are handed to every EntityLevelMetaData this list builds.
        mCredentials = UserCredential
    End Sub

#Region "IEnumerable.GetEnumerator"
    ''' <summary>
    ''' Implementing IEnumerable allows us to use the foreach statement on the collection object.
    ''' </summary>
    ''' <returns>The enumerator</returns>
    Public Function GetEnumerator() As System.Collections.IEnumerator Implements IEnumerable.GetEnumerator
        ' The return statement will create an instance of the EntityLevelMetaDataListEnumerator class, passing it a 
        ' reference to the collection on which we're enumerating.
        Return New EntityLevelMetaDataListEnumerator(Me)
    End Function
#End Region

End Class

Friend Class EntityLevelMetaDataListEnumerator
    Implements IEnumerator

    Private Collection As Zallevia.Framework.BusinessLogic.EntityLevelMetaDataList
    Private Position As Integer = -1

    Friend Sub New(ByVal collectionToEnumerate As Zallevia.Framework.BusinessLogic.EntityLevelMetaDataList)
        Collection = collectionToEnumerate
    End Sub

    Public ReadOnly Property Current() As Object Implements IEnumerator.Current
        Get
            ' Unlike the other lists, each new position gets its own EntityLevelMetaData, so items
            ' taken from earlier iterations keep their rows.
            Return Collection(Position)
        End Get
    End Property

    Public Function MoveNext() As Boolean Implements IEnumerator.MoveNext
        If Position + 1 < Collection.Count Then
            Position = Position + 1
            Return True
        End If
        Reset()
        Return False
    End Function

    Public Sub Reset() Implements IEnumerator.Reset
        Position = -1
    End Sub
End Class
