Imports Zallevia.Framework.DataServices
Imports Zallevia.Framework.BusinessLogic.GenericEntity

#Region "Enumerations"

''' <summary>
''' A collection of dynamic views that have been defined in the metadata
''' </summary>
''' <remarks></remarks>
Public Class SubViews
    ''' <summary>
    ''' Add accepts only SubView, so the cast in Item succeeds for every stored element. The
    ''' constructor and Add are Friend, so code outside this assembly can only read the
    ''' collection.
    ''' </summary>
    Private navColl As New System.Collections.ArrayList
    Friend Sub New()

    End Sub

    ''' <summary>
    ''' There is no check for Nothing or duplicates. Views are kept as given, in the order they
    ''' were added.
    ''' </summary>
    Friend Sub Add(ByVal nav As SubView)
        navColl.Add(nav)
    End Sub

    ''' <summary>
    ''' Return the amount of SubView items within the collection
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Count() As Integer
        Get
            Return navColl.Count
        End Get
    End Property

    ''' <summary>
    ''' Retrieve a specific SubView from the collection
    ''' </summary>
    ''' <param name="Index"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Item(ByVal Index As Integer) As SubView
        ' Index is zero-based, from 0 to Count - 1. Any other index makes the ArrayList throw
        ' ArgumentOutOfRangeException.
        Return CType(navColl.Item(Index), SubView)
    End Function


End Class


''' <summary>
''' A single view that appears on an entity record
''' </summary>
''' <remarks></remarks>
Public Class SubView
#Region " Private Member variables "

    ''' <summary>
    ''' Every constructor assigns all of these fields, so these initial values are always
    ''' replaced.
    ''' </summary>
    Private m_Name As String = ""
    Private m_Description As String = ""
    Private m_lEntityID As Long = -1
    Private m_strEntityName As String = ""
    Private m_strParentLink As String = ""
    Private m_strChildLink As String = ""
    Private m_bGenerated As Boolean = True
    Private m_bAllowEdit As Boolean = False
    Private m_bAllowDelete As Boolean = False
    Private m_strSQL As String = ""
    ''' <summary>
    ''' -1 means the view carries no SubView ID. Only the overload that takes a Long SubViewID
    ''' sets anything else.
    ''' </summary>
    Private m_nSubViewID As Long = -1

#End Region

#Region " Properties "
    ''' <summary>
    ''' Name of view
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Name() As String
        Get
            Return m_Name
        End Get
    End Property

    ''' <summary>
    ''' Description of view
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Description() As String
        Get
            Return m_Description
        End Get
    End Property

    ''' <summary>
    ''' ID of the entity that is being displayed in this view
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property EntityID() As Long
        Get
            Return m_lEntityID
        End Get
    End Property

    ''' <summary>
    ''' Name of the entity that is being displayed in this view
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property EntityName() As String
        Get
            Return m_strEntityName
        End Get
    End Property

    ''' <summary>
    ''' Parent link that is used by this view
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property ParentLink() As String
        Get
            Return m_strParentLink
        End Get
    End Property

    ''' <summary>
    ''' Child link that is used by this view
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property ChildLink() As String
        Get
            Return m_strChildLink
        End Get
    End Property

    ''' <summary>
    ''' Does the view connect to dynamic metadata
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property IsGenerated() As Boolean
        Get
            ' This is True only for views built with the eight-argument constructor.
            Return m_bGenerated
        End Get
    End Property

    ''' <summary>
    ''' Can the datarow be edited
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property AllowEdit() As Boolean
        Get
            Return m_bAllowEdit
        End Get
    End Property

    ''' <summary>
    ''' Can the datarow be deleted
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property AllowDelete() As Boolean
        Get
            Return m_bAllowDelete
        End Get
    End Property

    ''' <summary>
    ''' Raw SQL that is used to generate the view
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property SQL() As String
        Get
            ' This is "" unless the view was built with the overload that takes SQL. If that
            ' overload is passed Nothing, Nothing is returned.
            Return m_strSQL
        End Get
    End Property

    ''' <summary>
    ''' Return the SubView ID
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property SubViewID() As Long
        Get
            Return m_nSubViewID
        End Get
    End Property


#End Region

#Region " Constructors "
    ''' <summary>
    ''' This overload builds a generated view with no SQL and a SubViewID of -1.
    ''' </summary>
    Friend Sub New(ByVal Name As String, ByVal Description As String, ByVal EntityID As Long, ByVal EntityName As String, ByVal ParentLink As String, ByVal ChildLink As String, ByVal AllowEdit As Boolean, ByVal AllowDelete As Boolean)
        m_bGenerated = True
        m_Name = Name
        m_Description = Description
        m_lEntityID = EntityID
        m_strEntityName = EntityName
        m_strParentLink = ParentLink
        m_strChildLink = ChildLink
        m_bAllowEdit = AllowEdit
        m_bAllowDelete = AllowDelete
        m_strSQL = ""
        m_nSubViewID = -1
    End Sub

    ''' <summary>
    ''' This overload is chosen over the SQL one by the type of the last argument, Long or
    ''' String. It leaves SQL as "", so a view never holds both an ID and SQL.
    ''' </summary>
    Friend Sub New(ByVal Name As String, ByVal Description As String, ByVal EntityID As Long, ByVal EntityName As String, ByVal ParentLink As String, ByVal ChildLink As String, ByVal AllowEdit As Boolean, ByVal AllowDelete As Boolean, ByVal SubViewID As Long)
        m_bGenerated = False
        m_Name = Name
        m_Description = Description
        m_lEntityID = EntityID
        m_strEntityName = EntityName
        m_strParentLink = ParentLink
        m_strChildLink = ChildLink
        m_bAllowEdit = AllowEdit
        m_bAllowDelete = AllowDelete
        m_nSubViewID = SubViewID
        m_strSQL = ""
    End Sub

    ''' <summary>
    ''' This overload builds a non-generated view from raw SQL. SubViewID stays -1.
    ''' </summary>
    Friend Sub New(ByVal Name As String, ByVal Description As String, ByVal EntityID As Long, ByVal EntityName As String, ByVal ParentLink As String, ByVal ChildLink As String, ByVal AllowEdit As Boolean, ByVal AllowDelete As Boolean, ByVal SQL As String)
        m_bGenerated = False
        m_Name = Name
        m_Description = Description
        m_lEntityID = EntityID
        m_strEntityName = EntityName
        m_strParentLink = ParentLink
        m_strChildLink = ChildLink
        m_bAllowEdit = AllowEdit
        m_bAllowDelete = AllowDelete
        m_strSQL = SQL
        m_nSubViewID = -1
    End Sub
#End Region


End Class


#End Region 'Enumerations


#Region "Structures"
''' <summary>
''' SELECT is bracketed because Select is a Visual Basic keyword. The implicit values run from 0
''' to 5 in the order the clauses appear in a statement.
''' </summary>
Public Enum SQLClauseType
    [SELECT]
    FROM
    WHERE
    ''' <summary>
    ''' GROUPBY and ORDERBY each stand for a two-word clause.
    ''' </summary>
    GROUPBY
    HAVING
    ORDERBY
End Enum

''' <summary>
''' OrderedView is 0, so it is the value an unset variable holds.
''' </summary>
Public Enum SQLPageMethod
    OrderedView = 0
    TopAndOrderBy = 1
End Enum


#End Region
