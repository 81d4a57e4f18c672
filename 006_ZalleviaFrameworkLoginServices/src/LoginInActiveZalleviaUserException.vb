Imports System.Runtime.Serialization

''' <summary>
''' Used to indicate that a user login attempt was unsuccessful beacuse the ZalleviaUser record is no longer active
''' </summary>
<Serializable()> _
Public Class LoginInActiveZalleviaUserException
    Inherits LoginException

    ''' <summary>
    ''' Set only by the (UserName, ZalleviaUserID, Message) constructor and by deserialization.
    ''' Every other constructor leaves Nothing and 0 here.
    ''' </summary>
    Private mUserName As String
    Private mZalleviaUserID As Long

    Public Overrides ReadOnly Property Message() As String
        Get
            ' The base message is treated as a resource key and localized on every read, with
            ' the user name as {0}. Plain text that is not a key passes through unchanged, so
            ' any braces in it must be valid format items. A Nothing user name formats as
            ' empty text.
            Return String.Format(LoginConstants.GetLocalizedString(MyBase.Message), mUserName)
        End Get
    End Property

    ''' <summary>
    ''' Creates a new instance of LoginInActiveZalleviaUserException using the default values and localization
    ''' </summary>
    Public Sub New()
    End Sub
    ''' <summary>
    ''' Creates a new instance of LoginInActiveZalleviaUserException using the the specified ErrorNumber, Severity and localization
    ''' </summary>
    ''' <param name="ErrorNumber">Zallevia error number</param>
    ''' <param name="Severity">Severity of the exception</param>
    Public Sub New(ByVal ErrorNumber As Integer, _
     ByVal Severity As Integer)

        MyBase.New(ErrorNumber, Severity)

    End Sub
    ''' <summary>
    ''' Creates a new instance of LoginInActiveZalleviaUserException using the the specified ErrorNumber and localization
    ''' </summary>
    ''' <param name="ErrorNumber">Zallevia error number</param>
    Public Sub New(ByVal ErrorNumber As Integer)

        MyBase.New(ErrorNumber)

    End Sub
    ''' <summary>
    ''' Creates a new instance of LoginInActiveZalleviaUserException using the specified ErrorNumber, Severity and Message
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
    ''' Creates a new instance of LoginInActiveZalleviaUserException using the specified ErrorNumber, Severity, Message and InnerException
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

    ''' <summary>
    ''' Creates a new instance of LoginInActiveZalleviaUserException using Message
    ''' </summary>
    ''' <param name="Message">Exception message</param>
    Public Sub New(ByVal Message As String)
        MyBase.New(Message)
    End Sub


    Public Sub New(ByVal UserName As String, ByVal ZalleviaUserID As Long)
        ' Uses the resource key, not display text; the Message property localizes it when
        ' read.
        Me.New(UserName, ZalleviaUserID, "LOGIN_INACTIVE_ZALLEVIA_USER_EXCEPTION_MESSAGE")
    End Sub

    Public Sub New(ByVal UserName As String, ByVal ZalleviaUserID As Long, ByVal Message As String)
        ' The number and severity are fixed to the inactive-user constants (11950, 300),
        ' whatever the caller expects.
        MyBase.New(LoginConstants.LOGIN_INACTIVE_ZALLEVIA_USER_EXCEPTION_NUMBER, _
         LoginConstants.LOGIN_INACTIVE_ZALLEVIA_USER_EXCEPTION_SEVERITY, _
         Message)

        mUserName = UserName
        mZalleviaUserID = ZalleviaUserID

    End Sub

    ''' <summary>
    ''' Creates a new instance of LoginInActiveZalleviaUserException using the data from the provided SerializationInfo and StreamingContext 
    ''' </summary>
    ''' <param name="info">Holds data need to serialize the exception to disk, network, etc.</param>
    ''' <param name="context">Holds the source and destination for the streamed object being deserialized in the instantiated exception class</param>
    ''' <remarks>Used for deserializing the exception class from arbitrary streams</remarks>
    Public Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, _
     ByVal context As System.Runtime.Serialization.StreamingContext)

        ' The base restores the message and its own data first; the two field reads below need
        ' the keys that GetObjectData writes.
        MyBase.New(info, context)

        ' These key names must match the ones written in GetObjectData, or deserialization
        ' throws SerializationException.
        mUserName = info.GetString("UserName")
        mZalleviaUserID = info.GetInt64("ZalleviaUserID")

    End Sub

    ''' <summary>
    ''' Serializes the exception and its data into the provided SerializationInfo
    ''' </summary>
    ''' <param name="info">Holds data need to serialize the exception to disk, network, etc.</param>
    ''' <param name="context">Holds the source and destination for the streamed object being serialized</param>
    ''' <remarks>Derived classes should override to serialize class specific data</remarks>
    <Security.Permissions.SecurityPermissionAttribute(Security.Permissions.SecurityAction.Demand, SerializationFormatter:=True)> _
    Public Overrides Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, _
     ByVal context As System.Runtime.Serialization.StreamingContext)

        ' Adds the user name and ID before the base data. Renaming either key breaks reading
        ' exceptions that were serialized earlier.
        info.AddValue("UserName", mUserName, GetType(String))
        info.AddValue("ZalleviaUserID", mZalleviaUserID, GetType(Long))

        MyBase.GetObjectData(info, context)
    End Sub

    Public ReadOnly Property UserName() As String
        Get
            Return mUserName
        End Get
    End Property

    Public ReadOnly Property ZalleviaUserID() As Long
        Get
            Return mZalleviaUserID
        End Get
    End Property


End Class
