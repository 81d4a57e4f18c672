''' <summary>
''' Who is signed in and where: the server, the users and entities databases, the SQL login or
''' trusted connection, the framework user and culture. The data layer builds its connection string
''' from these and keeps the default transaction here.
''' </summary>
Public Class UserCredentials
    ''' <summary>
    ''' Every field except the three settable strings and mUI is set only by the constructor and
    ''' exposed read-only, so an instance keeps its login identity for its lifetime.
    ''' </summary>
    Private mServer As String
    Private mUsersDatabase As String
    Private mEntitiesDatabase As String
    Private mTrusted As Boolean
    Private mZalleviaUserID As Long
    Private mSQLLogin As String
    Private mPassword As String
    Private mParameters As CredentialParameters
    Private mAllowGUI As Boolean
    Private mCultureID As Long
    Private mSysAdminUser As Boolean
    ''' <summary>
    ''' These three start as an empty string, and their setters turn Nothing into an empty string,
    ''' so their getters never return Nothing.
    ''' </summary>
    Private mApplication As String = ""
    Private mConnectionString As String = ""
    Private mDefaultTransactionID As String = ""
    ''' <summary>
    ''' mUI is created once and exposed without a setter. Callers change preferences through the
    ''' returned object, for example UI.ColorScheme = ZalleviaColorScheme.Dark, and every holder of
    ''' this instance sees the change.
    ''' </summary>
    Private mUI As New ZalleviaUISettings()

    ''' <summary>
    ''' The constructor stores its arguments as given, with no checks, so Server, the database
    ''' names, SQLLogin and Password may be Nothing, unlike the three settable strings.
    ''' </summary>
    Public Sub New(ByVal Server As String, ByVal UsersDatabase As String, ByVal EntitiesDatabase As String, ByVal Trusted As Boolean, ByVal ZalleviaUserID As Long, ByVal SQLLogin As String, ByVal Password As String, ByVal Parameters As CredentialParameters, ByVal AllowGUI As Boolean, ByVal CultureID As Long, ByVal SysAdminUser As Boolean)
        mServer = Server
        mUsersDatabase = UsersDatabase
        mEntitiesDatabase = EntitiesDatabase
        mTrusted = Trusted
        mZalleviaUserID = ZalleviaUserID
        mSQLLogin = SQLLogin
        mPassword = Password
        ' A Nothing Parameters argument becomes an empty collection, so Parameters.Count is 0 and
        ' Parameters("key") returns Nothing instead of the access throwing a
        ' NullReferenceException.
        mParameters = If(Parameters, New CredentialParameters())
        mAllowGUI = AllowGUI
        mCultureID = CultureID
        mSysAdminUser = SysAdminUser
    End Sub

    Public ReadOnly Property Server() As String
        Get
            Return mServer
        End Get
    End Property

    Public ReadOnly Property UsersDatabase() As String
        Get
            Return mUsersDatabase
        End Get
    End Property

    Public ReadOnly Property EntitiesDatabase() As String
        Get
            Return mEntitiesDatabase
        End Get
    End Property

    Public ReadOnly Property Trusted() As Boolean
        Get
            Return mTrusted
        End Get
    End Property

    Public ReadOnly Property ZalleviaUserID() As Long
        Get
            Return mZalleviaUserID
        End Get
    End Property

    Public ReadOnly Property SQLLogin() As String
        Get
            Return mSQLLogin
        End Get
    End Property

    Public ReadOnly Property Password() As String
        Get
            Return mPassword
        End Get
    End Property

    ''' <summary>
    ''' This returns the stored collection itself, so values added through it stay with these
    ''' credentials.
    ''' </summary>
    Public ReadOnly Property Parameters() As CredentialParameters
        Get
            Return mParameters
        End Get
    End Property

    Public ReadOnly Property AllowGUI() As Boolean
        Get
            Return mAllowGUI
        End Get
    End Property

    Public ReadOnly Property CultureID() As Long
        Get
            Return mCultureID
        End Get
    End Property

    Public ReadOnly Property SysAdminUser() As Boolean
        Get
            Return mSysAdminUser
        End Get
    End Property

    ''' <summary>
    ''' The application name the connections report to the server; empty for the data layer's own.
    ''' </summary>
    Public Property Application() As String
        Get
            Return mApplication
        End Get
        Set(ByVal value As String)
            mApplication = If(value, "")
        End Set
    End Property

    ''' <summary>
    ''' The connection string starts empty and is filled in from outside; assigning Nothing stores
    ''' an empty string.
    ''' </summary>
    Public Property ConnectionString() As String
        Get
            Return mConnectionString
        End Get
        Set(ByVal value As String)
            mConnectionString = If(value, "")
        End Set
    End Property

    Public Property DefaultTransactionID() As String
        Get
            Return mDefaultTransactionID
        End Get
        Set(ByVal value As String)
            mDefaultTransactionID = If(value, "")
        End Set
    End Property

    Public ReadOnly Property UI() As ZalleviaUISettings
        Get
            Return mUI
        End Get
    End Property
End Class

''' <summary>
''' Named values that travel with the credentials, such as the licence parameters of the login.
''' </summary>
<Serializable()> _
Public Class CredentialParameters
    Inherits System.Collections.Specialized.NameValueCollection
End Class
