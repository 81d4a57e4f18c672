' Wraps rows of an in-memory DataSet as read-only metadata records for an entity base view, its
' fields, its filters, and its group and user permissions. Each wrapper keeps a DataTable, the
' array of DataRows it may be positioned on, and a two-slot key array whose first slot holds the
' parent key. Its properties read columns of the inherited current row by name and type, and most
' text values are trimmed. The view record builds its field and filter lists on demand from
' Tables(5) and Tables(6) of the same DataSet through named relations. It caches each list until
' the view's ID no longer matches, and localized text is resolved through CultureUtility.
Imports Zallevia.Framework.DataServices

''' <summary>
''' Every property reads from the inherited CurrentRow, and nothing in this class sets that row. The
''' same object therefore reports different values whenever whoever owns it moves the current row.
''' </summary>
Public MustInherit Class EntityBaseViewMetaData
    Inherits ReadDataRow


    ''' <summary>
    ''' Table that this record's rows come from. Fields and Filters reach sibling tables through its
    ''' DataSet, so it must belong to one.
    ''' </summary>
    Protected Property Dt() As DataTable
    ''' <summary>
    ''' Two-slot key array at indices 0 and 1. The constructor fills slot 0 with the parent key, and
    ''' slot 1 stays Nothing until a name lookup fills it.
    ''' </summary>
    Protected Property Pkeys() As Object() = New Object(1) {}
    ''' <summary>
    ''' Rows this record may be positioned on, as handed to the constructor.
    ''' </summary>
    Protected Property Rows() As DataRow()
    Protected Property Pos() As Integer = -1
    ''' <summary>
    ''' Cached field list, replaced by Fields when it belongs to a different view ID.
    ''' </summary>
    Protected Property FieldsPtr() As EntityBaseViewFieldMetaDataList
    ''' <summary>
    ''' Cached filter list, replaced by Filters under the same rule as FieldsPtr.
    ''' </summary>
    Protected Property FiltersPtr() As EntityBaseViewFilterMetaDataList
    Private mEntity As EntityLevelMetaData

    ''' <summary>
    ''' Friend, so only this assembly creates records. The parent key is stored boxed in key slot 0,
    ''' the Rows array is held by reference rather than copied, and no current row is chosen here.
    ''' </summary>
    Friend Sub New(ByVal Entity As EntityLevelMetaData, ByVal Dt As DataTable, ByVal ParentPkey As Long, ByVal Rows() As DataRow)
        MyBase.New()
        mEntity = Entity
        Me.Dt = Dt
        Pkeys(0) = ParentPkey
        Me.Rows = Rows
    End Sub


    ''' <summary>
    ''' Primary key of the current view row. Fields and Filters compare it against their cached list
    ''' and pass it to a new list as its parent key.
    ''' </summary>
    Public ReadOnly Property ID() As Long
        Get
            Return Me.Item("ID", TypeCode.Int64)
        End Get
    End Property
    Public ReadOnly Property Entity() As EntityLevelMetaData
        Get
            Return mEntity
        End Get
    End Property

    Public ReadOnly Property EntityID() As Long
        Get
            Return Me.Item("EntityID", TypeCode.Int64)
        End Get
    End Property
    Public ReadOnly Property Sequence() As Integer
        Get
            Return Me.Item("Sequence", TypeCode.Int32)
        End Get
    End Property
    ''' <summary>
    ''' Trimmed so that surrounding spaces in the stored value never reach callers.
    ''' </summary>
    Public ReadOnly Property Name() As String
        Get
            Return Trim(Me.Item("Name", TypeCode.String))
        End Get
    End Property
    Public ReadOnly Property DisplayName() As String
        Get
            Return Trim(Me.Item("DisplayName", TypeCode.String))
        End Get
    End Property

    Public ReadOnly Property DisplayNameCultureStringID() As Long
        Get
            Return Me.Item("DisplayNameCultureStringID", TypeCode.Int64)
        End Get
    End Property

    ''' <summary>
    ''' Default property, so a record can be indexed directly as record(CultureID, UserCredentials).
    ''' The result comes wholly from CultureUtility, which is given the row's culture string ID and
    ''' its trimmed DisplayName.
    ''' </summary>
    Default Public ReadOnly Property DisplayNameWithCulture(ByVal CultureID As Long, ByVal UserCredentials As UserCredentials) As String
        Get
            'Check if a linked id exists or if the display name is the same
            Return CultureUtility.GetDisplayNameWithCulture(DisplayNameCultureStringID, CultureID, DisplayName, UserCredentials)
        End Get
    End Property

    Public ReadOnly Property Description() As String
        Get
            Return Trim(Me.Item("Description", TypeCode.String))
        End Get
    End Property

    Public ReadOnly Property DescriptionCultureStringID() As Long
        Get
            Return Me.Item("DescriptionCultureStringID", TypeCode.Int64)
        End Get
    End Property

    ''' <summary>
    ''' Same CultureUtility routine as DisplayNameWithCulture, but fed the description's string ID
    ''' and text instead of the display name's.
    ''' </summary>
    Public ReadOnly Property DescriptionWithCulture(ByVal CultureID As Long, ByVal UserCredentials As UserCredentials) As String
        Get
            'Check if a linked id exists or if the display name is the same
            Return CultureUtility.GetDisplayNameWithCulture(DescriptionCultureStringID, CultureID, Description, UserCredentials)
        End Get
    End Property

    Public ReadOnly Property LogicString() As String
        Get
            Return Convert.ToString(Me.Item("LogicString", TypeCode.String)).Trim
        End Get
    End Property


    Public ReadOnly Property [BaseView]() As String
        Get
            Return Convert.ToString(Me.Item("BaseView", TypeCode.String)).Trim
        End Get

    End Property

    Public ReadOnly Property [BaseViewSecurity]() As Boolean
        Get
            Return Me.Item("BaseViewSecurity", TypeCode.Boolean)
        End Get

    End Property

    Public ReadOnly Property [BaseViewSQLIsGenerated]() As Boolean
        Get
            Return Me.Item("BaseViewSQLIsGenerated", TypeCode.Boolean)
        End Get

    End Property

    Public ReadOnly Property [BaseViewGrantSQLIsGenerated]() As Boolean
        Get
            Return Me.Item("BaseViewGrantSQLIsGenerated", TypeCode.Boolean)
        End Get

    End Property

    Public ReadOnly Property [BaseViewDatabase]() As String
        Get
            Return Trim(Me.Item("BaseViewDatabase", TypeCode.String))
        End Get

    End Property


    ''' <summary>
    ''' Builds the field list for the current view row on first use and caches it in FieldsPtr.
    ''' Because this object can be moved to another row, the cache is tested against ID on every
    ''' call, and the test reads EntityBaseViewID from whichever field row the list is positioned
    ''' on. For example, a list positioned on a field of view 7 fails the test 7 &lt;&gt; 9 once
    ''' this object sits on view 9, so the list is rebuilt from view 9's children.
    ''' </summary>
    Public ReadOnly Property Fields() As EntityBaseViewFieldMetaDataList
        Get
            ' Return the collection of child records. This puts it in a column of sub lists within this one.
            ' This permits embedding multiple related tables.

            ' See if we already have this collection, and if so check if its the correct sub set 
            If FieldsPtr IsNot Nothing AndAlso FieldsPtr.EntityBaseViewID <> ID Then FieldsPtr = Nothing ' Dump it, its the wrong subset

            If FieldsPtr Is Nothing Then
                ' Need to extract the rows from the child table.
                Dim ParentID As Long = ID
                ' Child rows come from the relation named EntityBaseViewFields on the current row,
                ' while Tables(5) becomes the list's Dt for name lookups. The DataSet must hold
                ' both that relation and the field table at index 5. A view with no fields gets an
                ' empty array and so a list with Count 0.
                FieldsPtr = New EntityBaseViewFieldMetaDataList(Me, Dt.DataSet.Tables(5), ParentID, CurrentRow.GetChildRows("EntityBaseViewFields"))
            End If
            Return FieldsPtr
        End Get

    End Property
    ''' <summary>
    ''' Same lazy, ID-checked caching as Fields, applied to filter records.
    ''' </summary>
    Public ReadOnly Property Filters() As EntityBaseViewFilterMetaDataList
        Get
            ' Return the collection of child records. This puts it in a column of sub lists within this one.
            ' This permits embedding multiple related tables.

            ' See if we already have this collection, and if so check if its the correct sub set 
            If FiltersPtr IsNot Nothing AndAlso FiltersPtr.EntityBaseViewID <> ID Then FiltersPtr = Nothing ' Dump it, its the wrong subset

            If FiltersPtr Is Nothing Then
                ' Need to extract the rows from the child table.
                Dim ParentID As Long = ID
                ' Filter rows come from the EntityBaseViewFilters relation, with Tables(6) as the
                ' list's table. Both the index and the relation name must match how the DataSet
                ' was filled.
                FiltersPtr = New EntityBaseViewFilterMetaDataList(Me, Dt.DataSet.Tables(6), ParentID, CurrentRow.GetChildRows("EntityBaseViewFilters"))
            End If
            Return FiltersPtr
        End Get

    End Property

End Class


''' <summary>
''' Base of a view field record, with the same storage layout as the view record plus a reference to
''' the owning view.
''' </summary>
Public MustInherit Class EntityBaseViewFieldMetaData
    Inherits ReadDataRow


    Protected Property Dt() As DataTable
    Protected Property Pkeys() As Object() = New Object(1) {}
    Protected Property Rows() As DataRow()
    Protected Property Pos() As Integer = -1
    Private mEntityBaseView As EntityBaseViewMetaData
    ''' <summary>
    ''' The owning view is held as an object reference, not a snapshot. Reading through
    ''' EntityBaseView therefore gives that object's current row at the time of the read.
    ''' </summary>
    Friend Sub New(ByVal EntityBaseView As EntityBaseViewMetaData, ByVal Dt As DataTable, ByVal ParentPkey As Long, ByVal Rows() As DataRow)
        MyBase.New()
        mEntityBaseView = EntityBaseView
        Me.Dt = Dt
        Pkeys(0) = ParentPkey
        Me.Rows = Rows
    End Sub


    Public ReadOnly Property ID() As Long
        Get
            Return Me.Item("ID", TypeCode.Int64)
        End Get
    End Property
    Public ReadOnly Property EntityBaseView() As EntityBaseViewMetaData
        Get
            Return mEntityBaseView
        End Get
    End Property

    ''' <summary>
    ''' Parent view key stored in the field row. EntityBaseViewMetaData.Fields compares it with the
    ''' view's ID to decide whether its cached list still applies.
    ''' </summary>
    Public ReadOnly Property EntityBaseViewID() As Long
        Get
            Return Me.Item("EntityBaseViewID", TypeCode.Int64)
        End Get
    End Property
    Public ReadOnly Property Sequence() As Integer
        Get
            Return Me.Item("Sequence", TypeCode.Int32)
        End Get
    End Property
    Public ReadOnly Property Name() As String
        Get
            Return Trim(Me.Item("Name", TypeCode.String))
        End Get
    End Property
    Public ReadOnly Property DisplayName() As String
        Get
            Return Trim(Me.Item("DisplayName", TypeCode.String))
        End Get
    End Property

    Public ReadOnly Property DisplayNameCultureStringID() As Long
        Get
            Return Me.Item("DisplayNameCultureStringID", TypeCode.Int64)
        End Get
    End Property

    Default Public ReadOnly Property DisplayNameWithCulture(ByVal CultureID As Long, ByVal UserCredentials As UserCredentials) As String
        Get
            'Check if a linked id exists or if the display name is same
            Return CultureUtility.GetDisplayNameWithCulture(DisplayNameCultureStringID, CultureID, DisplayName, UserCredentials)

        End Get
    End Property

    ''' <summary>
    ''' Entity name of this field, used as the single key value for the Tables(0) lookups in the
    ''' Joined properties.
    ''' </summary>
    Public ReadOnly Property Entity() As String
        Get
            Return Convert.ToString(Me.Item("Entity", TypeCode.String)).Trim
        End Get

    End Property

    Public ReadOnly Property EntityField() As String
        Get
            Return Convert.ToString(Me.Item("EntityField", TypeCode.String)).Trim
        End Get

    End Property

    Public ReadOnly Property [SQLDataType]() As String
        Get
            Return Trim(Me.Item("SQLDataType", TypeCode.String))
        End Get

    End Property

    Public ReadOnly Property [SQLFieldSize]() As Integer
        Get
            Return Me.Item("SQLFieldSize", TypeCode.Int32)
        End Get

    End Property

    Public ReadOnly Property [SQLAllowNull]() As Boolean
        Get
            Return Me.Item("SQLAllowNull", TypeCode.Boolean)
        End Get

    End Property

    Public ReadOnly Property Description() As String
        Get
            Return Trim(Me.Item("Description", TypeCode.String))
        End Get
    End Property

    Public ReadOnly Property DescriptionCultureStringID() As Long
        Get
            Return Me.Item("DescriptionCultureStringID", TypeCode.Int64)
        End Get
    End Property

    Public ReadOnly Property DescriptionWithCulture(ByVal CultureID As Long, ByVal UserCredentials As UserCredentials) As String
        Get
            'Check if a linked id exists or if the display name is same
            Return CultureUtility.GetDisplayNameWithCulture(DescriptionCultureStringID, CultureID, Description, UserCredentials)
        End Get
    End Property

    Public ReadOnly Property FieldType() As String
        Get
            Return Trim(Me.Item("FieldType", TypeCode.String))
        End Get

    End Property

    Public ReadOnly Property [JoinForeignKey]() As String
        Get
            Return Trim(Me.Item("JoinForeignKey", TypeCode.String))
        End Get

    End Property

    Public ReadOnly Property [JoinType]() As String
        Get
            Return Trim(Me.Item("JoinType", TypeCode.String))
        End Get

    End Property

    Public ReadOnly Property [CalculatedFieldExpression]() As String
        Get
            Return Trim(Me.Item("CalculatedFieldExpression", TypeCode.String))
        End Get

    End Property

    Public ReadOnly Property [JoinedEntityBaseDatabase]() As String
        Get
            ' Table 0 is searched by its primary key with the single value Entity, so that key
            ' must be one column. The found row is kept and its value read when the checks
            ' pass.
            Dim JoinedRow As DataRow = CurrentRow.Table.DataSet.Tables(0).Rows.Find(Entity)
            ' Nothing is returned both when no entity row matches and when its BaseDatabase is
            ' DBNull, so callers cannot tell the two cases apart.
            If JoinedRow Is Nothing OrElse IsDBNull(JoinedRow("BaseDatabase")) Then
                Return Nothing
            Else
                Return Trim(JoinedRow("BaseDatabase"))
            End If

        End Get

    End Property

    ''' <summary>
    ''' Same lookup as JoinedEntityBaseDatabase, but it returns the entity row's BaseView column.
    ''' The result is Nothing when the row or the value is missing.
    ''' </summary>
    Public ReadOnly Property [JoinedEntityBaseView]() As String
        Get
            Dim JoinedRow As DataRow = CurrentRow.Table.DataSet.Tables(0).Rows.Find(Entity)
            If JoinedRow Is Nothing OrElse IsDBNull(JoinedRow("BaseView")) Then
                Return Nothing
            Else
                Return Trim(JoinedRow("BaseView"))
            End If

        End Get

    End Property

    ''' <summary>
    ''' Same lookup again for the BaseTable column. Each Joined property repeats the Find, so
    ''' reading all three costs three primary-key searches.
    ''' </summary>
    Public ReadOnly Property [JoinedEntityBaseTable]() As String
        Get
            Dim JoinedRow As DataRow = CurrentRow.Table.DataSet.Tables(0).Rows.Find(Entity)
            If JoinedRow Is Nothing OrElse IsDBNull(JoinedRow("BaseTable")) Then
                Return Nothing
            Else
                Return Trim(JoinedRow("BaseTable"))
            End If

        End Get

    End Property

    ''' <summary>
    ''' Reads the column named DefaultInView.
    ''' </summary>
    Public ReadOnly Property [DefaultInvView]() As Boolean
        Get
            Return Me.Item("DefaultInView", TypeCode.Boolean)
        End Get

    End Property

    Public ReadOnly Property [ShowInFind]() As Boolean
        Get
            Return Me.Item("ShowInFind", TypeCode.Boolean)
        End Get

    End Property

    Public ReadOnly Property [Width]() As Integer
        Get
            Return Me.Item("Width", TypeCode.Int32)
        End Get

    End Property

End Class


''' <summary>
''' Base of a view filter record, with the same layout and constructor as the field record.
''' </summary>
Public MustInherit Class EntityBaseViewFilterMetaData
    Inherits ReadDataRow


    Protected Property Dt() As DataTable
    Protected Property Pkeys() As Object() = New Object(1) {}
    Protected Property Rows() As DataRow()
    Protected Property Pos() As Integer = -1
    Private mEntityBaseView As EntityBaseViewMetaData
    Friend Sub New(ByVal EntityBaseView As EntityBaseViewMetaData, ByVal Dt As DataTable, ByVal ParentPkey As Long, ByVal Rows() As DataRow)
        MyBase.New()
        mEntityBaseView = EntityBaseView
        Me.Dt = Dt
        Pkeys(0) = ParentPkey
        Me.Rows = Rows
    End Sub


    Public ReadOnly Property ID() As Long
        Get
            Return Me.Item("ID", TypeCode.Int64)
        End Get
    End Property
    Public ReadOnly Property EntityBaseView() As EntityBaseViewMetaData
        Get
            Return mEntityBaseView
        End Get
    End Property

    Public ReadOnly Property EntityBaseViewID() As Long
        Get
            Return Me.Item("EntityBaseViewID", TypeCode.Int64)
        End Get
    End Property
    Public ReadOnly Property Sequence() As Integer
        Get
            Return Me.Item("Sequence", TypeCode.Int32)
        End Get
    End Property
    Public ReadOnly Property FieldName() As String
        Get
            Return Trim(Me.Item("FieldName", TypeCode.String))
        End Get
    End Property
    ''' <summary>
    ''' Backed by the column named Operator and returned as an Int32 code.
    ''' </summary>
    Public ReadOnly Property [FilterOperator]() As Integer
        Get
            Return Me.Item("Operator", TypeCode.Int32)
        End Get

    End Property

    Public ReadOnly Property [ShortValue]() As String
        Get
            Return Trim(Me.Item("ShortValue", TypeCode.String))
        End Get

    End Property

    Public ReadOnly Property [Value]() As String
        Get
            Return Trim(Me.Item("Value", TypeCode.String))
        End Get

    End Property

End Class


''' <summary>
''' Base of a group permission record for a view, reading GroupID and Group from the current row.
''' Its layout and constructor match the field record.
''' </summary>
Public MustInherit Class EntityBaseViewGroupPermissionMetaData
    Inherits ReadDataRow


    Protected Property Dt() As DataTable
    Protected Property Pkeys() As Object() = New Object(1) {}
    Protected Property Rows() As DataRow()
    Protected Property Pos() As Integer = -1
    Private mEntityBaseView As EntityBaseViewMetaData
    Friend Sub New(ByVal EntityBaseView As EntityBaseViewMetaData, ByVal Dt As DataTable, ByVal ParentPkey As Long, ByVal Rows() As DataRow)
        MyBase.New()
        mEntityBaseView = EntityBaseView
        Me.Dt = Dt
        Pkeys(0) = ParentPkey
        Me.Rows = Rows
    End Sub


    Public ReadOnly Property ID() As Long
        Get
            Return Me.Item("ID", TypeCode.Int64)
        End Get
    End Property
    Public ReadOnly Property EntityBaseView() As EntityBaseViewMetaData
        Get
            Return mEntityBaseView
        End Get
    End Property

    Public ReadOnly Property EntityBaseViewID() As Long
        Get
            Return Me.Item("EntityBaseViewID", TypeCode.Int64)
        End Get
    End Property
    Public ReadOnly Property Sequence() As Integer
        Get
            Return Me.Item("Sequence", TypeCode.Int32)
        End Get
    End Property
    Public ReadOnly Property [GroupID]() As Integer
        Get
            Return Me.Item("GroupID", TypeCode.Int32)
        End Get

    End Property

    Public ReadOnly Property [Group]() As String
        Get
            Return Trim(Me.Item("Group", TypeCode.String))
        End Get

    End Property

End Class


''' <summary>
''' Base of a user permission record for a view, reading UserID and User from the current row. Its
''' layout and constructor match the field record.
''' </summary>
Public MustInherit Class EntityBaseViewUserPermissionMetaData
    Inherits ReadDataRow


    Protected Property Dt() As DataTable
    Protected Property Pkeys() As Object() = New Object(1) {}
    Protected Property Rows() As DataRow()
    Protected Property Pos() As Integer = -1
    Private mEntityBaseView As EntityBaseViewMetaData
    Friend Sub New(ByVal EntityBaseView As EntityBaseViewMetaData, ByVal Dt As DataTable, ByVal ParentPkey As Long, ByVal Rows() As DataRow)
        MyBase.New()
        mEntityBaseView = EntityBaseView
        Me.Dt = Dt
        Pkeys(0) = ParentPkey
        Me.Rows = Rows
    End Sub


    Public ReadOnly Property ID() As Long
        Get
            Return Me.Item("ID", TypeCode.Int64)
        End Get
    End Property
    Public ReadOnly Property EntityBaseView() As EntityBaseViewMetaData
        Get
            Return mEntityBaseView
        End Get
    End Property

    Public ReadOnly Property EntityBaseViewID() As Long
        Get
            Return Me.Item("EntityBaseViewID", TypeCode.Int64)
        End Get
    End Property
    Public ReadOnly Property Sequence() As Integer
        Get
            Return Me.Item("Sequence", TypeCode.Int32)
        End Get
    End Property
    Public ReadOnly Property [UserID]() As Integer
        Get
            Return Me.Item("UserID", TypeCode.Int32)
        End Get

    End Property

    Public ReadOnly Property [User]() As String
        Get
            Return Trim(Me.Item("User", TypeCode.String))
        End Get

    End Property

End Class
