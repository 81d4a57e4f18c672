Imports System.Runtime.Serialization
Imports System.Security.Permissions

''' <summary>
''' Base of the framework's own exceptions: a message with the framework's error number and severity.
''' </summary>
<Serializable()> _
Public Class BaseApplicationException
    Inherits ApplicationException

    ''' <summary>
    ''' Both stay 0 when a constructor without ErrorNumber or Severity is used, such as
    ''' New(Message).
    ''' </summary>
    Private mErrorNumber As Integer
    Private mSeverity As Integer

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Severity defaults to 0, and since no message is passed, Message is ApplicationException's
    ''' default text.
    ''' </summary>
    Public Sub New(ByVal ErrorNumber As Integer)
        Me.New(ErrorNumber, 0)
    End Sub

    Public Sub New(ByVal ErrorNumber As Integer, ByVal Severity As Integer)
        MyBase.New()
        mErrorNumber = ErrorNumber
        mSeverity = Severity
    End Sub

    Public Sub New(ByVal ErrorNumber As Integer, ByVal Severity As Integer, ByVal Message As String)
        Me.New(ErrorNumber, Severity, Message, Nothing)
    End Sub

    Public Sub New(ByVal ErrorNumber As Integer, ByVal Severity As Integer, ByVal Message As String, ByVal InnerException As Exception)
        MyBase.New(Message, InnerException)
        mErrorNumber = ErrorNumber
        mSeverity = Severity
    End Sub

    Public Sub New(ByVal Message As String)
        MyBase.New(Message)
    End Sub

    Public Sub New(ByVal Message As String, ByVal InnerException As Exception)
        MyBase.New(Message, InnerException)
    End Sub

    ''' <summary>
    ''' This constructor reads back the two values under the names GetObjectData writes,
    ''' "ErrorNumber" and "Severity". Renaming a key on only one side makes GetInt32 throw a
    ''' SerializationException during deserialisation.
    ''' </summary>
    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        MyBase.New(info, context)
        mErrorNumber = info.GetInt32("ErrorNumber")
        mSeverity = info.GetInt32("Severity")
    End Sub

    Public ReadOnly Property ErrorNumber() As Integer
        Get
            Return mErrorNumber
        End Get
    End Property

    Public ReadOnly Property Severity() As Integer
        Get
            Return mSeverity
        End Get
    End Property

    Public Overrides ReadOnly Property Message() As String
        Get
            Return MyBase.Message
        End Get
    End Property

    ''' <summary>
    ''' The attribute demands that callers of GetObjectData hold serialization-formatter permission.
    ''' </summary>
    <SecurityPermission(SecurityAction.Demand, SerializationFormatter:=True)> _
    Public Overrides Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        ' The custom values are read back by name, so their order relative to the base data does
        ' not matter. The base call then adds the message and the other standard exception fields.
        info.AddValue("ErrorNumber", mErrorNumber)
        info.AddValue("Severity", mSeverity)
        MyBase.GetObjectData(info, context)
    End Sub
End Class
