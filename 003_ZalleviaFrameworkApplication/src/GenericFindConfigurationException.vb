Imports Zallevia.Framework.DataServices
Imports Zallevia.Framework.ExceptionManagement

''' <summary>
''' Raised by parts of the code that attempt to resolve a Generic Find, either the Quick Find or Advanced Find forms.
''' </summary>
<Serializable()> _
Public Class GenericFindConfigurationException
    Inherits BaseApplicationException

    Private m_objUserCredentials As UserCredentials
    ''' <summary>
    ''' Only the entity name is kept past construction, and it is the one value carried through
    ''' serialization.
    ''' </summary>
    Private m_EntityName As String

    ''' <summary>
    ''' Delegates to the three-argument constructor with no inner exception.
    ''' </summary>
    Public Sub New(ByVal UserCredentials As UserCredentials, ByVal EntityName As String)
        MyClass.New(UserCredentials, EntityName, Nothing)
    End Sub

    Public Sub New(ByVal UserCredentials As UserCredentials, ByVal EntityName As String, ByVal inner As Exception)
        ' The message is produced by FindConstants.GenericFindConfigurationMessage from the
        ' credentials and the entity name. The credentials are not stored in m_objUserCredentials.
        MyBase.New(FindConstants.GenericFindConfigurationMessage(UserCredentials, EntityName), inner)
        Me.m_EntityName = EntityName
    End Sub

    ''' <summary>
    ''' This deserialization constructor reads the entity name under the same shifted key that
    ''' GetObjectData writes, so the two keys must stay identical.
    ''' </summary>
    Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
        MyBase.New(info, context)
        Me.m_EntityName = info.GetString(StringShifter.ShiftChars("ᒮᓗᓝᓒᓝᓢᒷᓊᓖᓎ"))
    End Sub

    ''' <summary>
    ''' Demands the serialization-formatter permission, then writes the entity name before the base
    ''' class adds its own data.
    ''' </summary>
    <Security.Permissions.SecurityPermission(Security.Permissions.SecurityAction.Demand, SerializationFormatter:=True)> _
    Public Overrides Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
        info.AddValue(StringShifter.ShiftChars("ᒮᓗᓝᓒᓝᓢᒷᓊᓖᓎ"), Me.m_EntityName, GetType(String))
        MyBase.GetObjectData(info, context)
    End Sub
End Class
