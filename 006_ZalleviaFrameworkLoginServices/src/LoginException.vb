Imports System.Runtime.Serialization
Imports Zallevia.Framework.ExceptionManagement

''' <summary>
''' A login attempt failed. The error number and severity come from LoginConstants and tell why;
''' LoginNoUserException and LoginInActiveZalleviaUserException name the two user cases.
''' </summary>
<Serializable()> _
Public Class LoginException
    Inherits BaseApplicationException

    Public Sub New()
    End Sub

    Public Sub New(ByVal ErrorNumber As Integer)
        MyBase.New(ErrorNumber)
    End Sub

    Public Sub New(ByVal ErrorNumber As Integer, ByVal Severity As Integer)
        MyBase.New(ErrorNumber, Severity)
    End Sub

    Public Sub New(ByVal ErrorNumber As Integer, ByVal Severity As Integer, ByVal Message As String)
        MyBase.New(ErrorNumber, Severity, Message)
    End Sub

    Public Sub New(ByVal ErrorNumber As Integer, ByVal Severity As Integer, ByVal Message As String, ByVal InnerException As Exception)
        MyBase.New(ErrorNumber, Severity, Message, InnerException)
    End Sub

    Public Sub New(ByVal Message As String)
        MyBase.New(Message)
    End Sub

    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        MyBase.New(info, context)
    End Sub
End Class
