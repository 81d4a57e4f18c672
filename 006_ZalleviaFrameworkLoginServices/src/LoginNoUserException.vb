Imports System.Runtime.Serialization

''' <summary>
''' Used to indicate that a user login attempt was unsuccessful beacuse the user account has been disabled or doesn't exist
''' </summary>
<Serializable()> _
Public Class LoginNoUserException
    Inherits LoginException

    ''' <summary>
    ''' Set only by the (UserName, Message) constructor and by deserialization. Every other
    ''' constructor leaves it Nothing, which formats as empty text.
    ''' </summary>
    Private mUserName As String

    Public Overrides ReadOnly Property Message() As String
        Get
            ' The base message is looked up as a resource key each time it is read, and the
            ' user name fills {0}. Text that is not a key is returned unchanged before
            ' formatting, so an unmatched brace in it makes String.Format throw.
            Return String.Format(LoginConstants.GetLocalizedString(MyBase.Message), mUserName)
        End Get
    End Property

    ''' <summary>
    ''' Creates a new instance of LoginNoUserException using the default values and localization
    ''' </summary>
    Public Sub New()
    End Sub
    ''' <summary>
    ''' Creates a new instance of LoginNoUserException using the the specified ErrorNumber, Severity and localization
    ''' </summary>
    ''' <param name="ErrorNumber">Zallevia error number</param>
    ''' <param name="Severity">Severity of the exception</param>
    Public Sub New(ByVal ErrorNumber As Integer, _
     ByVal Severity As Integer)

        MyBase.New(ErrorNumber, Severity)

    End Sub
    ''' <summary>
    ''' Creates a new instance of LoginNoUserException using the the specified ErrorNumber and localization
    ''' </summary>
    ''' <param name="ErrorNumber">Zallevia error number</param>
    Public Sub New(ByVal ErrorNumber As Integer)

        MyBase.New(ErrorNumber)

    End Sub
    ''' <summary>
    ''' Creates a new instance of LoginNoUserException using the specified ErrorNumber, Severity and Message
    ''' </summary>
    ''' <param name="ErrorNumber">Zallevia error number</param>
    ''' <param name="Severity">Severity of the exception</param>
    ''' <param name="Message">Exception message</param>
    Public Sub New(ByVal ErrorNumber As Integer, _
     ByVal Severity As Integer, _
     ByVal Message As String)

        MyBase.New(ErrorNumber, Severity, Message)

    End Sub

    ''' <summary>
    ''' Creates a new instance of LoginNoUserException using the specified ErrorNumber, Severity, Message and InnerException
    ''' </summary>
    ''' <param name="ErrorNumber">Zallevia error number</param>
    ''' <param name="Severity">Severity of the exception</param>
    ''' <param name="Message">Exception message</param>
    ''' <param name="InnerException">Exception that caused the the Zallevia Exception</param>
    Public Sub New(ByVal ErrorNumber As Integer, _
     ByVal Severity As Integer, _
     ByVal Message As String, _
     ByVal InnerException As Exception)

        MyBase.New(ErrorNumber, Severity, Message, InnerException)

    End Sub

    Public Sub New(ByVal UserName As String)
        ' Passes the resource key, not display text, so the message follows the current UI
        ' culture at the time it is read.
        Me.New(UserName, "LOGIN_NO_USER_EXCEPTION_MESSAGE")
    End Sub


    Public Sub New(ByVal UserName As String, ByVal Message As String)
        ' The number and severity are always LOGIN_NO_USER_EXCEPTION_NUMBER (11900) and
        ' severity 300, whatever message is given.
        MyBase.New(LoginConstants.LOGIN_NO_USER_EXCEPTION_NUMBER, _
         LoginConstants.LOGIN_NO_USER_EXCEPTION_SEVERITY, _
         Message)
        mUserName = UserName

    End Sub

    ''' <summary>
    ''' Creates a new instance of LoginNoUserException using the data from the provided SerializationInfo and StreamingContext 
    ''' </summary>
    ''' <param name="info">Holds data need to serialize the exception to disk, network, etc.</param>
    ''' <param name="context">Holds the source and destination for the streamed object being deserialized in the instantiated exception class</param>
    ''' <remarks>Used for deserializing the exception class from arbitrary streams</remarks>
    Public Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, _
     ByVal context As System.Runtime.Serialization.StreamingContext)

        MyBase.New(info, context)

        ' The key must match the one written in GetObjectData, or deserialization throws
        ' SerializationException.
        mUserName = info.GetString("UserName")

    End Sub

    ''' <summary>
    ''' Serializes the exception and its data into the provided SerializationInfo
    ''' </summary>
    ''' <param name="info">Holds data need to serialize the exception to disk, network, etc.</param>
    ''' <param name="context">Holds the source and destination for the streamed object being serialized</param>
    ''' <remarks>Derived classes should override to serialize class specific data</remarks>
    <Security.Permissions.SecurityPermissionAttribute(security.permissions.securityAction.Demand, serializationFormatter:=true)> _
    Public Overrides Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, _
     ByVal context As System.Runtime.Serialization.StreamingContext)

        ' Renaming this key breaks reading exceptions that were serialized earlier.
        info.AddValue("UserName", mUserName, GetType(String))

        MyBase.GetObjectData(info, context)
    End Sub

    Public ReadOnly Property UserName() As String
        Get
            Return mUserName
        End Get
    End Property

End Class
