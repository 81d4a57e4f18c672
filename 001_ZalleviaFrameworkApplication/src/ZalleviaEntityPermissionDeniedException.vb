''' <summary>
''' Exception thrown when the Zallevia user does not have the requested permission for an entity.
''' </summary>
<Serializable()> Public Class ZalleviaEntityPermissionDeniedException
    Inherits ValroVanException
    Private m_Entity As String
    Private m_ZalleviaUserID As Long
    Private m_PermissionRequested As String

    ''' <summary>
    ''' Creates a new instance of a derived exception class that occurs when the Zallevia user does not 
    ''' have permission for the Entity.
    ''' </summary>
    ''' <param name="EntityName">Entity name.</param>
    ''' <param name="ZalleviaUserID">Current Zallevia user ID</param>
    ''' <param name="PermissionRequested">Code indicating the permission requested.  See <see cref="EntityPermissionsType"/>.</param>
    Public Sub New(ByVal EntityName As String, _
     ByVal ZalleviaUserID As Long, ByVal PermissionRequested As String)
        MyBase.New(Constants.EntityPermissionDeniedException(EntityName, ZalleviaUserID, PermissionRequested), Nothing)
        m_Entity = EntityName
        m_ZalleviaUserID = ZalleviaUserID
        m_PermissionRequested = PermissionRequested
    End Sub

    ''' <summary>
    ''' Creates a new instance of a derived exception class that occurs when the Zallevia user does not 
    ''' have permission for the Entity.
    ''' </summary>
    ''' <param name="EntityName">Entity name.</param>
    ''' <param name="ZalleviaUserID">Current Zallevia user ID</param>
    ''' <param name="PermissionRequested">Code indicating the permission requested.  See <see cref="EntityPermissionsType"/>.</param>
    ''' <param name="inner">Inner <see cref="Exception"/></param>
    Public Sub New(ByVal EntityName As String, _
     ByVal ZalleviaUserID As Long, ByVal PermissionRequested As String, _
     ByVal inner As System.Exception)
        ' The three values are kept in fields so that GetObjectData can write them along with
        ' the message.
        MyBase.New(Constants.EntityPermissionDeniedException(EntityName, ZalleviaUserID, PermissionRequested), inner)
        m_Entity = EntityName
        m_ZalleviaUserID = ZalleviaUserID
        m_PermissionRequested = PermissionRequested
    End Sub

    ''' <summary>
    ''' This restores an instance from serialized data. The key names and types read here must
    ''' match those written in GetObjectData, or the read throws.
    ''' </summary>
    Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, _
            ByVal context As System.Runtime.Serialization.StreamingContext)
        MyBase.New(info, context)
        Me.m_Entity = info.GetString("Entity")
        Me.m_ZalleviaUserID = info.GetInt64("ZalleviaUserID")
        Me.m_PermissionRequested = info.GetString("PermissionRequested")
    End Sub

    ''' <summary>
    ''' Callers must have the serialization formatter permission to extract this exception's
    ''' data.
    ''' </summary>
    <System.Security.Permissions.SecurityPermissionAttribute(System.Security.Permissions.SecurityAction.Demand, SerializationFormatter:=True)> _
    Public Overrides Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
        info.AddValue("Entity", m_Entity, GetType(String))
        info.AddValue("ZalleviaUserID", m_ZalleviaUserID, GetType(Long))
        info.AddValue("PermissionRequested", m_PermissionRequested, GetType(String))
        ' The base class adds its own state, such as the message and inner exception, to the
        ' same info.
        MyBase.GetObjectData(info, context)
    End Sub

End Class
