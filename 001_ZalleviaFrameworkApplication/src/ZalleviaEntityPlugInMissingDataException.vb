Imports System.Runtime.Serialization

''' <summary>
''' Error thrown when the value of a plugin is missing
''' </summary>
<Serializable()> _
Public Class ZalleviaEntityPlugInMissingDataException
    Inherits ValroVanException
    Private m_Entity As String
    Private m_PlugInType As EntityPlugInType
    Private m_AssemblyName As String
    Private m_ClassName As String

    ''' <summary>
    '''  Creates a new instance of a derived exception class
    ''' </summary>
    ''' <param name="EntityName">Name of the entity</param>
    ''' <param name="PlugInType">Plugin type</param>
    ''' <param name="AssemblyName">Assembly name</param>
    ''' <param name="ClassName">ClassName of the assembly</param>
    ''' <remarks>Calls <see cref="ZalleviaEntityPlugInMissingDataException.New"/> as follows:<para>
    ''' New(EntityName, PlugInType, AssemblyName, ClassName, Nothing)</para>
    ''' </remarks>
    Public Sub New(ByVal EntityName As String, _
     ByVal PlugInType As EntityPlugInType, ByVal AssemblyName As String, _
     ByVal ClassName As String)
        ' This is the same as the full constructor with no inner exception.
        Me.New(EntityName, PlugInType, AssemblyName, ClassName, Nothing)
    End Sub

    ''' <summary>
    '''  Creates a new instance of a derived exception class that occurs when a plug in mapping in metadata is missing data.
    ''' </summary>
    ''' <param name="EntityName">Name of the entity, such as "Persons"</param>
    ''' <param name="PlugInType">Plugin type</param>
    ''' <param name="AssemblyName">Assembly name</param>
    ''' <param name="ClassName">ClassName of the assembly</param>
    ''' <param name="inner">Exception</param>
    Public Sub New(ByVal EntityName As String, _
     ByVal PlugInType As EntityPlugInType, ByVal AssemblyName As String, _
     ByVal ClassName As String, ByVal inner As System.Exception)
        ' The message is built from all four values. They are also kept in fields so callers
        ' can read them and so they survive serialization.
        MyBase.New(Constants.EntityPlugInMissingDataMessage(EntityName, PlugInType, AssemblyName, ClassName), inner)
        Me.m_Entity = EntityName
        Me.m_PlugInType = PlugInType
        Me.m_AssemblyName = AssemblyName
        Me.m_ClassName = ClassName
    End Sub

    ''' <summary>
    ''' This restores an instance from serialized data. The keys must match those written in
    ''' GetObjectData.
    ''' </summary>
    Protected Sub New(ByVal info As Runtime.Serialization.SerializationInfo, _
               ByVal context As Runtime.Serialization.StreamingContext)
        MyBase.New(info, context)
        Me.m_Entity = info.GetString("Entity")
        ' PlugInType is stored as an Integer, so it is read with GetInt32 and cast back to
        ' EntityPlugInType. Changing the type at either end requires changing the other.
        Me.m_PlugInType = CType(info.GetInt32("PlugInType"), EntityPlugInType)
        Me.m_AssemblyName = info.GetString("AssemblyName")
        Me.m_ClassName = info.GetString("ClassName")
    End Sub

    Public ReadOnly Property Entity() As String
        Get
            Return Me.m_Entity
        End Get
    End Property

    Public ReadOnly Property PlugInType() As EntityPlugInType
        Get
            Return Me.m_PlugInType
        End Get
    End Property

    Public ReadOnly Property AssemblyName() As String
        Get
            Return Me.m_AssemblyName
        End Get
    End Property

    Public ReadOnly Property ClassName() As String
        Get
            Return Me.m_ClassName
        End Get
    End Property
    ''' <summary>
    ''' Callers must have the serialization formatter permission to extract this exception's
    ''' data.
    ''' </summary>
    <System.Security.Permissions.SecurityPermissionAttribute(System.Security.Permissions.SecurityAction.Demand, SerializationFormatter:=True)> _
     Public Overrides Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
        info.AddValue("Entity", Me.m_Entity, GetType(String))
        ' The Integer type here pairs with GetInt32 in the deserialization constructor.
        info.AddValue("PlugInType", Me.m_PlugInType, GetType(Integer))
        info.AddValue("AssemblyName", Me.m_AssemblyName, GetType(String))
        info.AddValue("ClassName", Me.m_ClassName, GetType(String))
        ' The base class adds its own state, such as the message and inner exception, to the
        ' same info.
        MyBase.GetObjectData(info, context)
    End Sub
End Class
