' Holds the settings for one sign-in as named attributes declared on the class, and turns them
' into a UserCredentials by signing in. Each property getter reads its value through GetAttribute.
' On AttributeNotFoundException it publishes the error and returns a fallback. Each setter
' overrides the in-memory attribute value for the runtime type. Login is the entry point: with no
' server it first fills Server, Trusted and SQLLogin from the saved connection preferences in
' LastKnownServerExists. It then loops over attempts, where ShowLoginDialog may collect values and
' ValidateLogin checks them against the users database. NewCredentials turns the current settings
' into credentials, both for the lookup connection and for the credentials handed back.
Imports Zallevia.Framework.ExceptionManagement
Imports Zallevia.Framework.AttributeManagement
Imports Zallevia.Framework.AttributeManagement.Interfaces
Imports Zallevia.Framework.AttributeManagement.Exceptions
Imports Zallevia.Framework.DataServices

''' <summary>
''' Each declaration gives a setting's name, its type and a default written as a string. The getters
''' below convert the stored value themselves. Trusted, SuggestedTrusted and ValidateUserLicense are
''' declared as String but are exposed as Boolean properties.
''' </summary>
<Attribute(GetType(TorroVo), "Application", GetType(String), DefaultValue:="")>
<Attribute(GetType(TorroVo), "MaxLoginAttempts", GetType(Integer), DefaultValue:="3")>
<Attribute(GetType(TorroVo), "AllowGUI", GetType(Boolean), DefaultValue:="true")>
<Attribute(GetType(TorroVo), "ValidateUserLicense", GetType(String), DefaultValue:="true")>
<Attribute(GetType(TorroVo), "SuggestedPassword", GetType(String), DefaultValue:="")>
<Attribute(GetType(TorroVo), "SuggestedSQLLogin", GetType(String), DefaultValue:="")>
<Attribute(GetType(TorroVo), "SuggestedTrusted", GetType(String), DefaultValue:="false")>
<Attribute(GetType(TorroVo), "SuggestedEntitiesDatabase", GetType(String), DefaultValue:="")>
<Attribute(GetType(TorroVo), "SuggestedUsersDatabase", GetType(String), DefaultValue:="")>
<Attribute(GetType(TorroVo), "SuggestedServer", GetType(String), DefaultValue:="")>
<Attribute(GetType(TorroVo), "DisplayEntitiesDbInLoginCaption", GetType(Boolean), DefaultValue:="false")>
<Attribute(GetType(TorroVo), "DisplayServerInLoginCaption", GetType(Boolean), DefaultValue:="true")>
<Attribute(GetType(TorroVo), "ZalleviaUserID", GetType(Integer), DefaultValue:="-1")>
<Attribute(GetType(TorroVo), "LoginCaption", GetType(String), DefaultValue:="Zallevia")>
<Attribute(GetType(TorroVo), "Password", GetType(String), DefaultValue:="")>
<Attribute(GetType(TorroVo), "SQLLogin", GetType(String), DefaultValue:="")>
<Attribute(GetType(TorroVo), "SysAdminUser", GetType(Boolean), DefaultValue:="false")>
<Attribute(GetType(TorroVo), "CultureID", GetType(Integer), DefaultValue:="-1")>
<Attribute(GetType(TorroVo), "BrandingImage", GetType(String), DefaultValue:="Default")>
<Attribute(GetType(TorroVo), "Trusted", GetType(String), DefaultValue:="false")>
<Attribute(GetType(TorroVo), "EntitiesDatabase", GetType(String), DefaultValue:="")>
<Attribute(GetType(TorroVo), "UsersDatabase", GetType(String), DefaultValue:="")>
<Attribute(GetType(TorroVo), "Server", GetType(String), DefaultValue:="")>
Public Class TorroVo
    Implements ISupportsAttributes

    Private m_sDateFormat As String = String.Empty
    Private m_bLicenseIsTemporary As Boolean = False
    ''' <summary>
    ''' NewCredentials passes this into every UserCredentials it builds, including the one used only
    ''' for the user lookup.
    ''' </summary>
    Private m_oLicenseParameters As New CredentialParameters()

    ''' <summary>
    ''' Lookup is keyed by the runtime type from Me.GetType(). In a derived class it therefore
    ''' uses the derived type rather than TorroVo.
    ''' </summary>
    Public Function GetAttribute(ByVal Name As String) As Zallevia.Framework.AttributeManagement.Attribute _
    Implements ISupportsAttributes.GetAttribute
        ' Every property goes through this lookup. The getters catch AttributeNotFoundException
        ' for a name that isn't declared, but the setters do not, so a missing name in a setter
        ' reaches the caller.
        Return AttributeManager.GetAttribute(Me.GetType(), Name)
    End Function

    Public Property LoginCaption() As String
        Get
            Try
                ' A missing attribute yields Nothing. Comparisons such as Me.Server = "" in Login
                ' still treat Nothing as empty, because VB's string equality counts Nothing and ""
                ' as equal.
                Return GetAttribute("LoginCaption").AttributeValue.ToString

            Catch ex As AttributeNotFoundException
                ExceptionManager.Publish(ex)
                Return Nothing
            End Try


        End Get
        Set(ByVal Value As String)
            ' Login writes these properties back from the dialog and from the saved connection
            ' state, so later reads in the same login see the new values.
            AttributeManager.OverrideInMemoryAttributeValue(GetAttribute("LoginCaption"), Value, Me.GetType())
        End Set
    End Property


    Public Property DisplayServerInLoginCaption() As Boolean
        Get
            Try

                ' CType converts the stored value. A value that can't become a Boolean raises
                ' InvalidCastException, which the catch below does not handle.
                Return CType(GetAttribute("DisplayServerInLoginCaption").AttributeValue.Value, Boolean)

            Catch ex As AttributeNotFoundException
                ExceptionManager.Publish(ex)
                Return False

            End Try
        End Get
        Set(ByVal Value As Boolean)
            AttributeManager.OverrideInMemoryAttributeValue(GetAttribute("DisplayServerInLoginCaption"), Value, Me.GetType())
        End Set
    End Property


    Public Property DisplayEntitiesDbInLoginCaption() As Boolean
        Get
            Try
                Return CType(GetAttribute("DisplayEntitiesDbInLoginCaption").AttributeValue.Value, Boolean)

            Catch ex As AttributeNotFoundException
                ExceptionManager.Publish(ex)
                Return False

            End Try
        End Get
        Set(ByVal Value As Boolean)
            AttributeManager.OverrideInMemoryAttributeValue(GetAttribute("DisplayEntitiesDbInLoginCaption"), Value, Me.GetType())
        End Set
    End Property


    Public Property Application() As String
        Get
            Try

                ' Login uses this only when NewCredentials copies it onto the credentials it
                ' builds.
                Return GetAttribute("Application").AttributeValue.ToString

            Catch ex As AttributeNotFoundException
                ExceptionManager.Publish(ex)
                Return Nothing

            End Try


        End Get
        Set(ByVal Value As String)
            AttributeManager.OverrideInMemoryAttributeValue(GetAttribute("Application"), Value, Me.GetType())
        End Set
    End Property


    Public Property Server() As String
        Get
            Try

                ' Nothing here counts as no server in Login, and the dialog replaces it with
                ' SuggestedServer.
                Return GetAttribute("Server").AttributeValue.ToString

            Catch ex As AttributeNotFoundException
                ExceptionManager.Publish(ex)
                Return Nothing

            End Try


        End Get
        Set(ByVal Value As String)
            AttributeManager.OverrideInMemoryAttributeValue(GetAttribute("Server"), Value, Me.GetType())
        End Set
    End Property


    Public Property UsersDatabase() As String
        Get
            Try

                Return GetAttribute("UsersDatabase").AttributeValue.ToString

            Catch ex As AttributeNotFoundException
                ExceptionManager.Publish(ex)
                Return Nothing

            End Try


        End Get
        Set(ByVal Value As String)
            AttributeManager.OverrideInMemoryAttributeValue(GetAttribute("UsersDatabase"), Value, Me.GetType())
        End Set
    End Property


    Public Property EntitiesDatabase() As String
        Get
            Try

                Return GetAttribute("EntitiesDatabase").AttributeValue.ToString

            Catch ex As AttributeNotFoundException
                ExceptionManager.Publish(ex)
                Return Nothing

            End Try


        End Get
        Set(ByVal Value As String)
            AttributeManager.OverrideInMemoryAttributeValue(GetAttribute("EntitiesDatabase"), Value, Me.GetType())
        End Set
    End Property

    Public Property ZalleviaUserID() As Long
        Get

            Try

                ' The value is read as Integer and widened to the Long return type. A missing
                ' attribute yields 0 rather than the declared default of -1. The value identifies
                ' the connection that ValidateLogin uses for the lookup, before the signed-in
                ' user's ID is known.
                Return CType(GetAttribute("ZalleviaUserID").AttributeValue.Value, Integer)

            Catch ex As AttributeNotFoundException
                ExceptionManager.Publish(ex)
                Return 0
            End Try

        End Get
        Set(ByVal Value As Long)
            AttributeManager.OverrideInMemoryAttributeValue(GetAttribute("ZalleviaUserID"), Value, Me.GetType())
        End Set

    End Property

    Public Property BrandingImage() As String
        Get
            Try

                Return GetAttribute("BrandingImage").AttributeValue.ToString

            Catch ex As AttributeNotFoundException
                ExceptionManager.Publish(ex)
                ' This fallback matches the declared default, and ShowLoginDialog treats "Default"
                ' as meaning no branding image.
                Return "Default"

            End Try


        End Get
        Set(ByVal Value As String)
            AttributeManager.OverrideInMemoryAttributeValue(GetAttribute("BrandingImage"), Value, Me.GetType())
        End Set
    End Property

    Public Property CultureID() As Long
        Get

            Try

                ' Read as Integer like ZalleviaUserID, so a Long outside the Integer range
                ' raises OverflowException, which the catch does not handle. A missing
                ' attribute yields 0 here, not the declared default of -1.
                Return CType(GetAttribute("CultureID").AttributeValue.Value, Integer)


            Catch ex As AttributeNotFoundException
                ExceptionManager.Publish(ex)
                Return 0

            End Try


        End Get
        Set(ByVal Value As Long)
            AttributeManager.OverrideInMemoryAttributeValue(GetAttribute("CultureID"), Value, Me.GetType())
        End Set

    End Property

    Public Property SysAdminUser() As Boolean
        Get

            Try

                ' This value is only carried into UserCredentials by NewCredentials; nothing in
                ' this class checks it.
                Return CType(GetAttribute("SysAdminUser").AttributeValue.Value, Boolean)


            Catch ex As AttributeNotFoundException
                ExceptionManager.Publish(ex)
                Return False

            End Try

        End Get
        Set(ByVal Value As Boolean)
            AttributeManager.OverrideInMemoryAttributeValue(GetAttribute("SysAdminUser"), Value, Me.GetType())
        End Set
    End Property


    Public Property Trusted() As Boolean
        Get
            Try

                ' When true, ValidateLogin looks up the Windows user name instead of SQLLogin, and
                ' the dialog starts with the trusted option ticked.
                Return CType(GetAttribute("Trusted").AttributeValue.Value, Boolean)


            Catch ex As AttributeNotFoundException
                ExceptionManager.Publish(ex)
                Return False

            End Try

        End Get
        Set(ByVal Value As Boolean)
            AttributeManager.OverrideInMemoryAttributeValue(GetAttribute("Trusted"), Value, Me.GetType())
        End Set
    End Property

    Public Property SQLLogin() As String
        Get
            Try

                ' This is the user name looked up in vwUsers unless Trusted is set. It is also
                ' passed, with Password, into every credentials object.
                Return GetAttribute("SQLLogin").AttributeValue.ToString

            Catch ex As AttributeNotFoundException
                ExceptionManager.Publish(ex)
                Return Nothing

            End Try


        End Get
        Set(ByVal Value As String)
            AttributeManager.OverrideInMemoryAttributeValue(GetAttribute("SQLLogin"), Value, Me.GetType())
        End Set
    End Property

    Public Property [Password](Optional ByVal bDefaultValueUpdate As Boolean = False) As String
        Get
            Try

                Return GetAttribute("Password").AttributeValue.ToString

            Catch ex As AttributeNotFoundException
                ExceptionManager.Publish(ex)
                Return Nothing

            End Try

        End Get
        Set(ByVal strName As String)
            AttributeManager.OverrideInMemoryAttributeValue(GetAttribute("Password"), strName, Me.GetType())
        End Set
    End Property

    Public Property MaxLoginAttempts() As Integer
        Get
            Try

                ' With 0 or less the attempt loop in Login never runs, and Login throws the
                ' past-maximum exception straight away.
                Return CType(GetAttribute("MaxLoginAttempts").AttributeValue.Value, Integer)


            Catch ex As AttributeNotFoundException
                ExceptionManager.Publish(ex)
                Return 0

            End Try

        End Get
        Set(ByVal Value As Integer)
            AttributeManager.OverrideInMemoryAttributeValue(GetAttribute("MaxLoginAttempts"), Value, Me.GetType())
        End Set
    End Property

    Public Property AllowGUI() As Boolean
        Get
            Try

                ' When false, Login never shows a dialog, and the first failed attempt's exception
                ' leaves Login unchanged.
                Return CType(GetAttribute("AllowGUI").AttributeValue.Value, Boolean)


            Catch ex As AttributeNotFoundException
                ExceptionManager.Publish(ex)
                Return False

            End Try

        End Get
        Set(ByVal Value As Boolean)
            AttributeManager.OverrideInMemoryAttributeValue(GetAttribute("AllowGUI"), Value, Me.GetType())
        End Set
    End Property


    ' Dynamic License Settings

    Private ReadOnly Property SuggestedServer() As String
        Get
            Try

                ' The Suggested values are read only by ShowLoginDialog. There they fill fields
                ' whose real setting is empty, and they are never written back except through what
                ' the user confirms.
                Return GetAttribute("SuggestedServer").AttributeValue.ToString

            Catch ex As AttributeNotFoundException
                ExceptionManager.Publish(ex)
                Return Nothing

            End Try
        End Get
    End Property


    Private ReadOnly Property SuggestedUsersDatabase() As String
        Get
            Try

                Return GetAttribute("SuggestedUsersDatabase").AttributeValue.ToString

            Catch ex As AttributeNotFoundException
                ExceptionManager.Publish(ex)
                Return Nothing

            End Try
        End Get
    End Property

    Private ReadOnly Property SuggestedEntitiesDatabase() As String
        Get
            Try

                Return GetAttribute("SuggestedEntitiesDatabase").AttributeValue.ToString

            Catch ex As AttributeNotFoundException
                ExceptionManager.Publish(ex)
                Return Nothing

            End Try
        End Get
    End Property

    Private ReadOnly Property SuggestedTrusted() As Boolean
        Get
            Try

                ' CBool does the same conversion as CType with Boolean in the other getters.
                Return CBool(GetAttribute("SuggestedTrusted").AttributeValue.Value)


            Catch ex As AttributeNotFoundException
                ExceptionManager.Publish(ex)
                Return False

            End Try
        End Get
    End Property


    Private ReadOnly Property SuggestedSQLLogin() As String
        Get
            Try

                Return GetAttribute("SuggestedSQLLogin").AttributeValue.ToString

            Catch ex As AttributeNotFoundException
                ExceptionManager.Publish(ex)
                Return Nothing

            End Try
        End Get
    End Property

    Private ReadOnly Property SuggestedPassword() As String
        Get
            Try

                Return GetAttribute("SuggestedPassword").AttributeValue.ToString

            Catch ex As AttributeNotFoundException
                ExceptionManager.Publish(ex)
                Return Nothing

            End Try
        End Get
    End Property


    ''' <summary>
    ''' Determine wether to validate for for a specific license
    ''' When disabling this attribute the developer needs to ensure that the installation process
    ''' dose not allow user to have the access rights not specified by their purchased modules
    ''' </summary>
    Public Property ValidateUserLicense() As Boolean
        Get
            Try
                Return True
            Catch ex As AttributeNotFoundException
                ExceptionManager.Publish(ex)
                'If no license what's the point in ever validating it
                Return False
            End Try
        End Get
        Set(ByVal Value As Boolean)

            AttributeManager.OverrideInMemoryAttributeValue(GetAttribute("ValidateUserLicense"), Value, Me.GetType())

        End Set
    End Property

    Public ReadOnly Property LicenseIsTemporary() As Boolean
        Get
            Return m_bLicenseIsTemporary
        End Get
    End Property

    Public ReadOnly Property LicenseParameters() As CredentialParameters
        Get
            Return Me.m_oLicenseParameters
        End Get
    End Property

    Public ReadOnly Property SQLServerDateFormat() As String
        Get
            Return m_sDateFormat
        End Get
    End Property

    ''' <summary>
    ''' Signs in with the settings above and hands back the signed-in user's credentials. With
    ''' AllowGUI, LoginDialog asks for the values before each attempt, up to MaxLoginAttempts, and a
    ''' failed attempt is shown before the next; silently the settings are tried once. The user must
    ''' be an active user of the users database and, with ValidateUserLicense, hold a valid license.
    ''' </summary>
    Public Function Login() As UserCredentials
        ' Without a server, the last known or master server of the connection settings is used.
        If Me.Server = "" Then LastKnownServerExists()
        ' Each pass runs one attempt, so MaxLoginAttempts = 3 allows at most three dialogs and
        ' three validations.
        For nAttempt As Integer = 1 To Me.MaxLoginAttempts
            ' With AllowGUI the dialog is shown before every attempt, the first included.
            ' Cancelling ends the whole login with the cancelled exception whatever the attempt
            ' number.
            If Me.AllowGUI AndAlso Not ShowLoginDialog() Then
                Throw New LoginException(LoginConstants.LOGIN_CANCELLED_EXCEPTION_NUMBER, LoginConstants.LOGIN_CANCELLED_EXCEPTION_SEVERITY, _
                    LoginConstants.GetLocalizedString(LoginConstants.LOGIN_CANCELLED_EXCEPTION_MESSAGE))
            End If
            ' The filter catches a failure only when a further attempt remains. So with
            ' MaxLoginAttempts = 3, failures on attempts 1 and 2 are shown, and the exception from
            ' attempt 3 leaves Login as thrown.
            Try
                Return ValidateLogin()
            Catch ex As Exception When Me.AllowGUI AndAlso nAttempt < Me.MaxLoginAttempts
                ' The message is shown before the loop moves on, so the user sees why the last
                ' attempt failed before the dialog reopens with the values they entered.
                MessageBox.Show(ex.Message, Me.LoginCaption, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End Try
        Next
        ' Because the last attempt's failure escapes the filter above, this line is reached only
        ' when MaxLoginAttempts is below 1.
        Throw LoginConstants.CreateGeneralLoginException(LoginConstants.GetLocalizedString(LoginConstants.PAST_MAXIMUM_ATTEMPTS_EXCEPTION_MESSAGE), Nothing)
    End Function

    ''' <summary>
    ''' Shows LoginDialog filled from the settings (a blank one takes its Suggested value) and keeps
    ''' what was entered. False when the dialog is cancelled.
    ''' </summary>
    Private Function ShowLoginDialog() As Boolean
        ' A new dialog is built for each attempt, and Using disposes it when the function returns,
        ' on both the cancel path and the OK path.
        Using dlg As New LoginDialog()
            dlg.Text = Me.LoginCaption
            ' Example: LoginCaption "Zallevia", Server "SQL01" and EntitiesDatabase "Ent", with
            ' both display flags on, give the caption "Zallevia - SQL01 - Ent". An empty server or
            ' database adds nothing.
            If Me.DisplayServerInLoginCaption AndAlso Me.Server <> "" Then dlg.Text &= " - " & Me.Server
            If Me.DisplayEntitiesDbInLoginCaption AndAlso Me.EntitiesDatabase <> "" Then dlg.Text &= " - " & Me.EntitiesDatabase
            ' The image is loaded only when the setting differs from "Default" and names an
            ' existing file. Otherwise the panel keeps its own background.
            If Me.BrandingImage <> "Default" AndAlso IO.File.Exists(Me.BrandingImage) Then dlg.Panel1.BackgroundImage = Image.FromFile(Me.BrandingImage)
            dlg.ServerVisible = True
            dlg.UsersDatabaseVisible = True
            dlg.EntitiesDatabaseVisible = True
            dlg.TrustedVisible = True
            dlg.ServerName = Suggested(Me.Server, Me.SuggestedServer)
            dlg.UsersDatabaseName = Suggested(Me.UsersDatabase, Me.SuggestedUsersDatabase)
            dlg.EntitiesDatabaseName = Suggested(Me.EntitiesDatabase, Me.SuggestedEntitiesDatabase)
            ' The box is ticked if either value is true, so a suggestion can tick it but never
            ' clear it.
            dlg.TrustedSelected = Me.Trusted OrElse Me.SuggestedTrusted
            dlg.UserName = Suggested(Me.SQLLogin, Me.SuggestedSQLLogin)
            dlg.Password(False) = Suggested(Me.Password, Me.SuggestedPassword)
            ' The settings are copied back only after OK, so a cancelled dialog leaves every
            ' setting as it was.
            If dlg.ShowDialog() <> DialogResult.OK Then Return False
            Me.Server = dlg.ServerName
            Me.UsersDatabase = dlg.UsersDatabaseName
            Me.EntitiesDatabase = dlg.EntitiesDatabaseName
            Me.Trusted = dlg.TrustedSelected
            Me.SQLLogin = dlg.UserName
            ' The entered values replace the in-memory settings. The next attempt's dialog
            ' therefore starts from what was typed last, not from the suggestions.
            Me.Password = dlg.Password(False)
            Return True
        End Using
    End Function

    Private Shared Function Suggested(ByVal Value As String, ByVal Suggestion As String) As String
        ' An empty or Nothing value falls back to the suggestion, and a Nothing suggestion becomes
        ' "". Example: Value "" with Suggestion "SQL01" gives "SQL01", and Value "" with
        ' Suggestion Nothing gives "".
        Return If(Value <> "", Value, If(Suggestion, ""))
    End Function

    ''' <summary>
    ''' One login attempt with the settings: connects, finds the user in the users database's
    ''' vwUsers (by the SQL login, or the Windows user name when trusted) and, with
    ''' ValidateUserLicense, loads and checks the user's licenses.
    ''' </summary>
    Private Function ValidateLogin() As UserCredentials
        ' For a trusted login the current Windows account name is looked up in place of SQLLogin.
        Dim sUserName As String = If(Me.Trusted, Environment.UserName, Me.SQLLogin)
        ' Every missing item is collected first, so one exception reports all gaps at once, in the
        ' order server, users database, entities database, user.
        Dim lstMissing As New ArrayList()
        If Me.Server = "" Then lstMissing.Add(LoginConstants.GetLocalizedString(LoginConstants.MISSING_SERVER_MESSAGE))
        If Me.UsersDatabase = "" Then lstMissing.Add(LoginConstants.GetLocalizedString(LoginConstants.MISSING_USERS_DATABASE_MESSAGE))
        If Me.EntitiesDatabase = "" Then lstMissing.Add(LoginConstants.GetLocalizedString(LoginConstants.MISSING_ENTITIES_DATABASE_MESSAGE))
        If sUserName = "" Then lstMissing.Add(LoginConstants.GetLocalizedString(LoginConstants.MISSING_USER_MESSAGE))
        If lstMissing.Count > 0 Then Throw LoginConstants.CreateMissingInformationException(lstMissing)

        Dim dtUser As DataTable
        Try
            ' The lookup connection is built with ZalleviaUserID because the real user ID comes
            ' from this query. Closing brackets in the database name are doubled, so "Users]X"
            ' becomes [Users]]X], which stays one bracketed name.
            Dim oData As New DataAction(NewCredentials(Me.ZalleviaUserID))
            ' The database is a name and goes into the statement; the user is a parameter.
            dtUser = oData.GetDataTableParametrized("SELECT ID, IsActive FROM [" & Me.UsersDatabase.Replace("]", "]]") & "].dbo.vwUsers WHERE UserID = @UserID", _
                CommandType.Text, New IDataParameter() {oData.GetDataParameter("@UserID", sUserName)})
        Catch ex As ZalleviaDataLoginException When ex.ErrorNumber = 4060
            ' The connection opens on the entities database.
            Throw LoginConstants.CreateFormattedLoginException(ex.Message, ex)
        Catch ex As ZalleviaDataLoginException
            ' Any other login failure is reported as being unable to log in to the server.
            ' Exceptions that are not Zallevia data exceptions leave unwrapped.
            Throw LoginConstants.CreateGeneralLoginException(LoginConstants.GetLocalizedString(LoginConstants.UNABLE_TO_LOGIN_TO_DBSERVER), ex)
        Catch ex As ZalleviaDataNoServerException
            Throw LoginConstants.CreateGeneralLoginException(LoginConstants.GetLocalizedString(LoginConstants.UNABLE_TO_CONNECT_TO_DBSERVER), ex)
        Catch ex As ZalleviaDataException
            ' This catch comes last so that the more specific login and no-server cases above are
            ' matched first.
            Throw LoginConstants.CreateGeneralLoginException(LoginConstants.GetLocalizedString(LoginConstants.UNABLE_TO_VERIFY_TO_USERDB), ex)
        End Try
        ' No matching row means the name is unknown, which is reported with the name that was
        ' looked up.
        If dtUser.Rows.Count = 0 Then Throw New LoginNoUserException(sUserName)
        ' Only the first row is used if several rows match the user name.
        Dim nUserID As Long = CLng(dtUser.Rows(0)("ID"))
        If Not CBool(dtUser.Rows(0)("IsActive")) Then Throw New LoginInActiveZalleviaUserException(sUserName, nUserID)

        ' The returned credentials carry the ID found in vwUsers, not ZalleviaUserID.
        Dim oCredentials As UserCredentials = NewCredentials(nUserID)
        If Me.ValidateUserLicense Then
            Try
                ' Only whether loading the licenses throws matters here. Any exception becomes a
                ' license validation failure that keeps the original as its inner exception.
                Call New Zallevia.Framework.Licensing.Licensing5Manager(oCredentials).GetUserLicenses(nUserID)
            Catch ex As Exception
                Throw LoginConstants.CreateGeneralLoginException(LoginConstants.GetLocalizedString(LoginConstants.UNABLE_TO_VALIDATE_LICENSE), ex)
            End Try
        End If
        Return oCredentials
    End Function

    Private Function NewCredentials(ByVal UserID As Long) As UserCredentials
        ' Every property is read at call time, so values just entered in the dialog, or found by
        ' LastKnownServerExists, are the ones used.
        Dim oCredentials As New UserCredentials(Me.Server, Me.UsersDatabase, Me.EntitiesDatabase, Me.Trusted, UserID, Me.SQLLogin, Me.Password, _
            Me.LicenseParameters, Me.AllowGUI, Me.CultureID, Me.SysAdminUser)
        ' Application is set after construction, as the constructor takes no application argument.
        oCredentials.Application = Me.Application
        Return oCredentials
    End Function

    ''' <summary>
    ''' Loads the last server entry from the information theobjects
    ''' IF successful Connects None unless
    '''  Datasets are non-trusted and need a user 
    ''' </summary>
    ''' <remarks></remarks>
    Private Function LastKnownServerExists() As Boolean
        ' The result starts false and is set true on most paths. It stays false only when a server
        ' is found, its trust flag is true and, on the last-known path, its name is not empty.
        Dim bResult As Boolean = False

        Dim theObjects As New ZalleviaConnectionState() ' Constructor
        'Replacement for registry read of Zallevia-specific information
        theObjects.LoadConnectionPreferences()

        ' The saved preference decides which source is tried: the existing connection
        ' configuration, the last known state, or, for any other type, nothing.
        Select Case theObjects.PreferredConnectionType
            Case ZalleviaConnectionState.ZalleviaConnectTypes.ExistingConnection
                'Try to read the config infromation from the theobjects
                theObjects.LoadAutomaticConfigInfo()
                ' With no master server name, no setting is changed and the result is true.
                If theObjects.MasterServerName = "" Then
                    'We have already loaded the OOB connection
                    bResult = True
                Else
                    'We have zallevia connection info 
                    'We will check the Master server connection 
                    'without login attempt
                    'Setting CheapCheck to true will force it to 
                    'use the private variable stored in Theobject mSvrStatusList
                    'this would prevent additional (slow) connection tests
                    'understand that the successful theobject mMasterServerName connection may be wrong. 
                    Dim srv As ZalleviaServer = theObjects.GetServer(ZalleviaServer.ZalleviaServerTypes.Master)
                    ' CheckServerState returns an Integer, and it is compared to the
                    ' ZalleviaServerStates member by its numeric value.
                    Dim status As Integer = srv.CheckServerState(True, False)

                    ' The status is compared with the Found member by its numeric value. Only a
                    ' found server changes Server and Trusted.
                    If status = ZalleviaServer.ZalleviaServerStates.Found Then
                        With srv
                            Me.Server = .NameWInstance
                            Me.Trusted = .IsTrusted

                            ' SQLLogin is taken from the server only for a non-trusted connection,
                            ' and only that case sets the result to true here.
                            If Me.Trusted = False Then
                                'We have a secure server, check for un
                                Me.SQLLogin = .Username
                                bResult = True
                            End If
                        End With
                    Else
                        'Try the local server
                        'This is probably not necessary because the Master Server will always 
                        'be the local server when Theobject loads the config info
                        If theObjects.LocalInstanceName = "" Then
                            ' With no local instance name, the settings are left unchanged.
                            bResult = True
                        Else
                            'Try the local server
                            srv = theObjects.GetServer(ZalleviaServer.ZalleviaServerTypes.Local)
                            ' The local server gets the same quick check as the master, and on
                            ' Found the same copy of name, trust and, if not trusted, user name.
                            status = srv.CheckServerState(True, False)
                            If status = ZalleviaServer.ZalleviaServerStates.Found Then
                                With srv
                                    Me.Server = .NameWInstance
                                    Me.Trusted = .IsTrusted

                                    If Me.Trusted = False Then
                                        'We have a secure server, check for un
                                        Me.SQLLogin = .Username
                                        bResult = True
                                    End If
                                End With
                            Else
                                ' Neither server was found, so the settings stay as they were and
                                ' the result is true.
                                bResult = True
                            End If
                        End If
                    End If
                End If

            Case ZalleviaConnectionState.ZalleviaConnectTypes.LastKnownConnection
                'Load the config info from last known state if we can
                theObjects.LoadLastKnownState()
                ' The last known server is read from the state loaded on the line above, so
                ' LoadLastKnownState must run before GetServer.
                Dim srv As ZalleviaServer = theObjects.GetServer(ZalleviaServer.ZalleviaServerTypes.LastKnown)
                Dim status As Integer = srv.CheckServerState(True, False)

                If status = ZalleviaServer.ZalleviaServerStates.Found Then
                    With srv
                        Me.Server = .NameWInstance
                        Me.Trusted = .IsTrusted

                        If Me.Trusted = False Then
                            'We have a secure server, check for un
                            Me.SQLLogin = .Username
                            bResult = True
                        End If
                    End With
                    ' A found server that is trusted still gives true when its name came back
                    ' empty.
                    bResult = bResult OrElse Me.Server = ""
                Else
                    bResult = True
                End If

            Case Else
                ' Any other preferred connection type changes no setting.
                bResult = True

        End Select
        ' Login leaves the server empty when no source fills it, and ValidateLogin then reports it
        ' missing unless the dialog supplies one.
        Return bResult


    End Function
End Class
