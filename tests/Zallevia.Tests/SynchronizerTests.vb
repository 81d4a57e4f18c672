Imports System.Collections.ObjectModel
Imports System.IO
Imports System.Reflection
Imports Microsoft.VisualBasic.ApplicationServices
Imports Xunit
Imports GalneTia
Imports Zallevia.Framework.DataServices
Imports Zallevia.Framework.ExceptionManagement
Imports Zallevia.Framework.LoginServices
Imports Zallevia.Framework.ObjectRepository

''' <summary>
''' The object repository synchronizer (008) against the stand-in SQL Server: its command line, its
''' login, and its two modes. No licence key ships, so the login refuses every user; behind it the
''' tests hand Synchronizer the members that its login sets, from credentials built as Login builds
''' them for the seeded user 601 (with no user interface, so the framework's boxes answer by
''' themselves). Both modes then run until the object repository's hidden SQL, which is not served.
''' </summary>
<Collection("StandIn")>
Public Class SynchronizerTests
    Private Const Instance As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Instance
    Private ReadOnly mServer As StandInFixture

    Public Sub New(ByVal Server As StandInFixture)
        mServer = Server
    End Sub

    Private ReadOnly Property ServerName() As String
        Get
            Return "127.0.0.1," & mServer.Port
        End Get
    End Property

    Private Function Credentials() As UserCredentials
        Return New UserCredentials(ServerName, "ZalleviaUsers", "ZalleviaEntities", False, 601, "login_active", "Login-Test-1", New CredentialParameters(), False, -1, False)
    End Function

    ''' <summary>What My.Application.CommandLineArgs of the program gives on this thread.</summary>
    Private Shared Sub CommandLine(ByVal ParamArray Args() As String)
        Dim app As Object = GetType(Synchronizer).Assembly.GetType("GalneTia.My.MyProject").GetProperty("Application", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing, Nothing)
        GetType(ConsoleApplicationBase).GetProperty("InternalCommandLine", Instance).SetValue(app, New ReadOnlyCollection(Of String)(Args), Nothing)
    End Sub

    Private Shared Function Member(ByVal Sync As Synchronizer, ByVal Name As String) As Object
        Return GetType(Synchronizer).GetField(Name, Instance).GetValue(Sync)
    End Function

    Private Shared Sub SetMember(ByVal Sync As Synchronizer, ByVal Name As String, ByVal Value As Object)
        GetType(Synchronizer).GetField(Name, Instance).SetValue(Sync, Value)
    End Sub

    Private Shared Function Parse(ByVal Sync As Synchronizer, ByVal Login As TorroVo) As Boolean
        Return CBool(GetType(Synchronizer).GetMethod("ParseCommandLineArgs", Instance).Invoke(Sync, New Object() {Login}))
    End Function

    ''' <summary>
    ''' A synchronizer as Synchronize leaves it after a login with these credentials, including its
    ''' check for vwSyncRepositoryObjects in the connection's (the entities) database.
    ''' </summary>
    Private Function LoggedIn(ByVal Cache As String) As Synchronizer
        Dim creds As UserCredentials = Credentials()
        Dim sync As New Synchronizer()
        Dim data As New DataAction(creds)
        sync.CacheFolder = Cache
        SetMember(sync, "m_UserCredentials", creds)
        SetMember(sync, "m_oApplication", New Zallevia.Framework.Application.ZalleviaApplication(creds))
        SetMember(sync, "m_DataAction", data)
        SetMember(sync, "m_sDatabase", creds.EntitiesDatabase)
        Dim created As Boolean = data.GetDataTable("SELECT * FROM sys.views WHERE name = 'vwSyncRepositoryObjects'", IZalleviaDataAction.DSLCacheSetting.Data).Rows.Count > 0
        Assert.True(created)
        SetMember(sync, "m_bIsSyncEntityCreated", created)
        Return sync
    End Function

    Private Shared Function NewCache() As String
        Dim cache As String = Path.Combine(Path.GetTempPath(), "sync-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(cache)
        Return cache
    End Function

    ''' <summary>The hidden SQL that stops the repository: the per-user object context it looks up first.</summary>
    Private Shared Sub AssertStoppedAtHiddenSQL(ByVal ex As Exception)
        Assert.IsType(Of BelteRiaException)(ex)
        Assert.Contains("Could not find stored procedure", Assert.IsType(Of ZalleviaDataException)(ex.InnerException).Message)
    End Sub

    Private Shared Function Published(ByVal Before As Integer) As String
        Return String.Join(Environment.NewLine, ExceptionManager.SessionExceptions.Skip(Before))
    End Function

    <Fact>
    Public Sub SwitchesSetTheLoginAndTheRunAndHelpEndsIt()
        Dim sync As New Synchronizer()
        Dim login As New TorroVo()
        CommandLine("/s", "/Server=" & ServerName, "/EntitiesDB=ZalleviaEntities", "/UsersDB=ZalleviaUsers", "/User=login_active", "/Pwd=Login=Test",
                    "/CacheFolder=C:\Cache", "/RepositoryUserID=abc", "/RepositoryUserID=601", "/C=Desktop Sync", "/C= ", "/IncludeRelated=yes")
        Assert.True(Parse(sync, login))
        Assert.True(CBool(Member(sync, "m_bSilentMode")))
        Assert.Equal(ServerName, login.Server)
        Assert.Equal("ZalleviaEntities", login.EntitiesDatabase)
        Assert.Equal("ZalleviaUsers", login.UsersDatabase)
        Assert.Equal("login_active", login.SQLLogin)
        ' The value is all that follows the first "="; a user or password turns trust off.
        Assert.Equal("Login=Test", login.Password)
        Assert.False(login.Trusted)
        Assert.Equal("C:\Cache", sync.CacheFolder)
        Assert.Equal(601, sync.RepositoryUserID)
        ' A blank /C keeps the record; text other than True or False turns related syncs off.
        Assert.Equal("Desktop Sync", sync.ConfigureOption)
        Assert.False(sync.IncludeRelatedSyncs)

        ' Any argument asks for a trusted login; help ends the run before the switches after it.
        ' With credentials that allow no user interface the help box is published, not shown.
        Dim before As Integer = ExceptionManager.SessionExceptions.Length
        SetMember(sync, "m_UserCredentials", Credentials())
        CommandLine("-HELP", "/S", "/USER=login_inactive")
        Assert.False(Parse(sync, login))
        Assert.False(CBool(Member(sync, "m_bSilentMode")))
        Assert.True(login.Trusted)
        Assert.Equal("login_active", login.SQLLogin)
        Dim help As String = Published(before)
        Assert.Contains("Zallevia Object Repository Synchronizer - Command Line Argument Help", help)
        Assert.Contains("/RepositoryUserID=[Zallevia User ID]", help)
    End Sub

    <Fact>
    Public Sub SilentLoginIsRefusedForAWrongPasswordAndByTheLicenseCheck()
        Dim cache As String = NewCache()
        Try
            For Each password As String In New String() {"Wrong-Password", "Login-Test-1"}
                Dim sync As New Synchronizer()
                Dim events As Integer = 0
                AddHandler sync.Sync, Sub(sender, e) events += 1
                CommandLine("/S", "/SERVER=" & ServerName, "/ENTITIESDB=ZalleviaEntities", "/USERSDB=ZalleviaUsers", "/USER=login_active", "/PWD=" & password, "/CACHEFOLDER=" & cache)
                ' A silent run that cannot log in ends without a box and without synchronizing.
                sync.Synchronize()
                Assert.Null(Member(sync, "m_UserCredentials"))
                Assert.Null(Member(sync, "m_DataAction"))
                Assert.Empty(sync.ItemsToSync)
                Assert.Equal(0, events)
            Next
            Assert.Empty(Directory.GetFileSystemEntries(cache))
        Finally
            Directory.Delete(cache, True)
        End Try
    End Sub

    <Fact>
    Public Sub SilentRunSynchronizesAllObjectsUntilTheRepositoryHiddenSQL()
        Dim cache As String = NewCache()
        Try
            Dim sync As Synchronizer = LoggedIn(cache)
            Dim events As New List(Of Synchronizer.SyncEventArgs)
            AddHandler sync.Sync, Sub(sender, e) events.Add(e)
            ' Synchronize's silent branch: all objects, customization off.
            sync.ItemsToSync.Add(New SynchronizationItem(ItemType.AllObjects, ""))
            Dim stopped As Exception = Record.Exception(Sub() sync.SynchronizeItems(False))
            ' The out-of-date query ran; the repository, built for user 601 and the cache folder,
            ' stops at its first hidden procedure, before any object is checked or downloaded.
            AssertStoppedAtHiddenSQL(stopped)
            Assert.Equal(1, events.Count)
            Assert.Equal(ItemType.AllObjects, events(0).SyncItem.Type)
            Assert.False(events(0).Completed)
            Assert.Equal(SynchronizationStatus.Pending, sync.ItemsToSync(0).Status)
            Assert.Empty(Directory.GetFileSystemEntries(cache))
        Finally
            Directory.Delete(cache, True)
        End Try
    End Sub

    <Fact>
    Public Sub WizardWalksItsPagesOnTheSeedData()
        Dim cache As String = NewCache()
        Dim failure As Exception = Nothing
        Try
            Dim sync As Synchronizer = LoggedIn(cache)
            Dim wizard As New SynchronizerWizard(sync)
            wizard.UserCredential = Credentials()
            Dim find = Function(name As String) wizard.Controls.Find(name, True)(0)
            Dim click = Sub(name As String) CType(find(name), Button).PerformClick()
            AddHandler wizard.Shown,
                Sub()
                    Try
                        Dim before As Integer = ExceptionManager.SessionExceptions.Length
                        ' Introduction: the cache folder, the active users of vwUsers, the records
                        ' of vwSyncRepositoryObjects, all objects by default.
                        Dim users As ComboBox = CType(find("ddlRepositoryUser"), ComboBox)
                        Dim records As ComboBox = CType(find("ddlSyncRepObjName"), ComboBox)
                        Assert.Equal(cache, find("txtCacheFolder").Text)
                        Assert.Equal(1, users.Items.Count)
                        Assert.Equal(New String() {"Boot Sync", "Desktop Sync"}, records.Items.Cast(Of DataRowView)().Select(Function(r) CStr(r("Name"))).ToArray())
                        Assert.True(find("aptCustom").Enabled)
                        Assert.True(CType(find("optAllObjects"), RadioButton).Checked)

                        ' Next needs a repository user.
                        click("btnNext")
                        Assert.True(find("pnlIntro").Visible)
                        Assert.Contains("Object Cache Folder and Repository User must be provided before proceeding.", Published(before))
                        Assert.Equal(-1, users.SelectedIndex)
                        users.SelectedIndex = 0
                        Assert.Equal("login_active", users.Text)
                        Assert.Equal(601, sync.RepositoryUserID)

                        ' A configured record: its name and the related-syncs choice are kept; its
                        ' objects come through the entity's base views, whose metadata is hidden.
                        CType(find("aptCustom"), RadioButton).Checked = True
                        Assert.True(records.Enabled)
                        Assert.True(find("chkBoxIncludeRelatedSyncs").Visible)
                        records.SelectedValue = "Desktop Sync"
                        CType(find("chkBoxIncludeRelatedSyncs"), CheckBox).Checked = False
                        Assert.IsType(Of NullReferenceException)(Record.Exception(Sub() click("btnNext")))
                        Assert.Equal("Desktop Sync", sync.ConfigureOption)
                        Assert.False(sync.IncludeRelatedSyncs)

                        ' Selected objects: the grid of out-of-date objects waits on the
                        ' repository, which stops at its hidden SQL.
                        CType(find("optSelectObjects"), RadioButton).Checked = True
                        AssertStoppedAtHiddenSQL(Record.Exception(Sub() click("btnNext")))
                        Dim grid As C1.Win.C1FlexGrid.C1FlexGrid = CType(find("flexObjects"), C1.Win.C1FlexGrid.C1FlexGrid)
                        Assert.True(grid.Visible)
                        Assert.Equal(New String() {"Update", "Package", "Object", "Reason"}, grid.Columns.Cast(Of DataGridViewColumn)().Select(Function(c) c.Name).ToArray())
                        Assert.Equal(1, grid.Rows.Count)

                        ' All objects: the synchronize page sums up, Finish runs the items.
                        CType(find("optAllObjects"), RadioButton).Checked = True
                        click("btnNext")
                        Assert.True(find("pnlSynchronize").Visible)
                        Assert.Equal(cache, find("lblSynchronizeCacheFolder").Text)
                        Assert.Equal("login_active (601)", find("lblSynchronizeUser").Text)
                        Assert.Equal("Synchronize All Objects", find("lblSynchronizeObject").Text)
                        before = ExceptionManager.SessionExceptions.Length
                        click("btnFinish")
                        Assert.Equal("Downloading all out of date Objects...", find("lblSynchronizeStatus").Text)
                        Assert.Contains("An error occurred while attempting to synchronize the Object Repository Objects.", Published(before))
                        Assert.Equal(DialogResult.None, wizard.DialogResult)
                        Assert.True(find("btnFinish").Enabled)
                    Catch ex As Exception
                        failure = ex
                    Finally
                        wizard.DialogResult = DialogResult.Cancel
                    End Try
                End Sub
            Assert.Equal(DialogResult.Cancel, wizard.ShowDialog())
            Assert.Empty(Directory.GetFileSystemEntries(cache))
        Finally
            Directory.Delete(cache, True)
        End Try
        If failure IsNot Nothing Then Throw New Exception(failure.Message, failure)
    End Sub
End Class
