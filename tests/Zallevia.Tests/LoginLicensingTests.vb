Imports System.Reflection
Imports System.Resources
Imports Xunit
Imports Zallevia.Framework.DataServices
Imports Zallevia.Framework.Licensing
Imports Zallevia.Framework.LoginServices

''' <summary>
''' Login (006) against the stand-in SQL Server, silently and through its dialog, and the licence
''' check (005) it runs. No licence key ships, so every user stops at that check; what lies behind
''' it is tried from credentials built as Login builds them. The login settings are process-wide.
''' </summary>
<Collection("StandIn")>
Public Class LoginLicensingTests

    ''' <summary>
    ''' The collection's shared fixture, whose Port is the one part of the server address that
    ''' varies from run to run.
    ''' </summary>
    Private ReadOnly Server As StandInFixture

    ''' <summary>
    ''' xUnit hands each test class in the "StandIn" collection the same fixture instance, so every
    ''' test here talks to one server.
    ''' </summary>
    Public Sub New(ByVal Server As StandInFixture)
        Me.Server = Server
    End Sub

    Private ReadOnly Property ServerName() As String
        Get
            Return "127.0.0.1," & Server.Port
        End Get
    End Property

    ''' <summary>
    ''' A silent login (AllowGUI False) with SQL authentication (Trusted False) against the two
    ''' databases; tests that need the dialog, fewer attempts or a blank users database change those
    ''' properties on the returned object before calling Login.
    ''' </summary>
    Private Function NewLogin(ByVal SQLLogin As String, ByVal Password As String) As TorroVo
        Dim login As New TorroVo()
        login.AllowGUI = False
        login.MaxLoginAttempts = 3
        login.Server = ServerName
        login.UsersDatabase = "ZalleviaUsers"
        login.EntitiesDatabase = "ZalleviaEntities"
        login.Trusted = False
        login.SQLLogin = SQLLogin
        login.Password(False) = Password
        Return login
    End Function

    ''' <summary>
    ''' User 601, login_active, on the same server and databases, built directly so that the server
    ''' list and the licensing managers can be exercised without passing through Login.
    ''' </summary>
    Private Function LoginCredentials() As UserCredentials
        Return New UserCredentials(ServerName, "ZalleviaUsers", "ZalleviaEntities", False, 601, "login_active", "Login-Test-1", New CredentialParameters(), False, -1, False)
    End Function

    ''' <summary>
    ''' Looks the key up in the login assembly's own resources for the current UI culture, so the
    ''' assertions compare against the same text Login puts into its exceptions.
    ''' </summary>
    Private Shared Function Text(ByVal Key As String) As String
        Return New ResourceManager("Zallevia.Framework.LoginServices.LoginConstantsResource", GetType(TorroVo).Assembly).GetString(Key)
    End Function

    ''' <summary>
    ''' Drive recognises open forms only by these type names; any other open form is left alone.
    ''' </summary>
    Private Shared ReadOnly LoginForms As String() = {"LoginDialog", "ServerListDialog", "MessageBoxForm"}

    ''' <summary>
    ''' Runs Run while a timer hands the open login dialogs and message boxes to Answer; after 15
    ''' seconds it closes them instead, so a test fails rather than waits.
    ''' </summary>
    Private Shared Sub Drive(ByVal Answer As Action(Of Form), ByVal Run As Action)
        ' Counts timer ticks: at 200 ms each, tick 76 comes about 15 seconds in, when Drive stops
        ' answering and closes the forms.
        Dim ticks As Integer = 0
        ' A WinForms timer fires on the calling thread's message loop, so it ticks only while Run
        ' pumps messages, as a modal dialog does; disposing it when Run returns stops it.
        Using driver As New System.Windows.Forms.Timer() With {.Interval = 200}
            AddHandler driver.Tick, Sub()
                                        ticks += 1
                                        ' ToList takes a snapshot, because Answer and Close change
                                        ' Application.OpenForms while the loop runs.
                                        For Each open As Form In Application.OpenForms.Cast(Of Form)().Where(Function(f) LoginForms.Contains(f.GetType().Name)).ToList()
                                            If ticks > 75 Then open.Close() Else Answer(open)
                                        Next
                                    End Sub
            driver.Start()
            Run()
        End Using
    End Sub

    ''' <summary>
    ''' Searches the whole control tree of Owner and takes the first match; a missing name throws
    ''' rather than silently skipping the click.
    ''' </summary>
    Private Shared Sub Click(ByVal Owner As Form, ByVal Name As String)
        CType(Owner.Controls.Find(Name, True)(0), Button).PerformClick()
    End Sub

    <Fact>
    Public Sub SilentLoginFindsTheUserAndIsRefusedByTheLicenseCheck()
        ' The right name and password get past the database and the user lookup, so the refusal
        ' below can only come from the licence check.
        Dim login = NewLogin("login_active", "Login-Test-1")
        ' No setting turns the check off.
        login.ValidateUserLicense = False
        Dim refused = Assert.Throws(Of LoginException)(Function() login.Login())
        Assert.Equal(LoginConstants.GENERAL_LOGIN_EXCEPTION_NUMBER, refused.ErrorNumber)
        Assert.Equal(Text(LoginConstants.UNABLE_TO_VALIDATE_LICENSE), refused.Message)
        Assert.NotNull(refused.InnerException)
    End Sub

    <Fact>
    Public Sub SilentLoginRefusesWrongPasswordUnknownInactiveAndMissingUsers()
        ' 18456 is SQL Server's login-failed error, carried as the inner exception under the
        ' generic login message.
        Dim wrong = Assert.Throws(Of LoginException)(Function() NewLogin("login_active", "Wrong-Password").Login())
        Assert.Equal(Text(LoginConstants.UNABLE_TO_LOGIN_TO_DBSERVER), wrong.Message)
        Assert.Equal(18456, Assert.IsType(Of ZalleviaDataLoginException)(wrong.InnerException).ErrorNumber)

        Dim unknown = Assert.Throws(Of LoginNoUserException)(Function() NewLogin("login_nouser", "Login-Test-3").Login())
        Assert.Equal(LoginConstants.LOGIN_NO_USER_EXCEPTION_NUMBER, unknown.ErrorNumber)
        Assert.Equal("login_nouser", unknown.UserName)

        Dim inactive = Assert.Throws(Of LoginInActiveZalleviaUserException)(Function() NewLogin("login_inactive", "Login-Test-2").Login())
        Assert.Equal(LoginConstants.LOGIN_INACTIVE_ZALLEVIA_USER_EXCEPTION_NUMBER, inactive.ErrorNumber)
        ' 602 is the user ID the server returns for login_inactive, carried on the exception.
        Assert.Equal(602L, inactive.ZalleviaUserID)

        Dim blank = NewLogin("", "")
        ' With both the user and the users database blank, one exception collects both
        ' missing-item messages.
        blank.UsersDatabase = ""
        Dim missing = Assert.Throws(Of LoginException)(Function() blank.Login())
        Assert.Equal(LoginConstants.MISSING_LOGIN_INFORMATION_SEVERITY, missing.ErrorNumber)
        Assert.Contains(Text(LoginConstants.MISSING_USERS_DATABASE_MESSAGE), missing.Message)
        Assert.Contains(Text(LoginConstants.MISSING_USER_MESSAGE), missing.Message)
    End Sub

    <Fact>
    Public Sub DialogLoginRetriesWithTheEnteredValuesAndCanBeCancelled()
        Dim login = NewLogin("", "")
        login.AllowGUI = True
        ' Two attempts: the wrong password uses the first, the right one the second, and both
        ' entries must be used up.
        login.MaxLoginAttempts = 2
        ' The first attempt has a wrong password; its message is shown before the second.
        Dim entries As New Queue(Of String)({"Wrong-Password", "Login-Test-1"})
        Dim messages As Integer = 0
        Dim refused As LoginException = Nothing
        Drive(Sub(open)
                  ' The login dialog's form is named ALoginForm; anything else Drive hands over is
                  ' an error message box, counted and closed.
                  If open.Name <> "ALoginForm" Then
                      messages += 1
                      open.Close()
                  ElseIf entries.Count > 0 Then
                      ' Tabbing past the server list button opens nothing (after this tick, so that
                      ' a message it opened would be answered by the next).
                      open.BeginInvoke(Sub()
                                           ' Moving focus onto the server list button and then on
                                           ' to the user name mimics tabbing past it.
                                           open.Controls.Find("cmdDoServerDialog", True)(0).Focus()
                                           open.Controls.Find("txtUserName", True)(0).Focus()
                                       End Sub)
                      ' Picks SQL authentication so the typed name and password are used.
                      CType(open.Controls.Find("optUntrusted", True)(0), RadioButton).Checked = True
                      open.Controls.Find("txtUserName", True)(0).Text = "login_active"
                      open.Controls.Find("txtPassword", True)(0).Text = entries.Dequeue()
                      Click(open, "cmdOK")
                  End If
              End Sub,
              Sub() refused = Assert.Throws(Of LoginException)(Function() login.Login()))
        ' The second attempt logs in and then stops at the licence check; exactly one error
        ' message appeared in between.
        Assert.Equal(Text(LoginConstants.UNABLE_TO_VALIDATE_LICENSE), refused.Message)
        Assert.Empty(entries)
        Assert.Equal(1, messages)
        ' The name entered in the dialog is written back to the login object.
        Assert.Equal("login_active", login.SQLLogin)

        ' The same login object is reused; cancelling its dialog ends Login with the cancelled
        ' error number.
        Drive(Sub(open) Click(open, "cmdCancel"),
              Sub() refused = Assert.Throws(Of LoginException)(Function() login.Login()))
        Assert.Equal(LoginConstants.LOGIN_CANCELLED_EXCEPTION_NUMBER, refused.ErrorNumber)
    End Sub

    <Fact>
    Public Sub ServerListPicksTheServerOfTheCredentials()
        Using picker As New ServerListDialog()
            ' Reads the servers known to the users database behind the credentials; here there is
            ' a single entry, keyed by the server's own address.
            picker.LoadServersFromDB(LoginCredentials())
            Assert.Equal({ServerName}, picker.Servers.Keys.ToArray())
            Dim picked As DialogResult
            Drive(Sub(open)
                      Dim tree = CType(open.Controls.Find("tvServerList", True)(0), TreeView)
                      ' Selecting the first node and pressing OK makes its server the picked
                      ' ServerName.
                      tree.SelectedNode = tree.Nodes(0)
                      Click(open, "cmdOk")
                  End Sub,
                  Sub() picked = picker.ShowDialog())
            Assert.Equal(DialogResult.OK, picked)
            Assert.Equal(ServerName, picker.ServerName)
        End Using
    End Sub

    <Fact>
    Public Sub BehindTheCheckTheManagerRefusesAndTheLoadedLicensesRefuseEveryFeature()
        ' Without a licence key, the manager's user lookup throws, its table is Nothing and no
        ' expiry is pending.
        Dim manager As New Licensing5Manager(LoginCredentials())
        Assert.ThrowsAny(Of Exception)(Function() manager.GetUserLicenses(601))
        Assert.Null(manager.GetAllLicensesTable())
        Assert.Equal("", manager.PendingExpiration())

        ' What a passed check loads: here no licence, so every feature the licences know is off.
        Dim features = CType(GetType(License5MetaData).GetField("_userPermittedComponents", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing), Dictionary(Of String, Boolean))
        ' The dictionary is static and shared by the whole process, so the Finally clears it even
        ' when an assertion fails, and later tests see no licence loaded.
        Try
            ' LoadLicenses runs on the singleton for user 601 with an empty table: it fills the
            ' feature list and sets each feature to refused.
            GetType(License5MetaData).GetMethod("LoadLicenses", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(License5MetaData.Instance, New Object() {601L, New DataTable()})
            Assert.NotEmpty(features)
            Assert.All(features.Keys.ToList(), Sub(feature) Assert.False(manager.IsLicensed(feature)))
        Finally
            ' The process is left as it was: no licence loaded.
            features.Clear()
        End Try
    End Sub

    <Fact>
    Public Sub OlderLicensingManagerReadsTheLicenseTablesAndVerifiesNoKey()
        Dim manager As New LicensingManager(LoginCredentials())
        ' Licence 1 is a production client access licence whose key yields no key information.
        Dim license = manager.GetLicenseByID(1)
        Assert.Equal("CA-0001", license.LicenseNumber)
        Assert.Equal(LicenseType.ClientAccess, license.Type)
        Assert.Equal(LicenseMode.Production, license.Mode)
        Assert.Null(license.GetLicenseKeyInfo())

        ' The second argument changes the Temporary count from 1 to 0.
        Assert.Equal(1L, manager.GetAvailableLicenseCount(LicenseType.Temporary, True))
        Assert.Equal(0L, manager.GetAvailableLicenseCount(LicenseType.Temporary, False))
        Assert.Equal(1L, manager.GetAvailableLicenseCount(LicenseType.ClientAccess, False))

        Assert.Throws(Of LicensingManagerNoUserLicenseException)(Function() manager.GetLicenseByUser(601))

        ' The first open licence goes to user 601 through the users database; deactivated, it is his no more.
        Assert.Equal(1L, manager.AssignUserLicense(601).ID)
        ' After the assignment the user's licence is CA-0001, and no client access licence is left
        ' free until it is deactivated again.
        Assert.Equal("CA-0001", manager.GetLicenseByUser(601).LicenseNumber)
        Assert.Equal(0L, manager.GetAvailableLicenseCount(LicenseType.ClientAccess, False))
        Assert.True(manager.DeactivateUserLicense(601))
        Assert.Throws(Of LicensingManagerNoUserLicenseException)(Function() manager.GetLicenseByUser(601))
        Assert.Equal(1L, manager.GetAvailableLicenseCount(LicenseType.ClientAccess, False))
    End Sub
End Class
