''' <summary>
''' Represents an attachment category instance
''' </summary>
Public Class ZalleviaAttachmentCategory

    Private m_ID As Long
    Private m_ParentID As Long
    Private m_Name As String
    Private m_Description As String
    Private m_TrackVersions As Boolean

    Private m_ParentCollection As ZalleviaAttachmentCategories
    Private m_cChildren As ZalleviaAttachmentCategories


    ''' <summary>
    ''' Creates a new ZalleviaAttachmentCategory object
    ''' </summary>
    ''' <param name="ParentCollection">Parent collection</param>
    ''' <param name="ID"> ID For the category</param>
    ''' <param name="Name">Name of the category</param>
    ''' <param name="Description">Description of the category</param>
    ''' <param name="TrackVersions">Represents a value indicating whether track versions is enabled</param>
    Friend Sub New(ByVal ParentCollection As ZalleviaAttachmentCategories, _
                    ByVal ID As Long, _
                    ByVal Name As String, _
                    ByVal Description As String, _
                    ByVal TrackVersions As Boolean)
        Me.m_ParentCollection = ParentCollection
        Me.m_ID = ID
        ' The ParentCollection passed in must not be Nothing, since its ParentCategory is read
        ' here. Top-level collections have no ParentCategory, so their items get ParentID -1,
        ' as do items under a parent whose ID is not positive.
        If Me.m_ParentCollection.ParentCategory Is Nothing OrElse _
                Me.m_ParentCollection.ParentCategory.ID <= 0 Then
            m_ParentID = -1
        Else
            m_ParentID = Me.m_ParentCollection.ParentCategory.ID
        End If
        Me.m_Name = Name
        Me.m_Description = Description
        Me.m_TrackVersions = TrackVersions
    End Sub

    ''' <summary>
    ''' Creates a new ZalleviaAttachmentCategory object
    ''' </summary>
    ''' <param name="ID">ID for the category</param>
    ''' <param name="ParentCategoryID"> ID of the parent category</param>
    ''' <param name="Name"> Name of the attachment category</param>
    ''' <param name="Description"> Description of the attachment category</param>
    ''' <param name="TrackVersions">Represents a value indicating whether track versions is enabled</param>

    Public Sub New(ByVal ID As Long, _
                    ByVal ParentCategoryID As Long, _
                    ByVal Name As String, _
                    ByVal Description As String, _
                    ByVal TrackVersions As Boolean)
        Me.m_ParentCollection = ParentCollection
        Me.m_ID = ID
        ' Any ID of zero or below is stored as -1, the same "no parent" value the ParentID
        ' property reports.
        If ParentCategoryID <= 0 Then
            m_ParentID = -1
        Else
            m_ParentID = ParentCategoryID
        End If
        Me.m_Name = Name
        Me.m_Description = Description
        Me.m_TrackVersions = TrackVersions
    End Sub

    ''' <summary>
    ''' Retrieves the unique ID assigned to this category.
    ''' </summary>
    ''' <value>Numeric ID</value>
    Public ReadOnly Property ID() As Long
        Get
            Return Me.m_ID
        End Get
    End Property

    ''' <summary>
    ''' Retrieves the numeric ID of the parent category.
    ''' </summary>
    ''' <value>Numeric value, or -1 if this category has no parent.</value>
    Public ReadOnly Property ParentID() As Long
        Get
            Return Me.m_ParentID
        End Get
    End Property

    ''' <summary>
    ''' Name Of the attachment category
    ''' </summary>
    ''' <value> Name</value>
    Public Property Name() As String
        Get
            Return Me.m_Name
        End Get
        Set(ByVal Value As String)
            Me.m_Name = Value
        End Set
    End Property

    ''' <summary>
    ''' Description of the attachment category
    ''' </summary>
    ''' <value> Description</value>
    Public Property Description() As String
        Get
            Return Me.m_Description
        End Get
        Set(ByVal Value As String)
            Me.m_Description = Value
        End Set
    End Property

    ''' <summary>
    ''' If True, then the object is processed for attachment version
    ''' </summary>
    ''' <value>Boolean value</value>
    Public Property TrackVersions() As Boolean
        Get
            Return Me.m_TrackVersions
        End Get
        Set(ByVal Value As Boolean)
            Me.m_TrackVersions = Value
        End Set
    End Property

    ''' <summary>
    ''' Retrieves the collection in which this category belongs.
    ''' </summary>
    ''' <value>Instance of a collection, or nothing if there is no parent collection</value>
    Public ReadOnly Property ParentCollection() As ZalleviaAttachmentCategories
        Get
            Return Me.m_ParentCollection
        End Get
    End Property

    ''' <summary>
    ''' Returns a list of categories whose parent category is this category.
    ''' </summary>
    ''' <value>Instance of a collection</value>
    Public ReadOnly Property Children() As ZalleviaAttachmentCategories
        Get
            ' The child collection is created on first use and kept for the category's
            ' lifetime. It shares this category's entity and has Me as its ParentCategory, so
            ' categories added to it get this category's ID as their ParentID. It holds no
            ' items until LoadCategoryData or Add fills it. A category made with the public
            ' constructor has no parent collection, so its children name no entity.
            If m_cChildren Is Nothing Then
                If ParentCollection Is Nothing Then
                    m_cChildren = New ZalleviaAttachmentCategories(0, String.Empty, Me)
                Else
                    m_cChildren = New ZalleviaAttachmentCategories(ParentCollection.EntityID, _
                             ParentCollection.EntityName, Me)
                End If
            End If
            Return m_cChildren
        End Get
    End Property
End Class

''' <summary>
''' Represents a list of attachment categories
''' </summary>
Public Class ZalleviaAttachmentCategories
    Inherits ZalleviaCollection
    Private m_EntityID As Long
    Private m_EntityName As String
    Private m_intParentCategoryID As Long
    Private m_Parent As ZalleviaAttachmentCategory

    ''' <summary>
    ''' Creates a new instance of the ZalleviaAttachmentCategories class.
    ''' </summary>
    ''' <param name="Application">ValroVan object</param>
    ''' <param name="DataAction">DataAction object</param>
    ''' <param name="AttachmentsDatabase">Attachments database</param>
    ''' <param name="EntityID">Entity ID</param>
    ''' <param name="EntityName">Entity name</param>
    Friend Sub New(ByVal Application As ValroVan, _
     ByVal DataAction As Zallevia.Framework.DataServices.DataAction, _
     ByVal AttachmentsDatabase As String, _
     ByVal EntityID As Long, _
     ByVal EntityName As String)
        ' -2 asks for every category of the entity, with sub categories nested under their
        ' parents.
        Me.New(Application, DataAction, AttachmentsDatabase, EntityID, EntityName, -2)
    End Sub

    ''' <summary>
    ''' Creates a new instance of the ZalleviaAttachmentCategories class.
    ''' </summary>
    ''' <param name="Application">ValroVan object</param>
    ''' <param name="DataAction">Data action object</param>
    ''' <param name="AttachmentsDatabase">Attachments database</param>
    ''' <param name="EntityID">Entity ID</param>
    ''' <param name="EntityName">Entity name</param>
    ''' <param name="ParentCategoryID">Parent category ID</param>
    ''' <remarks>If <paramref name="ParentCategoryID"/> is -2, all categories of the entity
    ''' are loaded, with their sub categories.  A positive number is used as the parent 
    ''' category; any other value means categories that have no parent.
    ''' </remarks>
    Friend Sub New(ByVal Application As ValroVan, _
     ByVal DataAction As Zallevia.Framework.DataServices.DataAction, _
     ByVal AttachmentsDatabase As String, _
     ByVal EntityID As Long, _
     ByVal EntityName As String, _
     ByVal ParentCategoryID As Long)
        Dim strSQL As String
        Dim strTemp As String
        Dim p(1) As System.Data.IDataParameter
        Dim dt As System.Data.DataTable
        Dim bGetAllCategories As Boolean
        ' This must be taken from the raw argument before the value is normalised below, which
        ' turns -2 into -1.
        bGetAllCategories = (ParentCategoryID = -2)

        Me.m_EntityID = EntityID
        Me.m_EntityName = EntityName

        strTemp = AttachmentsDatabase
        ' "db..procedure" names the procedure in the given database under the default schema.
        strSQL = strTemp & "..spGetAttachmentCategories"
        ' Zero, negative values and -2 are all stored as -1, meaning no parent.
        If ParentCategoryID <= 0 Then
            m_intParentCategoryID = -1
        Else
            m_intParentCategoryID = ParentCategoryID
        End If
        p(0) = DataAction.GetDataParameter("@ParentCategoryID", SqlDbType.BigInt)
        ' The procedure receives -2 unchanged for a full load; otherwise it gets the positive
        ' parent ID or -1.
        If bGetAllCategories Then
            p(0).Value = -2
        Else
            p(0).Value = m_intParentCategoryID
        End If

        p(1) = DataAction.GetDataParameter("@EntityID", SqlDbType.BigInt, EntityID)
        dt = DataAction.GetDataTableParametrized(strSQL, CommandType.StoredProcedure, p)
        ' The top level is taken from rows whose ParentCategoryID is null, or equals the given
        ' positive parent ID. Deeper levels are built only for a full load, by recursing into each
        ' new category's Children with the same table, so one query fills the whole tree.
        LoadCategoryData(Nothing, dt, bGetAllCategories)

    End Sub

    ''' <summary>
    ''' This builds an empty collection and runs no query. Children uses it, and
    ''' LoadCategoryData fills it.
    ''' </summary>
    Friend Sub New(ByVal EntityID As Long, ByVal EntityName As String, _
     ByVal ParentCategory As ZalleviaAttachmentCategory)
        Me.m_EntityID = EntityID
        Me.m_EntityName = EntityName
        m_Parent = ParentCategory
    End Sub

    ''' <summary>
    ''' Adds one category for each row of dtCategories whose ParentCategoryID matches
    ''' ParentCategory, or, when ParentCategory is Nothing, matches this collection's positive
    ''' parent category ID or is null when it has none. When bGetAllSubCategories is
    ''' set, it repeats this for each new category's children. Rows whose parent chain never
    ''' reaches a null ParentCategoryID are never loaded. Because descent only starts from
    ''' null-parented rows, a loop of parent IDs in the data is not followed.
    ''' </summary>
    Friend Sub LoadCategoryData(ByVal ParentCategory As ZalleviaAttachmentCategory, ByVal dtCategories As DataTable, ByVal bGetAllSubCategories As Boolean)
        Dim ar() As DataRow
        Dim strFilter As String
        Dim rowCategory As DataRow
        Dim CategoryCurrent As ZalleviaAttachmentCategory
        If ParentCategory Is Nothing AndAlso m_intParentCategoryID > 0 Then
            strFilter = "ParentCategoryID" & " = " & m_intParentCategoryID.ToString
        ElseIf ParentCategory Is Nothing Then
            strFilter = "ParentCategoryID" & " is null"
        Else
            ' This uses DataTable.Select expression syntax, so a parent with ID 42 gives the
            ' filter "ParentCategoryID = 42".
            strFilter = "ParentCategoryID" & " = " & ParentCategory.ID.ToString
        End If
        ' If no row matches, the result is an empty array and nothing is added.
        ar = dtCategories.Select(strFilter)

        For Each rowCategory In ar
            ' ToString turns a DBNull Name or Description into an empty string. CLng and CBool
            ' throw on a DBNull ID or TrackVersions.
            CategoryCurrent = New ZalleviaAttachmentCategory(Me, CLng(rowCategory("ID")), rowCategory("Name").ToString, _
                    rowCategory("Description").ToString, CBool(rowCategory("TrackVersions")))
            ' The key is the ID text, matching the key used by the Add overloads, so
            ' Item("42") finds the category whose ID is 42.
            Me.Add(CategoryCurrent, rowCategory("ID").ToString)
            If bGetAllSubCategories Then
                ' The child collection was created with CategoryCurrent as its ParentCategory,
                ' so the children it loads get CategoryCurrent.ID as their ParentID.
                CategoryCurrent.Children.LoadCategoryData(CategoryCurrent, dtCategories, True)
            End If
        Next
    End Sub

    Public ReadOnly Property EntityID() As Long
        Get
            Return Me.m_EntityID
        End Get
    End Property

    Public ReadOnly Property EntityName() As String
        Get
            Return Me.m_EntityName
        End Get
    End Property

    ''' <summary>
    ''' The getter throws InvalidCastException if the base collection holds anything other than
    ''' a ZalleviaAttachmentCategory.
    ''' </summary>
    Default Public Shadows Property Item(ByVal Index As Integer) As ZalleviaAttachmentCategory
        Get
            Return DirectCast(MyBase.Item(Index), ZalleviaAttachmentCategory)
        End Get
        Set(ByVal Value As ZalleviaAttachmentCategory)
            MyBase.Item(Index) = Value
        End Set
    End Property

    ''' <summary>
    ''' The key is the category ID as text, for example "42".
    ''' </summary>
    Default Public Shadows Property Item(ByVal Key As String) As ZalleviaAttachmentCategory
        Get
            Return DirectCast(MyBase.Item(Key), ZalleviaAttachmentCategory)
        End Get
        Set(ByVal Value As ZalleviaAttachmentCategory)
            MyBase.Item(Key) = Value
        End Set
    End Property

    ''' <summary>
    ''' The new category takes its ParentID from this collection's ParentCategory and is keyed
    ''' by its ID text.
    ''' </summary>
    Public Overloads Function Add(ByVal ID As Long, ByVal Name As String, _
               ByVal Description As String, ByVal TrackVersions As Boolean) As Integer
        Dim CategoryNew As ZalleviaAttachmentCategory
        CategoryNew = New ZalleviaAttachmentCategory(Me, ID, Name, Description, TrackVersions)
        Return Me.Add(CategoryNew, ID.ToString)
    End Function

    Public Overloads Function Add(ByVal Value As ZalleviaAttachmentCategory) As Integer
        ' Value must not be Nothing, because its ID supplies the key.
        Return Add(Value, Value.ID.ToString)
    End Function

    Public Overloads Function Add(ByVal Value As ZalleviaAttachmentCategory, ByVal Key As String) As Integer
        Return MyBase.Add(Value, Key)
    End Function

    ''' <summary>
    ''' Untyped adds go through CType, so a value that is not a ZalleviaAttachmentCategory throws
    ''' InvalidCastException and never reaches the base collection.
    ''' </summary>
    Public Overrides Function Add(ByVal Value As Object) As Integer
        Return Add(CType(Value, ZalleviaAttachmentCategory))
    End Function

    Public Overrides Function Add(ByVal Value As Object, ByVal Key As String) As Integer
        Return Add(CType(Value, ZalleviaAttachmentCategory), Key)
    End Function

    ''' <summary>
    ''' This is Nothing for collections that were loaded from the database and for collections
    ''' built without a parent category.
    ''' </summary>
    Public ReadOnly Property ParentCategory() As ZalleviaAttachmentCategory
        Get
            Return Me.m_Parent
        End Get
    End Property
End Class
