' Logs a user in, works out which repository objects or packages to copy into a local cache
' folder, and downloads them, raising Sync before and after each item. Main creates an instance
' and calls Synchronize, which parses command-line switches, retries the login, and records
' whether the vwSyncRepositoryObjects view exists. In silent mode it then queues one all-objects
' item and runs SynchronizeItems; otherwise it passes itself to a wizard. SynchronizeItems sends
' each queued item by type to overloads that go through the ObjectRepository property, which is
' rebuilt whenever the user ID or cache folder changes. The query methods use the credentials,
' data action and application objects set at login, so they only work after Synchronize has logged
' in successfully.
Option Explicit On

Imports Zallevia.Framework.DataServices
Imports Zallevia.Framework.ObjectRepository
Imports Zallevia.Framework.LoginServices
Imports Zallevia.Framework.ExceptionManagement
Imports Zallevia.Framework.Application
Imports System.IO
Imports System.Text

''' <summary>
''' Synchronizer class for synchronizing cache from the object repository
''' </summary>
Public Class Synchronizer
    ''' <summary>
    ''' Raised twice per item, first with Completed False before the download and then with
    ''' Completed True after it. If the download throws, no completed event follows. Every raise in
    ''' this class passes an empty Message.
    ''' </summary>
    Public Event Sync(ByVal sender As Object, ByVal e As SyncEventArgs)
    Private m_sCurrentOperation As String

    ''' <summary>
    ''' Queue read in order by SynchronizeItems. Silent mode adds a single AllObjects item. Other
    ''' callers can fill it through ItemsToSync before SynchronizeItems runs.
    ''' </summary>
    Private m_ItemsToSync As New System.Collections.Generic.List(Of SynchronizationItem)
    ''' <summary>
    ''' Nothing until a login succeeds in Synchronize. The data action and application object below
    ''' are built from it.
    ''' </summary>
    Private m_UserCredentials As UserCredentials
    Private m_DataAction As DataAction
    Private m_ObjectRepository As ZalleviaObjectRepository
    ''' <summary>
    ''' Copied from the credentials' EntitiesDatabase and used as the database prefix in the view
    ''' queries of GetOutOfDateObjects and GetSyncReposObjectNames.
    ''' </summary>
    Private m_sDatabase As String
    Private m_bSilentMode As Boolean = False
    Private m_sCacheFolder As String = ""
    Private m_sConfigureOption As String = ""
    ''' <summary>
    ''' Stays -1 unless /RepositoryUserID supplies a numeric value. The ObjectRepository property
    ''' compares this against the current repository's UserID.
    ''' </summary>
    Private m_iRepositoryUserID As Integer = -1
    ''' <summary>
    ''' Set once after login from the sys.views check. The two sync-name lookups return Nothing
    ''' while it is False.
    ''' </summary>
    Private m_bIsSyncEntityCreated As Boolean
    Private m_oApplication As ZalleviaApplication
    ''' <summary>
    ''' Defaults to True, so related syncs are included unless /IncludeRelated gives a value that is
    ''' false or does not parse.
    ''' </summary>
    Private m_IncludeRelatedSyncs As Boolean = True

    ''' <summary>
    ''' Payload of the Sync event: the item being processed, whether it has finished, and a message.
    ''' </summary>
    Public Class SyncEventArgs
        Inherits EventArgs
        Public SyncItem As SynchronizationItem
        Public Completed As Boolean
        Public Message As String

        Public Sub New(ByVal SyncItem As SynchronizationItem, ByVal Completed As Boolean, ByVal Message As String)
            Me.SyncItem = SyncItem
            Me.Completed = Completed
            Me.Message = Message
        End Sub
    End Class

    ''' <summary>
    ''' Main static method to run the application in command line mode
    ''' </summary>
    ''' <remarks></remarks>
    <STAThread()> _
    Shared Sub Main()
        'hook the unhandled exception handler
        AddHandler AppDomain.CurrentDomain.UnhandledException, AddressOf HandleUnhandledException

        Dim app As Synchronizer = New Synchronizer()
        ' Any exception from Synchronize is reported through HandleException. If the reporting
        ' itself throws, the inner catch shows a fixed message, so the user still sees something.
        Try
            app.Synchronize()
        Catch ex As Exception
            Try
                app.HandleException(ex, ex.Message)
            Catch
                System.Windows.Forms.MessageBox.Show("There was an unexpected exception in the application. Please contact your system administrator.", "Zallevia Object Repository Synchronizer", MessageBoxButtons.OK, MessageBoxIcon.Stop)
            End Try
        End Try
    End Sub

    ''' <summary>
    ''' Hooked to AppDomain.UnhandledException, so it also sees exceptions from code outside Main's
    ''' try. If the first message box throws, the catch shows the same text again.
    ''' </summary>
    Public Shared Sub HandleUnhandledException(ByVal Sender As Object, ByVal e As UnhandledExceptionEventArgs)
        Try
            System.Windows.Forms.MessageBox.Show("There was an unexpected exception in the application. Please contact your system administrator.", "Zallevia", MessageBoxButtons.OK, MessageBoxIcon.Stop)
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("There was an unexpected exception in the application. Please contact your system administrator.", "Zallevia", MessageBoxButtons.OK, MessageBoxIcon.Stop)
        End Try
    End Sub

    Public Overridable Sub Synchronize()

        Dim Login As TorroVo = New TorroVo()
        ' Probes the SQL Server catalog. One or more rows means the sync-object view exists in the
        ' connected database.
        Dim strSQL As String = "SELECT * FROM sys.views WHERE name = 'vwSyncRepositoryObjects'"
        ' False means the help text was shown. The method then stops before any login is tried.
        If Not ParseCommandLineArgs(Login) Then
            Exit Sub
        End If

        ' An empty cache folder defaults to the executable's directory. This happens before the
        ' repository is first built, so the path comparison in ObjectRepository always has a
        ' folder to compare.
        If CacheFolder.Length = 0 Then
            CacheFolder = My.Application.Info.DirectoryPath
        End If
        Login.LoginCaption = "Zallevia Object Repository Synchronizer - Login"
        Login.AllowGUI = Not m_bSilentMode
        Dim iLoginAttempts As Integer

        ' Login loop. iLoginAttempts is 1 after the first try. A retry is offered only while it is
        ' below 4 and only outside silent mode, so the user can try at most four times. The fourth
        ' failure, any silent-mode failure, or a No answer leaves through Exit Sub.
        While True
            Try
                iLoginAttempts = iLoginAttempts + 1
                m_UserCredentials = Login.Login()
                ' Built inside the Try, so a failure while creating the application object counts
                ' as a failed login attempt just like a failed Login call.
                m_oApplication = New ZalleviaApplication(m_UserCredentials)
                Exit While
            Catch ex As System.Exception
                If Not m_bSilentMode AndAlso iLoginAttempts < 4 Then
                    If ZalleviaMessageBox.CultureMsgBox("GalneTia.Synchronizer.Synchronize.LoginFailed", "The login attempt failed: {br}{br}{0}Would you like to try again?", m_UserCredentials, MsgBoxStyle.Question + MsgBoxStyle.YesNo, _
                        "Zallevia Object Repository Synchronizer", "GalneTia.Synchronizer.Title", New String(1) {ex.Message, Nothing}) = MsgBoxResult.Yes Then
                        Continue While
                    End If
                End If

                Exit Sub
            End Try
        End While

        If Not m_UserCredentials Is Nothing Then
            m_DataAction = New DataAction(m_UserCredentials)
            m_sDatabase = m_UserCredentials.EntitiesDatabase

            ' Any row returned by the catalog probe marks the sync entity as present.
            If m_DataAction.GetDataTable(strSQL, IZalleviaDataAction.DSLCacheSetting.Data).Rows.Count > 0 Then
                m_bIsSyncEntityCreated = True
            Else
                m_bIsSyncEntityCreated = False
            End If

            ' Silent mode syncs everything with CustomizationON False. Whether that means every
            ' out-of-date object or a configured set depends on ConfigureOption, which
            ' SynchronizeAllObjects checks.
            If m_bSilentMode Then
                ' Silent
                m_ItemsToSync.Add(New SynchronizationItem(ItemType.AllObjects, ""))
                SynchronizeItems(False)
            Else
                'show the wizard
                Dim wizard As New SynchronizerWizard(Me)
                ' The wizard receives this instance and runs modally, so Synchronize returns only
                ' after the dialog closes.
                wizard.UserCredential = m_UserCredentials
                Dim result As DialogResult = wizard.ShowDialog()
            End If

        End If

    End Sub

    ''' <summary>
    ''' Dispatches each queued item by type. A numeric identifier goes to the ID overload and
    ''' anything else to the name overload: "42" calls SynchronizeObject(42L), while "Core.Main"
    ''' calls SynchronizeObject("Core.Main"). An exception ends the loop, and the items not yet
    ''' processed keep their earlier status.
    ''' </summary>
    Public Overridable Sub SynchronizeItems(Optional ByVal CustomizationON As Boolean = False)
        For Each Item As SynchronizationItem In ItemsToSync
            Select Case Item.Type
                Case ItemType.AllObjects
                    SynchronizeAllObjects()
                Case ItemType.Package
                    If IsNumeric(Item.Identifier) Then
                        SynchronizePackage(CLng(Item.Identifier))
                    Else
                        SynchronizePackage(Item.Identifier)
                    End If
                Case ItemType.SingleObject
                    If CustomizationON Then
                        ' With customization on, single objects always go through the name-based
                        ' configuration overload, even when the identifier is numeric. The
                        ' exclusion table is queried afresh for each item.
                        SynchronizeObjectByConfiguration(Item.Identifier, GetNotDownloadableObjects)
                    Else
                        If IsNumeric(Item.Identifier) Then
                            SynchronizeObject(CLng(Item.Identifier))
                        Else
                            SynchronizeObject(Item.Identifier)
                        End If
                    End If
            End Select

            ' Reached only when the item's sync did not throw.
            Item.Status = SynchronizationStatus.Complete
        Next
    End Sub

    Protected Overridable Sub SynchronizeObject(ByVal ObjectID As Long)
        RaiseEvent Sync(Me, New SyncEventArgs(New SynchronizationItem(ItemType.SingleObject, ObjectID.ToString), False, ""))
        ' Reading ObjectRepository may first replace the repository instance if the user ID or
        ' cache folder has changed.
        ObjectRepository.RetrieveObject(ObjectID)
        RaiseEvent Sync(Me, New SyncEventArgs(New SynchronizationItem(ItemType.SingleObject, ObjectID.ToString), True, ""))
    End Sub

    ''' <summary>
    ''' After the name lookup, a file that landed under the cache's Bootfiles folder is also copied
    ''' one level up, overwriting any existing file. For example, C:\Cache\Bootfiles\a.dll is copied
    ''' to C:\Cache\a.dll.
    ''' </summary>
    Protected Overridable Sub SynchronizeObject(ByVal ObjectName As String)
        RaiseEvent Sync(Me, New SyncEventArgs(New SynchronizationItem(ItemType.SingleObject, ObjectName.ToString), False, ""))
        Dim Path As String
        Path = ObjectRepository.RetrieveObjectByName(ObjectName)
        Try
            ' The IndexOf check is case-sensitive and matches only the repository's default cache
            ' path followed by \Bootfiles\.
            If Path.IndexOf(ObjectRepository.DefaultObjectCachePath + "\Bootfiles\") >= 0 Then
                ' Replace removes every \Bootfiles\ segment in the path, not just the first one.
                File.Copy(Path, (Path.Replace("\Bootfiles\", "\")), True)
            End If
        Catch ex As Exception
            'Ignoring exception which comes when from bootfile folder to application root directory, if specific file is not present in application root directory 
            'and not throwing the exception to user
        End Try
        RaiseEvent Sync(Me, New SyncEventArgs(New SynchronizationItem(ItemType.SingleObject, ObjectName.ToString), True, ""))
    End Sub

    Protected Overridable Sub SynchronizePackage(ByVal PackageID As Long)
        RaiseEvent Sync(Me, New SyncEventArgs(New SynchronizationItem(ItemType.Package, PackageID.ToString), False, ""))
        ' The ID overload calls RetrievePackageInto with an empty second argument. The name
        ' overload below calls RetrievePackage instead.
        ObjectRepository.RetrievePackageInto(PackageID, "")
        RaiseEvent Sync(Me, New SyncEventArgs(New SynchronizationItem(ItemType.Package, PackageID.ToString), True, ""))
    End Sub

    Protected Overridable Sub SynchronizePackage(ByVal PackageName As String)
        RaiseEvent Sync(Me, New SyncEventArgs(New SynchronizationItem(ItemType.Package, PackageName.ToString), False, ""))
        ObjectRepository.RetrievePackage(PackageName)
        RaiseEvent Sync(Me, New SyncEventArgs(New SynchronizationItem(ItemType.Package, PackageName.ToString), True, ""))
    End Sub

    ''' <summary>
    ''' Chooses one of three routes. When ConfigureOption is set and the downloadable query returns
    ''' rows, each listed ObjectID is synced by configuration. When ConfigureOption is set, no
    ''' downloadable rows come back, and the exclusion list has rows, every repository object is
    ''' synced by configuration. In every other case, the out-of-date objects are synced by name.
    ''' The out-of-date list is built first either way.
    ''' </summary>
    Protected Overridable Sub SynchronizeAllObjects()
        RaiseEvent Sync(Me, New SyncEventArgs(New SynchronizationItem(ItemType.AllObjects, ""), False, ""))

        'get all the items to sync
        Dim oObjectsToSync As DataTable = GetOutOfDateObjects("")
        Dim strSQL As String = ""
        Dim oSyncTable As DataTable = Nothing
        Dim oNotDownload As DataTable = Nothing
        Try

            If Me.ConfigureOption.Length > 0 Then
                oSyncTable = GetDownloadableObjects()
                oNotDownload = GetNotDownloadableObjects()

                ' Because AndAlso binds tighter than OrElse, the two halves together reduce to one
                ' test: the downloadable table exists and has rows, whatever the exclusion table
                ' holds.
                If (oSyncTable IsNot Nothing) AndAlso (oSyncTable.Rows.Count > 0) AndAlso (oNotDownload IsNot Nothing) AndAlso (oNotDownload.Rows.Count > 0) _
                    OrElse (oSyncTable IsNot Nothing) AndAlso (oSyncTable.Rows.Count > 0) AndAlso (oNotDownload Is Nothing OrElse oNotDownload.Rows.Count = 0) Then
                    For Each Row As DataRow In oSyncTable.Rows
                        SynchronizeObjectByConfiguration(CLng(Row("ObjectID")), oNotDownload)
                    Next
                    ' Exit Try skips the out-of-date loop but still reaches the completed event
                    ' after End Try.
                    Exit Try
                ElseIf (oSyncTable Is Nothing OrElse oSyncTable.Rows.Count = 0) Then
                    If (oNotDownload IsNot Nothing) AndAlso (oNotDownload.Rows.Count > 0) Then
                        'sync selected files individually
                        strSQL = "SELECT ID FROM " & m_oApplication.GetEntityBaseDatabase("ObjectRepositoryObjects") & ".." & m_oApplication.GetEntityBaseView("ObjectRepositoryObjects")
                        oSyncTable = m_DataAction.GetDataTable(strSQL, IZalleviaDataAction.DSLCacheSetting.Data)
                        For Each Row As DataRow In oSyncTable.Rows
                            SynchronizeObjectByConfiguration(CLng(Row("ID")), oNotDownload)
                        Next
                        Exit Try 'done synch selected files
                    End If
                End If
            End If
            ' Reached when no configuration is set, or when a configuration produced neither
            ' downloadable nor excluded rows. Names are built as Package.Object after trimming, so
            ' Package "Core " and Object "Main" give "Core.Main".
            For Each Row As DataRow In oObjectsToSync.Rows
                SynchronizeObject(Row("Package").ToString.Trim + "." + Row("Object").ToString.Trim)
            Next

        Catch ex As Exception
            ' The first failure stops the remaining objects. The error is published and
            ' rethrown, so the completed event below is not raised.
            ExceptionManager.Publish(ex)
            Throw
        End Try

        RaiseEvent Sync(Me, New SyncEventArgs(New SynchronizationItem(ItemType.AllObjects, ""), True, ""))

    End Sub
    ''' <summary>
    ''' Passes the exclusion table on to the repository's configuration-based retrieval. The same
    ''' Bootfiles copy step follows as in the name overload of SynchronizeObject.
    ''' </summary>
    Protected Overridable Sub SynchronizeObjectByConfiguration(ByVal ObjectID As Long, ByRef oObjectsNotDownloadable As DataTable)
        RaiseEvent Sync(Me, New SyncEventArgs(New SynchronizationItem(ItemType.SingleObject, ObjectID.ToString), False, ""))
        Dim Path As String
        Path = ObjectRepository.RetrieveObjectsByConfiguration(ObjectID, oObjectsNotDownloadable)
        Try

            If Path.IndexOf(ObjectRepository.DefaultObjectCachePath + "\Bootfiles\") >= 0 Then
                File.Copy(Path, (Path.Replace("\Bootfiles\", "\")), True)
            End If
        Catch ex As Exception
            'Ignoring exception which comes when from bootfile folder to application root directory, if specific file is not present in application root directory 
            'and not throwing the exception to user
        End Try
        RaiseEvent Sync(Me, New SyncEventArgs(New SynchronizationItem(ItemType.SingleObject, ObjectID.ToString), True, ""))
    End Sub
    ''' <summary>
    ''' Name-keyed twin of the ID version above, with the same retrieval and Bootfiles copy step.
    ''' </summary>
    Protected Overridable Sub SynchronizeObjectByConfiguration(ByVal ObjectName As String, ByRef oObjectsNotDownloadable As DataTable)
        RaiseEvent Sync(Me, New SyncEventArgs(New SynchronizationItem(ItemType.SingleObject, ObjectName.ToString), False, ""))
        Dim Path As String
        Path = ObjectRepository.RetrieveObjectsByConfiguration(ObjectName, oObjectsNotDownloadable)
        Try

            If Path.IndexOf(ObjectRepository.DefaultObjectCachePath + "\Bootfiles\") >= 0 Then
                File.Copy(Path, (Path.Replace("\Bootfiles\", "\")), True)
            End If
        Catch ex As Exception
            'Ignoring exception which comes when from bootfile folder to application root directory, if specific file is not present in application root directory 
            'and not throwing the exception to user
        End Try
        RaiseEvent Sync(Me, New SyncEventArgs(New SynchronizationItem(ItemType.SingleObject, ObjectName.ToString), True, ""))
    End Sub
    ''' <summary>
    ''' Created lazily and rebuilt when there is no instance yet, when its UserID differs from
    ''' RepositoryUserID, or when its cache path differs from CacheFolder ignoring case. "C:\Cache"
    ''' against "c:\cache" keeps the instance; changing RepositoryUserID from -1 to 5 makes a new
    ''' one. It needs m_UserCredentials from the login.
    ''' </summary>
    Protected Overridable ReadOnly Property ObjectRepository() As ZalleviaObjectRepository
        Get

            If m_ObjectRepository Is Nothing OrElse m_ObjectRepository.UserID <> RepositoryUserID OrElse String.Compare(m_ObjectRepository.DefaultObjectCachePath, Me.CacheFolder, True) <> 0 Then
                m_ObjectRepository = New ZalleviaObjectRepository(m_UserCredentials, CacheFolder, RepositoryUserID, ZalleviaObjectRepository.ObjectDownloadActiveSetting.ActiveOnly, -1L)
            End If

            Return m_ObjectRepository
        End Get
    End Property

    ''' <summary>
    ''' Returns False only for a help switch. Any argument at all first sets Trusted to True, and
    ''' /USER or /PWD later turn it off, whatever their position. A switch that appears twice keeps
    ''' its last value. Unknown switches are ignored.
    ''' </summary>
    Protected Overridable Function ParseCommandLineArgs(ByVal Login As TorroVo) As Boolean
        ' Reset so that a repeated call does not keep silent mode from an earlier run.
        m_bSilentMode = False

        If My.Application.CommandLineArgs.Count > 0 Then
            'setup login to allow database sql admins to log in as proxy user
            Login.Trusted = True
        End If

        'Check for commandline arguments
        Dim ind As Integer
        Dim sParam As String, sValue As String
        For Each s As String In My.Application.CommandLineArgs
            ind = s.IndexOf("=")
            If ind >= 0 Then
                'parse out the param and value
                sParam = s.Substring(0, ind).Trim.ToUpper
                ' Mid is 1-based, so ind + 2 starts just after the "=". For "/Server=DB01", ind is
                ' 7 and Mid(s, 9) gives "DB01". The value is not trimmed, and only the first "="
                ' splits, so a value may itself contain "=".
                sValue = Mid(s, ind + 2)
            Else
                ' A switch without "=" gets an empty value. For example, "/SERVER" alone sets the
                ' server to "".
                sParam = s.Trim.ToUpper
                sValue = ""
            End If

            Select Case sParam
                Case "/?", "-?", "/HELP", "-HELP"
                    'display help message
                    DisplayArgumentHelp()
                    ' Arguments after the help switch are never examined.
                    Return False
                Case "/S", "-S"
                    'use the silent switch
                    m_bSilentMode = True
                Case "/SERVER"
                    'use the specified server
                    Login.Server = sValue
                Case "/ENTITIESDB"
                    'use the specified entities database
                    Login.EntitiesDatabase = sValue
                Case "/USERSDB"
                    'use the specified users database
                    Login.UsersDatabase = sValue
                Case "/USER"
                    'use the specified login name
                    Login.SQLLogin = sValue
                    Login.Trusted = False
                Case "/PWD"
                    'use the specified password
                    Login.Password(False) = sValue
                    Login.Trusted = False
                Case "/CACHEFOLDER"
                    'use the specified cache folder
                    Me.CacheFolder = sValue
                ' A non-numeric value is ignored, so RepositoryUserID keeps its earlier value, -1
                ' by default.
                Case "/REPOSITORYUSERID"
                    'use the specified repository user id (integer)
                    If IsNumeric(sValue) Then
                        RepositoryUserID = CInt(sValue)
                    End If
                Case "/C"
                    'Use specified configuration
                    ' First check if we have valid configure object name or ID
                    Dim sConfigure As String
                    sConfigure = Convert.ToString(sValue)
                    ' A blank or whitespace-only value leaves ConfigureOption as it was, so the
                    ' configuration routes stay off.
                    If sConfigure.Trim.Length > 0 Then
                        ConfigureOption = sConfigure
                    End If

                Case "/INCLUDERELATED"
                    If Not String.IsNullOrEmpty(sValue) Then
                        ' TryParse accepts "true" or "false" in any case. A value such as "yes"
                        ' fails and sets False. An empty value keeps the default of True.
                        If Not Boolean.TryParse(sValue, IncludeRelatedSyncs) Then
                            IncludeRelatedSyncs = False
                        End If
                    End If
            End Select
        Next

        Return True
    End Function


    ''' <summary>
    ''' When called from Synchronize, this runs before login, so the credentials passed to the
    ''' message box are still Nothing. The long text is the fallback for the resource key.
    ''' </summary>
    Protected Overridable Sub DisplayArgumentHelp()
        ZalleviaMessageBox.CultureMsgBox("GalneTia.Synchronizer.DisplayArgumentHelp.Help", "Zallevia Object Repository Synchronizer - Command Line Argument Help{br}{br}" +
            "  /?, /Help - Display Command Line Argument Help{br}" +
            "  /Server= [Zallevia DB Server] - Specifies that TorroVo Server (Login){br}" +
            "  /EntitiesDB=[DB that contains the Entities Entity metadata] - Specifies the Entities Entity used during the Login process.{br}" +
            "  /UsersDB=[DB that contains the Users metadata] - Specifies the location of the Users metadata used during the Login process.{br}" +
            "  /User=[Zallevia User Login] - Character-based UserID used to log in to the Zallevia application.  Used for SQL Server-based logins{br}" +
            "  /pwd=[Zallevia User's password] - Specfies the Zallevia User's password.  Used for SQL Server-based logins.{br}" +
            "  /CacheFolder=[Windows Folder] - Specifies the Object Cache directory to be synchronized.{br}" +
            "  /RepositoryUserID=[Zallevia User ID] - Specifies the Zallevia User ID that will be used to synchronize the Object Cache.{br}" +
            "  /s - Silent Mode.  Runs without displaying the Wizard or other UI components.{br}" +
            "  /IncludeRelated=[boolean] - When specifying a Sync Repository Objects, indicates if you want to also sync any Related Sync records.{br}" +
            "  /c=[Sync Repository Object Name or ID] - Specifies the Sync Repository Objects record which contains the collection of objects to download (not download)." _
           , m_UserCredentials, MsgBoxStyle.Information, "Zallevia Object Repository Synchronizer", "GalneTia.Synchronizer.Title", Nothing)
    End Sub

    Public Function GetUsers() As DataTable
        ' Lists active users ordered by UserID. It needs the credentials and data action from a
        ' successful login.
        Dim strSQL As String = "SELECT ID, UserID, UserName 'Name' FROM " & m_UserCredentials.UsersDatabase & ".dbo.vwUsers WHERE IsActive = 1 ORDER BY UserID ASC"
        Return m_DataAction.GetDataTable(strSQL, IZalleviaDataAction.DSLCacheSetting.Data)
    End Function

    Public Function GetSyncReposObjectNames() As DataTable
        Dim strSQL As String
        Dim oTable As DataTable = Nothing
        ' Returns Nothing rather than an empty table when the sync view was not found, so callers
        ' must test for Nothing.
        If Me.IsSyncEntityCreated Then
            strSQL = "SELECT ID, Name FROM " & m_sDatabase & ".dbo.vwSyncRepositoryObjects ORDER BY Name ASC"
            oTable = m_DataAction.GetDataTable(strSQL, IZalleviaDataAction.DSLCacheSetting.Data)
        End If
        Return oTable
    End Function

    Public Function GetSyncReposObjectNameByID(ByVal ID As Long) As String

        Dim strName As String = Nothing
        If Me.IsSyncEntityCreated Then
            ' Also Nothing when the sync entity is missing. Otherwise the scalar result goes
            ' through Convert.ToString, which turns Nothing or DBNull into an empty string.
            Dim strSQL As String = "SELECT Name FROM " & m_oApplication.GetEntityBaseDatabase("SyncRepositoryObjects") & ".." & m_oApplication.GetEntityBaseView("SyncRepositoryObjects") & " WHERE ID = " & ID.ToString()
            strName = Convert.ToString(m_DataAction.ExecuteScalar(strSQL, IZalleviaDataAction.DSLCacheSetting.Data))
        End If
        Return strName
    End Function

    ''' <summary>
    ''' Returns the ObjectIDs of files flagged downloadable. Unlike the exclusion table, duplicates
    ''' are not removed here, so an object listed under several related syncs can be retrieved more
    ''' than once.
    ''' </summary>
    Public Function GetDownloadableObjects() As DataTable
        'This is just a copy of GetNotDownloadableObjects function.
        'The only change is the value we pass to GetObjectQuery.
        Dim strSQL As String = ""

        strSQL = GetObjectQuery(True)

        Return m_DataAction.GetDataTable(strSQL, IZalleviaDataAction.DSLCacheSetting.Data)
    End Function

    ''' <summary>
    ''' Joins sync objects to their file rows and filters by the chosen sync clause and then by the
    ''' download flag. With ConfigureOption "12" and related syncs off, the filter reads " vwObj.ID
    ''' = 12  AND vwFile.IsDownloadable = 'true'".
    ''' </summary>
    Private Function GetObjectQuery(ByVal wantsDownloads As Boolean) As String
        Return "SELECT vwFile.ObjectID FROM " & m_oApplication.GetEntityBaseDatabase("SyncRepositoryObjects") & ".." & m_oApplication.GetEntityBaseView("SyncRepositoryObjects") & " vwObj INNER JOIN " &
                m_oApplication.GetEntityBaseDatabase("SyncRepositoryObjectFiles") & ".." & m_oApplication.GetEntityBaseView("SyncRepositoryObjectFiles") & " vwFile ON vwObj.ID = vwFile.SyncRepositoryObjectID where " &
                GetDownloadableObjectClauseForSyncObjects() &
                GetClauseForIsDownloadField(wantsDownloads)
    End Function

    ''' <summary>
    ''' Turns a sync record name into its ID through the application's entity lookup, so that the
    ''' stored procedure can be called with a name-based option.
    ''' </summary>
    Private Function GetSyncPackageId(ByVal packageName As String) As Long
        Return m_oApplication.GetEntityRecordIDFromRecordName("SyncRepositoryObjects", packageName)
    End Function

    Private Function GetRelatedSyncs() As DataTable
        Dim syncId As Long

        If Not IsNumeric(Me.ConfigureOption) Then
            syncId = GetSyncPackageId(Me.ConfigureOption)
        Else
            syncId = CLng(Me.ConfigureOption)
        End If

        ' The stored procedure always gets a numeric ID, even when ConfigureOption holds a name.
        Return m_DataAction.GetDataTable("spGetRelatedSyncListForSyncPackage @SyncId=" & syncId.ToString, IZalleviaDataAction.DSLCacheSetting.Data)
    End Function

    Private Function GetClauseForIsDownloadField(ByVal wantDownloads As Boolean) As String

        If wantDownloads Then
            Return " AND vwFile.IsDownloadable = 'true'"
        Else
            Return " AND vwFile.IsDownloadable = 'false'"
        End If
    End Function

    Private Function GetDownloadableObjectClauseForSyncObjects() As String
        If IncludeRelatedSyncs Then
            Return GetDownloadableObjectsClauseForRelatedSyncs()
        Else
            Return GetDownloadableObjectsClauseWithoutRelatedSyncs()
        End If
    End Function

    ''' <summary>
    ''' A numeric option is inserted as is. A name has each single quote doubled, so O'Neil becomes
    ''' 'O''Neil'.
    ''' </summary>
    Private Function GetDownloadableObjectsClauseWithoutRelatedSyncs() As String
        If IsNumeric(Me.ConfigureOption) Then
            Return " vwObj.ID = " & Me.ConfigureOption & " "
        End If

        Return " vwObj.Name = '" & Replace(Me.ConfigureOption, "'", "''") & "' "

    End Function

    ''' <summary>
    ''' Builds an IN list from the related syncs. A numeric option reads the syncId column unquoted
    ''' and a name reads SyncName quoted. For option "12" with rows 12 and 15, the result is
    ''' "vwObj.ID in ( 12, 15 )". With no rows it becomes "in ( -1 )", which matches nothing.
    ''' </summary>
    Private Function GetDownloadableObjectsClauseForRelatedSyncs() As String
        Dim oTable As DataTable = GetRelatedSyncs()
        Dim builder As StringBuilder = New StringBuilder
        Dim hasValue As Boolean = False
        If IsNumeric(Me.ConfigureOption) Then
            builder.Append("vwObj.ID in ( ")
        Else
            builder.Append("vwObj.Name in ( ")
        End If

        ' The numeric-or-name choice follows ConfigureOption, not the row, so every row must
        ' supply the column that matches that choice.
        For Each row As DataRow In oTable.Rows

            If (hasValue) Then
                'separate values by commas
                builder.Append(", ")
            End If

            'only append the single quote in case of text name
            'does not apply to id because it is a number
            If IsNumeric(Me.ConfigureOption) Then
                'append value
                builder.Append(row("syncId"))
            Else
                builder.Append("'")
                builder.Append(row("SyncName").ToString().Replace("'", "''"))
                builder.Append("'")
            End If
            hasValue = True
        Next

        'only append -1 if no real records were found
        'this prevents the empty '' string at the end from the text case, or, is just backward
        'compatible and doesn't mess up the sql in the numeric case if the name contains a number1, number2, etc.
        If Not hasValue Then builder.Append(-1)

        builder.Append(" )")

        Return builder.ToString

    End Function

    ''' <summary>
    ''' Returns the ObjectIDs whose files are flagged not downloadable. This table is passed as the
    ''' exclusion list to the configuration-based retrieval. It is queried fresh on every call.
    ''' </summary>
    Public Function GetNotDownloadableObjects() As DataTable
        Dim strSQL As String = ""
        strSQL = GetObjectQuery(False)
        Dim oTable As DataTable = m_DataAction.GetDataTable(strSQL, IZalleviaDataAction.DSLCacheSetting.Data)
        ' The key on ObjectID lets the exclusion table be searched by key. Repeated ObjectIDs
        ' are reduced to one row before the key is set.
        oTable = oTable.DefaultView.ToTable(True, oTable.Columns(0).ColumnName)
        oTable.PrimaryKey = New DataColumn() {oTable.Columns(0)}

        Return oTable
    End Function


    ''' <summary>
    ''' An empty value means no configuration. A value that IsNumeric accepts is treated as a sync
    ''' record ID, and anything else as its name.
    ''' </summary>
    Public Property ConfigureOption() As String
        Get
            Return m_sConfigureOption
        End Get
        Set(ByVal value As String)
            m_sConfigureOption = value
        End Set
    End Property

    Public Property IncludeRelatedSyncs() As Boolean
        Get
            Return m_IncludeRelatedSyncs
        End Get
        Set(ByVal value As Boolean)
            m_IncludeRelatedSyncs = value
        End Set
    End Property

    ''' <summary>
    ''' An empty ObjectId selects every object. Otherwise ObjectId goes into an IN list, so it may
    ''' hold several comma-separated IDs such as "3,7". Each row is then checked against the cache:
    ''' up-to-date rows are dropped, and the rest get a Reason.
    ''' </summary>
    Public Function GetOutOfDateObjects(Optional ByVal ObjectId As String = "") As DataTable
        Dim strSQL As String = ""
        If ObjectId = "" Then
            strSQL = "SELECT o.ID, p.Name Package, o.Name Object FROM " & _
                     m_sDatabase & ".dbo.vwObjectRepositoryObjects o INNER JOIN " & _
                     m_sDatabase & ".dbo.vwObjectPackages p ON o.ObjectPackageID = p.ID ORDER BY p.Name ASC, o.Name ASC"
        Else
            strSQL = "SELECT o.ID, p.Name Package, o.Name Object FROM " & _
                     m_sDatabase & ".dbo.vwObjectRepositoryObjects o INNER JOIN " & _
                     m_sDatabase & ".dbo.vwObjectPackages p ON o.ObjectPackageID = p.ID WHERE o.ID IN (" & ObjectId & ") ORDER BY p.Name ASC, o.Name ASC"
        End If

        Dim oTable As DataTable = m_DataAction.GetDataTable(strSQL, IZalleviaDataAction.DSLCacheSetting.Data)

        ' The Reason column is added locally and is not part of the query result.
        oTable.Columns.Add("Reason", GetType(String))

        ' With evaluates ObjectRepository once, so the whole loop uses the same repository
        ' instance.
        With ObjectRepository
            ' The loop runs backwards so that removing a row does not shift the rows still to be
            ' visited. With three rows where row 1 is up to date, rows 0 and 2 remain.
            For i As Integer = oTable.Rows.Count - 1 To 0 Step -1
                Dim row As DataRow = oTable.Rows(i)
                Dim Result As ZalleviaObjectRepository.ObjectUpToDateResult = _
                    .ObjectUpToDateWithResult(row("Package").ToString.Trim + "." + row("Object").ToString.Trim)

                If Result = ZalleviaObjectRepository.ObjectUpToDateResult.UpToDate Then
                    oTable.Rows.Remove(row)
                Else
                    ' Any other non-up-to-date result leaves Reason as DBNull.
                    Select Case Result
                        Case ZalleviaObjectRepository.ObjectUpToDateResult.BadCache
                            row("Reason") = "Cache problem"
                        Case ZalleviaObjectRepository.ObjectUpToDateResult.FileSize
                            row("Reason") = "File size"
                        Case ZalleviaObjectRepository.ObjectUpToDateResult.InternalVersion
                            row("Reason") = "Internal Version"
                        Case ZalleviaObjectRepository.ObjectUpToDateResult.NotFound
                            row("Reason") = "File not found"
                    End Select
                End If
            Next
        End With

        Return oTable
    End Function

    Public ReadOnly Property IsSyncEntityCreated() As Boolean
        Get
            Return m_bIsSyncEntityCreated
        End Get
    End Property

    ''' <summary>
    ''' Changing the folder makes the next ObjectRepository read build a new repository for that
    ''' path.
    ''' </summary>
    Public Property CacheFolder() As String
        Get
            Return m_sCacheFolder
        End Get
        Set(ByVal value As String)
            m_sCacheFolder = value
        End Set
    End Property

    Public Property RepositoryUserID() As Integer
        Get
            Return m_iRepositoryUserID
        End Get
        Set(ByVal Value As Integer)
            m_iRepositoryUserID = Value
        End Set
    End Property

    Public ReadOnly Property ItemsToSync() As System.Collections.Generic.List(Of SynchronizationItem)
        Get
            ' Returns the live list, so items added by a caller are the ones SynchronizeItems will
            ' process.
            Return m_ItemsToSync
        End Get
    End Property

    ''' <summary>
    ''' Shows the user the routine name and custom text through the localized message box.
    ''' </summary>
    Private Sub HandleError(ByVal sRoutine As String, ByVal sCustomErr As String)
        'send error message to user
        ZalleviaMessageBox.CultureMsgBox("GalneTia.Synchronizer.HandleError.Error", "An error occured in the Zallevia Object Repository Synchronizer. Please contact your help desk for support.{br}{br}Error in Zallevia Object Repository Synchronizer: {0}(){br}{br}{1}", m_UserCredentials, _
            MsgBoxStyle.Information, "Zallevia Object Repository Synchronizer", "GalneTia.Synchronizer.Title", New String(2) {sRoutine, sCustomErr, Nothing})
    End Sub

    ''' <summary>
    ''' First shows the dialog through HandleError, then logs the same routine and text through
    ''' LogMessage. Both steps read ex.TargetSite.Name. An exception thrown here returns to Main's
    ''' inner catch, which shows the fixed message.
    ''' </summary>
    Private Sub HandleException(ByRef ex As System.Exception, ByRef sCustomErr As String)
        'handle the error in a standard way
        Dim msBox As New MessageBox
        HandleError(ex.TargetSite.Name, sCustomErr)

        Dim sMessage As String = "An error occured in the Zallevia Startup Module. Please contact your help desk for support."
        Dim sDetailedMessage As String = "Error in Startup Module/GeneralStartup::" & ex.TargetSite.Name & "()" & vbCrLf & vbCrLf & _
                    sCustomErr & vbCrLf
        Dim sTitle As String = "Zallevia Object Repository Synchronizer"
        msBox.LogMessage(sMessage, sDetailedMessage, sTitle)
    End Sub

End Class
