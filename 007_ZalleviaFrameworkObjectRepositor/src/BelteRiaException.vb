Imports System
Imports System.Data
Imports System.Runtime.Serialization
Imports System.Security.Permissions
Imports Zallevia.Framework.ExceptionManagement

''' <summary>
''' Base exception for errors raised by the object repository.
''' </summary>
<Serializable()> _
Public Class BelteRiaException
    Inherits BaseApplicationException
    ''' <summary>
    ''' Stays empty unless a constructor that takes an object name sets it, so ObjectName does not
    ''' return Nothing for these paths.
    ''' </summary>
    Private mstrObjectName As String = ""
#Region "Constructors"
    Public Sub New(ByVal Message As String)
        MyBase.New(Message)
    End Sub
    Public Sub New(ByVal Message As String, ByVal ObjectName As String)
        MyBase.New(Message)
        mstrObjectName = ObjectName
    End Sub
    Public Sub New(ByVal ErrorNumber As Integer, ByVal Severity As Integer, ByVal Message As String)
        MyBase.New(ErrorNumber, Severity, Message)
    End Sub
    Public Sub New(ByVal ErrorNumber As Integer, ByVal Severity As Integer, ByVal Message As String, ByVal ObjectName As String)
        MyBase.New(ErrorNumber, Severity, Message)
        mstrObjectName = ObjectName
    End Sub

    Public Sub New(ByVal ErrorNumber As Integer, ByVal Severity As Integer, ByVal Message As String, ByVal inner As Exception)
        MyBase.New(ErrorNumber, Severity, Message, inner)
        mstrObjectName = ObjectName
    End Sub

    ''' <summary>
    ''' Deserialization constructor. The key read here must stay the same as the one GetObjectData
    ''' writes.
    ''' </summary>
    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        MyBase.New(info, context)
        ' Retrieve relevant members from serialization
        mstrObjectName = info.GetString("ObjectName")
    End Sub

    ''' <summary>
    ''' Callers must hold the SerializationFormatter permission to serialize this exception.
    ''' </summary>
    <SecurityPermission(SecurityAction.Demand, SerializationFormatter:=True)> _
    Public Overrides Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        ' Serialize classes fields
        info.AddValue("ObjectName", mstrObjectName, GetType(String))

        ' Call MyBase last to serialize all base class members
        MyBase.GetObjectData(info, context)
    End Sub
#End Region
    ''' <summary>
    ''' The object name the exception was raised for. It is empty for package errors and for
    ''' constructors without a name.
    ''' </summary>
    Public ReadOnly Property ObjectName() As String
        Get
            Return mstrObjectName
        End Get
    End Property
End Class

''' <summary>
''' Raised when an object is not found in the repository.
''' </summary>
<Serializable()> _
Public Class BelteRiaObjectNotFoundException
    Inherits BelteRiaException
    ''' <summary>
    ''' The localized template gets the object name as {0}. If no resource exists, the key text
    ''' itself is used as the template.
    ''' </summary>
    Public Sub New(ByVal ObjectName As String)
        MyBase.New(String.Format(Constants.GetLocalString("BelteRiaObjectNotFoundException.Message"), ObjectName), ObjectName)
    End Sub
    ''' <summary>
    ''' Required so the Serializable subclass can be deserialized.
    ''' </summary>
    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        MyBase.New(info, context)
    End Sub

    <SecurityPermission(SecurityAction.Demand, SerializationFormatter:=True)> _
    Public Overrides Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        ' Call MyBase last to serialize all base class members
        MyBase.GetObjectData(info, context)
    End Sub

End Class

''' <summary>
''' Raised when a package is not found in the repository.
''' </summary>
<Serializable()> _
Public Class BelteRiaPackageNotFoundException
    Inherits BelteRiaException
    ''' <summary>
    ''' Only the message carries the package name. ObjectName stays empty for this exception.
    ''' </summary>
    Public Sub New(ByVal PackageName As String)
        MyBase.New(String.Format(Constants.GetLocalString("BelteRiaPackageNotFoundException.Message"), PackageName))
    End Sub
    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        MyBase.New(info, context)
    End Sub

    <SecurityPermission(SecurityAction.Demand, SerializationFormatter:=True)> _
    Public Overrides Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        ' Call MyBase last to serialize all base class members
        MyBase.GetObjectData(info, context)
    End Sub
End Class
