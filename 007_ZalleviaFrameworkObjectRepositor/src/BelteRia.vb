' Downloads repository objects to local folders, registers them when their metadata asks for it,
' and maintains the server records for objects and packages. The constructor places credentials
' and a DataAction on DatabaseContext, then resolves the user, cache folder, download switch and
' object context in that order, since setting UserID already queries the context. Package.Object
' names become IDs through stored procedures whose results are memoized in DatabaseContext
' dictionaries, and IDs become ObjectRepositoryMetaDataEntry records from
' ObjectRepositoryMetaDataCache. Retrieval resolves a tokenized path, compares size and a locally
' stored version, copies the file, reports through CommitChangesToCache and
' ServiceHelper.ControlService, and recurses into related objects; package methods loop it over a
' package's rows.
Option Explicit On

Imports System.IO
Imports Zallevia.Framework
Imports Zallevia.Framework.ExceptionManagement
Imports Zallevia.Framework.Metadata
Imports Zallevia.Framework.DataServices
Imports Zallevia.Framework.BusinessLogic.GenericEntity
Imports Zallevia.Framework.AttributeManagement
Imports Zallevia.Framework.Application
Imports Zallevia.Framework.BusinessLogic
Imports Zallevia.Framework.Utility
Imports Zallevia.Framework.GACUtility


''' <summary>
''' The three attributes declare the settings the constructor falls back to when its arguments are
''' unset: IsObjectDownloadActive (default True), DefaultObjectCachePath (default empty, which the
''' constructor turns into the startup folder) and ContextID (default -1, meaning no context). They
''' are declared against GetType(BelteRia), and the constructor reads them with that same type.
''' </summary>
<Zallevia.Framework.AttributeManagement.Attribute(GetType(BelteRia), "IsObjectDownloadActive", GetType(Boolean), IsReadOnly:=False, DefaultValue:="True")> _
<Zallevia.Framework.AttributeManagement.Attribute(GetType(BelteRia), "DefaultObjectCachePath", GetType(String), IsReadOnly:=False, DefaultValue:="")> _
<Zallevia.Framework.AttributeManagement.Attribute(GetType(BelteRia), "ContextID", GetType(Long), IsReadOnly:=False, DefaultValue:="-1")> _
Public Class ZalleviaObjectRepository
    ''' <summary>
    ''' This structure holds information about the objects related to an Zallevia Object
    ''' </summary>
    ''' <remarks></remarks>
    Public Structure RelatedObjectInfo
        Public ID As Long
        Public Name As String
        ''' <summary>
        ''' Built as PackageName, a dot and ObjectName, the same form GetIDFromPackageAndObject
        ''' splits.
        ''' </summary>
        Public FullyQualifiedName As String
        ''' <summary>
        ''' Resolved download folder followed by a backslash and the entry's LocalName.
        ''' </summary>
        Public FullDownloadPath As String
        ''' <summary>
        ''' Children of this object, filled recursively; an object with no related rows gets an
        ''' empty list, not Nothing.
        ''' </summary>
        Public RelatedObjects As List(Of RelatedObjectInfo)
    End Structure

    ''' <summary>
    ''' Each outcome has two names sharing one value, so Yes and UpToDate compare equal.
    ''' IsObjectUpToDate returns only values 0 to 3; ObjectUpToDateWithResult adds 4 when the
    ''' metadata cache has no entry.
    ''' </summary>
    Public Enum ObjectUpToDateResult
        Yes = 0
        UpToDate = 0
        NoLocalFileNotFound = 1
        NotFound = 1
        NoFileSizeDifference = 2
        FileSize = 2
        NoInternalVersionDifference = 3
        InternalVersion = 3
        NoCacheProblem = 4
        BadCache = 4
    End Enum

    ''' <summary>
    ''' NotSet (-1) makes the constructor read the IsObjectDownloadActive attribute; Active and
    ''' ActiveOnly share the value 1, and any other value, Inactive included, turns downloads off.
    ''' </summary>
    Public Enum ObjectDownloadActiveSetting
        NotSet = -1
        Active = 1
        ActiveOnly = 1
        Inactive = 0
    End Enum
    ''' <summary>
    ''' Raised by both package loops once per object row, before that object is retrieved.
    ''' </summary>
    Public Event RetrievingObjectFromPackage(ByVal PackageID As Long, ByVal ObjectID As Long, ByVal ObjectName As String)
    ''' <summary>
    ''' Raised only when the whole-number percentage changes. Example: with a package size of 200,
    ''' object 1 gives 0 and object 2 gives 1, so about 100 events are raised for 200 objects.
    ''' </summary>
    Public Event RetrievePackageProgress(ByVal PackageID As Long, ByVal PercentComplete As Byte)
    ''' <summary>
    ''' Executes every stored procedure and query here; it must be assigned before the UserID setter
    ''' runs, because that setter calls RefreshObjectContextID.
    ''' </summary>
    Private mvarDataAction As DataAction
    ''' <summary>
    ''' Filled by ForceRefresh with one slot more than the row count; the last slot stays Nothing.
    ''' </summary>
    Private mObjects As ObjectInfo()
    ''' <summary>
    ''' Nothing until the first ForceRefresh; ObjectCount and Objects use it only as a loaded flag.
    ''' </summary>
    Private mData As DataSet
    ''' <summary>
    ''' Values of 0 or below mean unknown; the UserID getter then adopts
    ''' DatabaseContext.CurrentUserID.
    ''' </summary>
    Private mvarUserID As Long
    ''' <summary>
    ''' -1 means no context. Set by RefreshObjectContextID, the constructor argument or the
    ''' ContextID attribute, and sent to the server by the name lookups and used in GetPackageID's
    ''' cache key.
    ''' </summary>
    Private mvarObjectContextID As Long
    Private mDefaultObjectCachePath As String
    ''' <summary>
    ''' Captured once in the constructor; ForceRefresh builds its procedure names from this copy,
    ''' while the other methods read DatabaseContext.ConfigPath on every call.
    ''' </summary>
    Private mConfigPath As String
    ''' <summary>
    ''' When False, IsObjectUpToDate reports every object as up to date without touching the disk.
    ''' </summary>
    Private mblnObjectDownloadActive As Boolean
    ''' <summary>
    ''' Read by CreateRepositoryObject and StoreObjectFile to add one extra value before saving.
    ''' </summary>
    Private mblnAdminVersion As Boolean
    ''' <summary>
    ''' Maps user ID to object context ID for every instance in the process, so each user's context
    ''' is queried once; a stored -1 is reused like any other value.
    ''' </summary>
    Private Shared mObjectContextDictionary As Dictionary(Of Long, Long)
    ''' <summary>
    ''' Guards creation of the dictionary and the writes made into it.
    ''' </summary>
    Private Shared mContextVersionLockObject As New Object
    ''' <summary>
    ''' Constructs a new instance of the object.  Assumes 
    ''' the Zallevia user id was supplied to the data action constructor 
    ''' parameter or is supplied in UserCredentials object that is 
    ''' set on the DataAction object.
    ''' <seealso cref="DataServices.UserCredentials.ZalleviaUserID"></seealso>
    ''' </summary>
    ''' <param name="UserCredentials">The UserCredentials object holding runtime user credentials, and the Zallevia User's ID.</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal UserCredentials As UserCredentials)
        ' Passes an empty path, user -1, NotSet and context -1 so that every setting comes from
        ' the credentials or the class attributes.
        Me.New(UserCredentials, "", -1, ObjectDownloadActiveSetting.NotSet, -1)
    End Sub

    Public Sub New(ByVal UserCredentials As UserCredentials, ByVal DefaultObjectCachePath As String, ByVal UserID As Long, ByVal ObjectDownloadActive As ObjectDownloadActiveSetting, ByVal ObjectContextID As Long)
        ' Credentials and executor go onto DatabaseContext before anything else, because the
        ' UserID and context lookups below run through it.
        DatabaseContext.Credentials = UserCredentials
        mvarDataAction = New DataAction(UserCredentials)
        DatabaseContext.DataExecutor = mvarDataAction
        ' A user ID of 0 or less falls back to the one carried in the credentials.
        If UserID <= 0 Then
            UserID = UserCredentials.ZalleviaUserID
        End If
        ' The setter runs RefreshObjectContextID whenever the value differs from the field's
        ' starting value of 0, so the user's context is queried and cached here.
        Me.UserID = UserID

        If (DefaultObjectCachePath Is Nothing) OrElse (DefaultObjectCachePath.Length = 0) Then
            ' An empty argument falls back to the DefaultObjectCachePath attribute; an empty
            ' attribute means the application's startup folder.
            mDefaultObjectCachePath = AttributeManager.GetAttribute(GetType(BelteRia), "DefaultObjectCachePath").AttributeValue.ToString
            If mDefaultObjectCachePath.Length = 0 Then
                mDefaultObjectCachePath = System.Windows.Forms.Application.StartupPath
            Else
                ' Every occurrence of a fixed text in the attribute value is replaced by the
                ' startup folder.
                mDefaultObjectCachePath = mDefaultObjectCachePath.Replace(StringDecoder.Decode("ᓄᒪᓙᓙᓕᓒᓌᓊᓝᓒᓘᓗᒹᓊᓝᓑᓆ"), System.Windows.Forms.Application.StartupPath)
            End If
        Else
            mDefaultObjectCachePath = DefaultObjectCachePath
        End If

        ' Published so ObjectDownloadPath, GetLocalObjectVersion and GetLocalPackageVersion all
        ' resolve against the same folder.
        DatabaseContext.DefaultObjectCachePath = mDefaultObjectCachePath

        If ObjectDownloadActive = ObjectDownloadActiveSetting.NotSet Then
            ' CBool parses the attribute text; text it cannot convert raises InvalidCastException
            ' out of the constructor.
            mblnObjectDownloadActive = CBool(AttributeManager.GetAttribute(GetType(BelteRia), _
              "IsObjectDownloadActive").AttributeValue.ToString)
        ElseIf ObjectDownloadActive = ObjectDownloadActiveSetting.Active Then
            mblnObjectDownloadActive = True
        Else
            mblnObjectDownloadActive = False
        End If

        DatabaseContext.IsEnabled = mblnObjectDownloadActive

        mConfigPath = DatabaseContext.ConfigPath

        ' A positive argument overrides whatever RefreshObjectContextID found. Otherwise the
        ' ContextID attribute is used only when that refresh left 0 or -1; for example, a user
        ' without a server context and an attribute of 7 end up with context 7.
        If ObjectContextID <= 0 Then
            If Me.ObjectContextID <= 0 Then
                'then there's no default ContextID on Server, so get it from _
                'App.Config.
                mvarObjectContextID = CLng(AttributeManager.GetAttribute(GetType(BelteRia), _
                    "ContextID").AttributeValue.ToString())
            End If
        Else
            mvarObjectContextID = ObjectContextID
        End If
    End Sub

    ''' <summary>
    ''' Pass-through to DatabaseContext, so setting it changes the path for every instance;
    ''' ObjectDownloadPath substitutes it for two of its root tokens.
    ''' </summary>
    Public Property ZalleviaPath() As String
        Get
            Return DatabaseContext.ZalleviaPath
        End Get
        Set(ByVal Value As String)
            DatabaseContext.ZalleviaPath = Value
        End Set
    End Property

    ''' <summary>
    ''' Reads DatabaseContext rather than the field, so it reflects whichever instance set the path
    ''' last.
    ''' </summary>
    Public ReadOnly Property DefaultObjectCachePath() As String
        Get
            Return DatabaseContext.DefaultObjectCachePath
        End Get
    End Property

    ''' <summary>
    ''' Builds a folder in two passes: first one package or context token is expanded, then one root
    ''' token; callers append the backslash and file name. Each replacement keeps the text before
    ''' the match, inserts the value, and resumes a fixed number of characters after the match.
    ''' Example: with the package token at position 1, the result is PackagePath followed by
    ''' ObjectPath from position 14.
    ''' </summary>
    Default Public ReadOnly Property ObjectDownloadPath(ByVal ObjectPath As String, ByVal PackagePath As String, ByVal ContextPath As String) As String
        Get
            ' need to replace any instances of the package path token with _
            ' our parameter PackagePath
            Dim lngLoc As Integer
            Dim lngContextLoc As Integer
            Dim strTmp As String

            ' InStr is 1-based and returns 0 when absent, so lngLoc - 1 is the length of the
            ' prefix that Left keeps.
            lngLoc = InStr(1, ObjectPath, StringDecoder.Decode("ᒥᒹᓊᓌᓔᓊᓐᓎᒹᓊᓝᓑᒧ"))
            If lngLoc > 0 Then

                ' The package path may itself hold the context token, the same one the Else branch
                ' looks for, so it is expanded with ContextPath before being spliced in; only its
                ' first occurrence is replaced.
                lngContextLoc = InStr(1, PackagePath, StringDecoder.Decode("ᒥᒸᓋᓓᓎᓌᓝᒬᓘᓗᓝᓎᓡᓝᒹᓊᓝᓑᒧ"))
                If lngContextLoc > 0 Then
                    PackagePath = Left(PackagePath, lngContextLoc - 1) & ContextPath & Mid(PackagePath, lngContextLoc + 19)
                End If
                ' Mid from lngLoc + 13 drops 13 characters starting at the match before the
                ' remainder is appended.
                strTmp = Left(ObjectPath, lngLoc - 1) & PackagePath & Mid(ObjectPath, lngLoc + 13)
            Else
                ' need to replace any instances of the context path token with _
                ' our parameter ContextPath
                lngLoc = InStr(1, ObjectPath, StringDecoder.Decode("ᒥᒸᓋᓓᓎᓌᓝᒬᓘᓗᓝᓎᓡᓝᒹᓊᓝᓑᒧ"))
                If lngLoc > 0 Then
                    ' Reached only when ObjectPath holds no package token; 19 characters from the
                    ' match are dropped, the same count used for this token in the package step.
                    strTmp = Left(ObjectPath, lngLoc - 1) & ContextPath & Mid(ObjectPath, lngLoc + 19)
                Else
                    ' With neither token the path is kept unchanged and still goes through the
                    ' root-token pass below.
                    strTmp = ObjectPath
                End If
            End If

            ' The root tokens are tried in this order and only the first one found is
            ' replaced. A path holding two different root tokens keeps the later one as
            ' literal text. Two of the tokens below both resolve to ZalleviaPath.
            lngLoc = InStr(1, strTmp, StringDecoder.Decode("ᒥᒭᓎᓏᓊᓞᓕᓝᒹᓊᓝᓑᒧ"))
            If lngLoc > 0 Then
                strTmp = Left(strTmp, lngLoc - 1) & DatabaseContext.DefaultObjectCachePath & Mid(strTmp, lngLoc + 13)
            Else
                lngLoc = InStr(1, strTmp, StringDecoder.Decode("ᒥᓀᓒᓗᓍᓘᓠᓜᒹᓊᓝᓑᒧ"))
                If lngLoc > 0 Then
                    strTmp = Left(strTmp, lngLoc - 1) & DatabaseContext.LocalObjectRepositoryPath & Mid(strTmp, lngLoc + 13)
                Else
                    lngLoc = InStr(1, strTmp, StringDecoder.Decode("ᒥᓀᓒᓗᓍᓘᓠᓜᒼᓢᓜᓝᓎᓖᒹᓊᓝᓑᒧ"))
                    If lngLoc > 0 Then
                        strTmp = Left(strTmp, lngLoc - 1) & DatabaseContext.GlobalAssemblyCachePath & Mid(strTmp, lngLoc + 19)
                    Else
                        lngLoc = InStr(1, strTmp, StringDecoder.Decode("ᒥᓀᓒᓗᓍᓘᓠᓜᒽᓎᓖᓙᒹᓊᓝᓑᒧ"))
                        If lngLoc > 0 Then
                            strTmp = Left(strTmp, lngLoc - 1) & DatabaseContext.TemporaryPath & Mid(strTmp, lngLoc + 17)
                        Else
                            lngLoc = InStr(1, strTmp, StringDecoder.Decode("ᒥᒪᓙᓝᓒᓏᓢᒹᓊᓝᓑᒧ"))
                            If lngLoc > 0 Then
                                strTmp = Left(strTmp, lngLoc - 1) & DatabaseContext.ZalleviaPath & Mid(strTmp, lngLoc + 12)
                            Else
                                lngLoc = InStr(1, strTmp, StringDecoder.Decode("ᒥᒬᒰᒲᒮᓡᓙᓕᓘᓛᓎᓛᒹᓊᓝᓑᒧ"))
                                If lngLoc > 0 Then
                                    strTmp = Left(strTmp, lngLoc - 1) & DatabaseContext.ZalleviaPath & Mid(strTmp, lngLoc + 17)
                                Else
                                    lngLoc = InStr(1, strTmp, StringDecoder.Decode("ᒥᒾᓜᓎᓛᒹᓛᓘᓏᓒᓕᓎᒹᓊᓝᓑᒧ"))
                                    If lngLoc > 0 Then
                                        ' When none of the seven root tokens is present, strTmp is
                                        ' returned exactly as built above.
                                        strTmp = Left(strTmp, lngLoc - 1) & DatabaseContext.RuntimeEngineNetPath & Mid(strTmp, lngLoc + 17)

                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If

            Return strTmp
        End Get

    End Property

    ''' <summary>
    ''' Exposes the field directly; 0 or -1 mean no context applies, and GetIDFromPackageAndObject
    ''' and GetPackageID send it to the server.
    ''' </summary>
    Public ReadOnly Property ObjectContextID() As Long
        Get
            Return mvarObjectContextID
        End Get
    End Property

    Public Function GetCurrentSystemTime() As String
        Return DatabaseContext.CurrentSystemTime
    End Function

    ''' <summary>
    ''' Overridable, but RetrieveObjectToLocalPath and RetrieveSingleObjectToLocalPath read
    ''' DatabaseContext.TemporaryPath directly, so an override does not change where they write.
    ''' </summary>
    Public Overridable ReadOnly Property TemporaryPath() As String
        Get
            Return DatabaseContext.TemporaryPath
        End Get
    End Property

    ''' <summary>
    ''' The getter lazily adopts DatabaseContext.CurrentUserID when the field is 0 or less and
    ''' refreshes the context when that yields a positive ID; the setter refreshes only on an actual
    ''' change, so assigning the same ID again does not query.
    ''' </summary>
    Public Property UserID() As Long
        Get
            If mvarUserID <= 0 Then
                mvarUserID = DatabaseContext.CurrentUserID
                If mvarUserID > 0 Then
                    RefreshObjectContextID()
                End If
            End If
            Return mvarUserID
        End Get
        Set(ByVal Value As Long)
            If mvarUserID <> Value Then

                mvarUserID = Value
                RefreshObjectContextID()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Returns True when a context other than -1 is in effect. The shared dictionary is consulted
    ''' first and -2 marks a miss, after which the procedure is called and its output cached. Either
    ''' way the field is updated, and when it differs from the metadata cache's context,
    ''' DatabaseContext.PackageIDs is cleared and the cache takes the new context.
    ''' </summary>
    Private Function RefreshObjectContextID() As Boolean
        'this private method retrieves the object context id for the current user, _
        'caching it per user.
        'returns true if we have a valid context, false otherwise (which is not _
        'an error condition, just means we'll use the default, and not have and ContextID)
        Dim lResult As Long = -2
        'first see if we already have a version.
        If ObjectContextDictionary.ContainsKey(UserID) Then
            'then we already have a version in a user: value pair, so update lResult if necessary
            lResult = ObjectContextDictionary(UserID)
        End If
        If lResult = -2 Then
            'if still -2, then we need to look up the current version from SQL
            Dim params(1) As IDataParameter
            'Note that we have to temporarily set mvarObjectContextID to -1, _
            ' then set mvarObjectContextID to the return parameter value
            lResult = mvarObjectContextID
            ' If the procedure call fails, the field stays -1 and the wrapped exception propagates
            ' to the caller, the constructor included.
            mvarObjectContextID = -1
            Dim paramObjectContextID As IDataParameter
            Dim paramUserID As IDataParameter
            Dim sSPName As String = DatabaseContext.ConfigPath & StringDecoder.Decode("ᒗᓍᓋᓘᒗᓜᓙᒰᓎᓝᒾᓜᓎᓛᒸᓋᓓᓎᓌᓝᒬᓘᓗᓝᓎᓡᓝᒲᒭ")
            paramUserID = mvarDataAction.GetDataParameter(StringDecoder.Decode("ᒩᒾᓜᓎᓛᒲᒭ"), SqlDbType.BigInt, UserID)
            paramObjectContextID = mvarDataAction.GetDataParameter(StringDecoder.Decode("ᒩᒸᓋᓓᓎᓌᓝᒬᓘᓗᓝᓎᓡᓝᒲᒭ"), SqlDbType.BigInt)
            paramObjectContextID.Direction = ParameterDirection.Output
            params(0) = paramUserID
            params(1) = paramObjectContextID
            Try
                mvarDataAction.ExecuteNonQueryParametrized(sSPName, CommandType.StoredProcedure, params)
            Catch Ex As ZalleviaDataException
                Throw New BelteRiaException(Ex.ErrorNumber, Ex.Severity, String.Format(Constants.GetLocalString(StringDecoder.Decode("ᒼᒺᒵᓈᒮᓁᒬᒮᒹᒽᒲᒸᒷᓈᒶᒮᒼᒼᒪᒰᒮ")), StringDecoder.Decode("ᒾᓜᓎᓛᒲᒭᒦ") & CStr(UserID)), Ex)
            End Try
            paramObjectContextID = params(1)
            ' DBNull means the user has no context; -1 is then cached for that user so later
            ' instances skip the query.
            If paramObjectContextID.Value IsNot DBNull.Value Then
                lResult = CLng(paramObjectContextID.Value)
            Else
                'then sp returned null, use -1
                lResult = -1
            End If
            'add or update it in the context dictionary
            SyncLock mContextVersionLockObject
                ' The check and the write sit inside the lock because another instance may have
                ' added the same user since the lookup above.
                If ObjectContextDictionary.ContainsKey(UserID) Then
                    ObjectContextDictionary(UserID) = lResult
                Else
                    ObjectContextDictionary.Add(UserID, lResult)
                End If
            End SyncLock
        End If
        'just in case the current version is different from what was already cached
        mvarObjectContextID = lResult

        'does local cache of repository items need to be cleared
        If mvarObjectContextID <> ObjectRepositoryMetaDataCache.Instance(mvarDataAction).ObjectContextID Then
            DatabaseContext.PackageIDs.Clear()
            ObjectRepositoryMetaDataCache.Instance(mvarDataAction).ObjectContextID = mvarObjectContextID
        End If

        Return CBool(IIf(mvarObjectContextID = -1, False, True))
    End Function
    ''' <summary>
    ''' Double-checked creation: the outer test avoids taking the lock on every access, and the
    ''' inner one stops two threads that both saw Nothing from creating two dictionaries.
    ''' </summary>
    Private ReadOnly Property ObjectContextDictionary() As Dictionary(Of Long, Long)
        Get
            If mObjectContextDictionary Is Nothing Then
                SyncLock mContextVersionLockObject
                    If mObjectContextDictionary Is Nothing Then
                        mObjectContextDictionary = New Dictionary(Of Long, Long)(1)
                    End If
                End SyncLock
            End If
            Return mObjectContextDictionary
        End Get
    End Property

    Public Function RetrieveObject(ByVal ID As Long) As String
        ' Checks for updates, registers, retrieves into the temporary path, and shows errors in a
        ' message box only when the credentials allow a GUI; failures come back as an empty result
        ' rather than an exception.
        Return RetrieveObjectToLocalPath(ID, True, Nothing, "", mvarDataAction.UserCredentials.AllowGUI)
    End Function

    Public Function RetrieveObjectByName(ByVal PackageAndObject As String) As String
        Dim lID As Long, tmpPack As String, tmpObj As String

        ' Throws when the name has no dot; an unknown name returns -1 and is reported below as
        ' BelteRiaObjectNotFoundException.
        lID = GetIDFromPackageAndObject(PackageAndObject, tmpPack, tmpObj)
        If lID > 0 Then
            Return RetrieveObjectToLocalPath(lID, True, Nothing, "", mvarDataAction.UserCredentials.AllowGUI)
        Else
            'then not found in SQL cache, so raise exception
            Throw New BelteRiaObjectNotFoundException(PackageAndObject)
        End If
    End Function

    Public Function RetrieveObjectByName(ByVal PackageAndObject As String, ByRef Filename As String) As Boolean
        Filename = RetrieveObjectByName(PackageAndObject)
        ' VB string equality treats Nothing as equal to "", so both an empty and a Nothing path
        ' give False; lookup errors still throw.
        Return If(Filename = "", False, True)
    End Function

    Public Function GetRelatedObjects(ByVal PackageAndObject As String) As List(Of RelatedObjectInfo)
        Dim lID As Long, tmpPack As String, tmpObj As String

        lID = GetIDFromPackageAndObject(PackageAndObject, tmpPack, tmpObj)
        If lID = 0 Then
            Return Nothing
        End If
        Return GetRelatedObjects(lID)
    End Function

    ''' <summary>
    ''' Returns a new list filled by PopulateRelatedObjectsList, or Nothing for ID 0; an object
    ''' without related rows yields an empty list.
    ''' </summary>
    Public Function GetRelatedObjects(ByVal ObjectID As Long) As List(Of RelatedObjectInfo)
        If ObjectID = 0 Then
            Return Nothing
        End If
        Dim arResult As New List(Of RelatedObjectInfo)()
        PopulateRelatedObjectsList(ObjectID, arResult)
        Return arResult
    End Function

    ''' <summary>
    ''' Sub routine to populate a List(Of RelatedObjectInfo) with all related objects 
    ''' via a recursive call to handle nested objects
    ''' </summary>
    ''' <param name="ObjectID">The ID of the related object to find</param>
    ''' <param name="arRelatedObjects">The array to populate with object information</param>
    ''' <remarks></remarks>
    Private Sub PopulateRelatedObjectsList(ByVal ObjectID As Long, ByVal arRelatedObjects As List(Of RelatedObjectInfo))
        ' Walks the related-object rows of ObjectID depth first, adding one RelatedObjectInfo per
        ' row whose related ID has a metadata entry and filling its RelatedObjects by recursing on
        ' that ID. Recursion ends only at objects that have no such rows.
        Dim sSQL As String
        Dim tbl As DataTable = Nothing
        sSQL = DatabaseContext.ConfigPath & StringDecoder.Decode("ᒗᓍᓋᓘᒗᓜᓙᒰᓎᓝᒸᓋᓓᓎᓌᓝᒻᓎᓙᓘᓜᓒᓝᓘᓛᓢᒻᓎᓕᓊᓝᓎᓍᒸᓋᓓᓎᓌᓝᓜᒉᒩᒸᓋᓓᓎᓌᓝᒻᓎᓙᓘᓜᓒᓝᓘᓛᓢᒸᓋᓓᓎᓌᓝᒲᒭᒦ") & ObjectID.ToString()
        Try
            ' UseCache lets repeated walks over the same objects reuse the query result.
            tbl = mvarDataAction.GetDataTable(sSQL, IZalleviaDataAction.DSLCacheSetting.UseCache)
        Catch ex As ZalleviaDataException
            Throw New BelteRiaException(ex.ErrorNumber, ex.Severity, String.Format(Constants.GetLocalString(StringDecoder.Decode("ᒼᒺᒵᓈᒮᓁᒬᒮᒹᒽᒲᒸᒷᓈᒶᒮᒼᒼᒪᒰᒮ")), sSQL, StringDecoder.Decode("ᒸᓋᓓᓎᓌᓝᒲᒭᒦ") & CStr(ObjectID)), ex)
        End Try

        Dim lngRelatedID As Long
        Dim relObjectInfo As RelatedObjectInfo
        Dim ociRelatedMetadata As ObjectRepositoryMetaDataEntry
        Try
            For Each rData As DataRow In tbl.Rows
                lngRelatedID = CLng(rData(StringDecoder.Decode("ᒻᓎᓕᓊᓝᓎᓍᒸᓋᓓᓎᓌᓝᒲᒭ")))
                ociRelatedMetadata = ObjectRepositoryMetaDataCache.Instance(mvarDataAction).GetObjectEntry(lngRelatedID)
                ' Rows whose related ID has no metadata entry are skipped together with everything
                ' beneath them.
                If ociRelatedMetadata IsNot Nothing Then
                    relObjectInfo.ID = lngRelatedID
                    With ociRelatedMetadata
                        relObjectInfo.Name = .ObjectName
                        relObjectInfo.FullyQualifiedName = .PackageName & "." & .ObjectName
                        relObjectInfo.FullDownloadPath = ObjectDownloadPath(.ObjectDownloadPath, .PackageDownloadPath, .ContextDownloadPath) & "\" & .LocalName
                    End With
                    ' Add any sub-objects to RelatedObjects to support nested objects
                    relObjectInfo.RelatedObjects = New List(Of RelatedObjectInfo)()
                    PopulateRelatedObjectsList(lngRelatedID, relObjectInfo.RelatedObjects)
                    arRelatedObjects.Add(relObjectInfo)

                End If
            Next
        Finally
            ' The table is disposed only after the whole subtree below it has been built.
            If tbl IsNot Nothing Then
                tbl.Dispose()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Retrieves the latest copy of the object to the local object repository path,
    ''' registers it when required and retrieves its related objects.
    ''' </summary>
    ''' <param name="ID">ID of object's metadata in Zallevia</param>
    ''' <param name="bAutoRegister">specifies whether the object should be checked for updates and registered</param>
    ''' <param name="odr"><c>DataRow</c> representing object's metadata in Zallevia</param>
    ''' <param name="sFolder">the location the object is retrieved to; the temporary path is used if empty</param>
    ''' <param name="bShowGUI">specifies whether errors are displayed to the user</param>
    ''' <returns>path and file name as local path and file name</returns>
    Private Function RetrieveObjectToLocalPath(ByVal ID As Long, ByVal bAutoRegister As Boolean, _
        ByVal odr As DataRow, ByVal sFolder As String, ByVal bShowGUI As Boolean) As String
        Dim strErrorInfo As String = Nothing
        Dim strResult As String
        Dim blnDownload As Boolean, blnAlwaysCheck As Boolean
        Dim iExAction As Integer
        Dim clsEntry As ObjectRepositoryMetaDataEntry
        Dim sName As String, sPath As String, strFileName As String, strQuickPath As String
        Dim ExcludeFileExtensions As List(Of String)
        Dim strErr As String, strCmd As String
        Dim strTmp As String, strData1 As String, strData2 As String
        Dim lngUserID As Long
        Dim strData6 As String

        ' Every failure in the body, including the BelteRiaException throws below, is
        ' published by the Catch and becomes an empty return value. Callers test for "" rather
        ' than catching.
        Try
            strFileName = Nothing
            ' The entry comes from ObjectRepositoryMetaDataCache; its DownloadAttempts decides the
            ' fast path below and is raised at the end of a completed retrieval.
            clsEntry = ObjectRepositoryMetaDataCache.Instance(mvarDataAction).GetObjectEntry(ID)
            With clsEntry
                blnAlwaysCheck = .AlwaysCheckForUpdates
                ' Fast path: once an object has been attempted and does not demand update checks,
                ' an existing local file is returned as is, without comparing size or version,
                ' fetching related objects, registering it or counting another attempt.
                If Not blnAlwaysCheck AndAlso .DownloadAttempts > 0 Then
                    strQuickPath = ObjectDownloadPath(.ObjectDownloadPath, .PackageDownloadPath, .ContextDownloadPath) _
                        & "\" & .LocalName
                    If DatabaseContext.FileExists(strQuickPath) Then
                        'then we can just return the full path to the file
                        Return strQuickPath
                    End If
                End If

                If blnAlwaysCheck Then
                    ' get metadata from DB
                    .DataRow = GetObjectMetaData(ID, True)
                End If
            End With

            If sFolder Is Nothing OrElse sFolder.Trim.Length = 0 Then
                ' No separator is inserted between the two parts, so the result depends on how
                ' TemporaryPath ends.
                sFolder = DatabaseContext.TemporaryPath & clsEntry.LocalName
            End If

            ' Or evaluates both sides, so IsObjectUpToDate always runs. Example: an up-to-date
            ' object with bAutoRegister True is not downloaded, while the same object with
            ' bAutoRegister False is downloaded anyway.
            blnDownload = Not (IsObjectUpToDate(clsEntry) = ObjectUpToDateResult.Yes) Or Not bAutoRegister
            If blnDownload Then
                sName = clsEntry.LocalName
                sPath = ObjectDownloadPath(clsEntry.ObjectDownloadPath, clsEntry.PackageDownloadPath, _
                    clsEntry.ContextDownloadPath) & "\"
                ExcludeFileExtensions = New List(Of String)
                ExcludeFileExtensions.Add(StringDecoder.Decode("ᒭᒵᒵ"))
                ExcludeFileExtensions.Add(StringDecoder.Decode("ᒮᓁᒮ"))
                ' Only files whose extension is in the list are opened to test for locks; a locked
                ' file is returned in place with its attempt counted, and nothing is downloaded or
                ' registered.
                If FileInUse(sPath & sName, ExcludeFileExtensions) Then
                    clsEntry.DownloadAttempts = clsEntry.DownloadAttempts + 1
                    Return sPath & sName
                End If
                Select Case clsEntry.AccessMethod
                    ' These three methods leave strFileName as Nothing, so the path and
                    ' registration steps below are skipped and the call returns Nothing.
                    Case ObjectRepositoryMetaDataEntry.ObjectAccessMethod.HTTP
                    Case ObjectRepositoryMetaDataEntry.ObjectAccessMethod.FTP
                    Case ObjectRepositoryMetaDataEntry.ObjectAccessMethod.DBChunks
                    Case ObjectRepositoryMetaDataEntry.ObjectAccessMethod.DBBlob
                        strFileName = FileBlobStore.ReadBlobFromDB(ID, sFolder)
                    Case ObjectRepositoryMetaDataEntry.ObjectAccessMethod.File
                        ' The source is a UNC path: two backslashes, the trimmed server location,
                        ' a backslash and the trimmed resource.
                        Dim ServerSource As String = "\\" & Trim(clsEntry.ServerLocation) & "\" & Trim(clsEntry.ServerResource)
                        strFileName = CStr(FileBlobStore.ReadBlobFromFile(ServerSource, sFolder))

                    Case Else
                        ' An unsupported method is reported, by message box or published
                        ' exception, but not thrown, so the cache commit below still runs.
                        strErr = StringDecoder.Decode("ᒽᓑᓎᒉᓊᓌᓌᓎᓜᓜᒉᓖᓎᓝᓑᓘᓍᒉᓏᓘᓛᒉᓝᓑᓎᒉᓘᓋᓓᓎᓌᓝᒉᓒᓜᒉᓗᓘᓝᒉᓜᓞᓙᓙᓘᓛᓝᓎᓍᒉᓋᓢᒉᓝᓑᓒᓜᒉᓟᓎᓛᓜᓒᓘᓗᒉᓘᓏᒉᓝᓑᓎᒉᒸᓋᓓᓎᓌᓝᒉᒻᓎᓙᓘᓜᓒᓝᓘᓛᓢᒉᒬᓕᓒᓎᓗᓝᒗᒉᒹᓕᓎᓊᓜᓎᒉᓌᓘᓗᓝᓊᓌᓝᒉᓢᓘᓞᓛᒉᓜᓢᓜᓝᓎᓖᒉᓊᓍᓖᓒᓗᓒᓜᓝᓛᓊᓝᓘᓛᒉᓛᓎᓐᓊᓛᓍᓒᓗᓐᒉᓘᓋᓓᓎᓌᓝᒌ") & CStr(ID)
                        If bShowGUI Then
                            MsgBox(strErr, MsgBoxStyle.Critical, StringDecoder.Decode("ᒪᓙᓝᓒᓏᓢᒉᒸᓋᓓᓎᓌᓝᒉᒻᓎᓙᓘᓜᓒᓝᓘᓛᓢ"))
                        Else
                            ExceptionManager.Publish(New Exception(strErr))
                        End If
                End Select

                strTmp = ""
                ' IIf evaluates both branches; the object ID is sent when registering, otherwise a
                ' fixed marker text.
                strData1 = CStr(IIf(bAutoRegister, clsEntry.ObjectID, StringDecoder.Decode("ᒫᓂᒹᒪᒼᒼᒸᒫᒳᒮᒬᒽᒼᒵᒸᒰᒾᒹᒭᒪᒽᒮ")))
                strData2 = clsEntry.InternalVersion
                lngUserID = UserID
                strData6 = clsEntry.ObjectTypeID
                ' Arguments are passed by reference; the returned action code is what
                ' ServiceHelper.ControlService carries out, and a False from it ends in the Catch
                ' with an empty result.
                iExAction = DatabaseContext.CommitChangesToCache(1, strErrorInfo, sName, sPath, strTmp, strData1, strData2, lngUserID, strData6)
                ' The commit may hand back a different user ID; assigning it runs the setter,
                ' which queries the object context again when it changed.
                UserID = lngUserID
                If Not ServiceHelper.ControlService(StringDecoder.Decode("ᒪᓙᓝᓒᓏᓢᒸᓋᓓᓎᓌᓝᒻᓎᓙᓘᓜᓒᓝᓘᓛᓢᒼᓎᓛᓟᓒᓌᓎ"), iExAction, True, strErrorInfo) Then
                    Throw New BelteRiaException(Constants.GetLocalString(StringDecoder.Decode("ᒸᒫᒳᒮᒬᒽᒻᒮᒹᒸᒼᒲᒽᒸᒻᓂᒼᒮᒻᒿᒲᒬᒮᓈᒮᓁᒬᒮᒹᒽᒲᒸᒷᓈᒶᒮᒼᒼᒪᒰᒮ")))
                End If
            Else
                ' Not downloaded: the non-empty folder value only lets the tail below run, where
                ' it is replaced by the repository path.
                strFileName = sFolder
            End If

            If strFileName IsNot Nothing AndAlso strFileName.Length > 0 Then
                ' The result is always the resolved repository location, never sFolder; sFolder
                ' only tells the blob readers where to write.
                strFileName = ObjectDownloadPath(clsEntry.ObjectDownloadPath, clsEntry.PackageDownloadPath, clsEntry.ContextDownloadPath) _
                   & "\" & clsEntry.LocalName
                ' RetrieveRelatedObjects calls back into this method for each related object, so
                ' the whole tree of relatives is retrieved.
                If clsEntry.HasRelatedObjects Then
                    If bAutoRegister Then
                        RetrieveRelatedObjects(ID)
                    End If
                End If
                ' Registration needs all of these: the entry's AutoRegister flag, an actual
                ' download in this call, the caller's bAutoRegister, a non-empty command, and a
                ' package process other than the fixed name compared case-insensitively here.
                If clsEntry.AutoRegister Then
                    If blnDownload Then
                        If bAutoRegister Then
                            strCmd = clsEntry.RegCmd.ToUpper
                            If strCmd.Length > 0 AndAlso String.Compare(clsEntry.PackageProcess, StringDecoder.Decode("ᓋᓘᓘᓝᓜᓝᓛᓊᓙ"), True) <> 0 Then
                                strData6 = ""
                                strData2 = ""
                                strData1 = ""
                                lngUserID = -1
                                strTmp = ""
                                ' Action 2 sends the upper-cased registration command with the
                                ' file path; the other arguments are reset to empty text and -1
                                ' for this action.
                                iExAction = DatabaseContext.CommitChangesToCache(2, strErrorInfo, strFileName, strData6, strCmd, strData2, strData1, lngUserID, strTmp)
                                If Not ServiceHelper.ControlService(StringDecoder.Decode("ᒪᓙᓝᓒᓏᓢᒸᓋᓓᓎᓌᓝᒻᓎᓙᓘᓜᓒᓝᓘᓛᓢᒼᓎᓛᓟᓒᓌᓎ"), iExAction, True, strErrorInfo) Then
                                    Throw New BelteRiaException(Constants.GetLocalString(StringDecoder.Decode("ᒸᒫᒳᒮᒬᒽᒻᒮᒹᒸᒼᒲᒽᒸᒻᓂᒼᒮᒻᒿᒲᒬᒮᓈᒮᓁᒬᒮᒹᒽᒲᒸᒷᓈᒶᒮᒼᒼᒪᒰᒮ")))
                                End If
                                ' If ZalleviaGACUtility.IsInGAC does not find the file after
                                ' this command, the retrieval fails with the object's name
                                ' attached.
                                If strCmd = StringDecoder.Decode("ᒰᒪᒬᒾᒽᒲᒵᒗᒮᓁᒮᒉᒘᒲᒉᒋᒎᒯᒲᒵᒮᒷᒪᒶᒮᒋ") AndAlso Not ZalleviaGACUtility.IsInGAC(strFileName) Then
                                    Throw New BelteRiaException(StringDecoder.Decode("ᒽᓑᓎᒉᓏᓒᓕᓎᒕᒉ") & strFileName & _
                                     StringDecoder.Decode("ᒕᒉᓠᓊᓜᒉᓗᓘᓝᒉᓍᓎᓙᓕᓘᓢᓎᓍᒉᓝᓘᒉᓝᓑᓎᒉᒰᓕᓘᓋᓊᓕᒉᒪᓜᓜᓎᓖᓋᓕᓢᒉᒬᓊᓌᓑᓎᒉᒑᒰᒪᒬᒒᒗ"), clsEntry.ObjectName)
                                End If
                            End If
                        End If
                    End If
                End If
            End If

            ' Counted only on the full path; an exception skips this increment, so a failing
            ' object keeps taking the full path on later calls.
            clsEntry.DownloadAttempts = clsEntry.DownloadAttempts + 1
            ' Nothing when no access method produced a file; callers comparing with "" treat that
            ' as failure too.
            strResult = strFileName
        Catch ex As Exception
            ExceptionManager.Publish(ex)
            strResult = ""
        End Try

        Return strResult
    End Function

    ''' <summary>
    ''' Retrieves the latest copy of the object to the local object repository path
    ''' and registers it when required, without retrieving its related objects.
    ''' </summary>
    ''' <param name="ID">ID of object's metadata in Zallevia</param>
    ''' <param name="bAutoRegister">specifies whether the object should be checked for updates and registered</param>
    ''' <param name="odr"><c>DataRow</c> representing object's metadata in Zallevia</param>
    ''' <param name="sFolder">the location the object is retrieved to; the temporary path is used if empty</param>
    ''' <param name="bShowGUI">specifies whether errors are displayed to the user</param>
    ''' <returns>path and file name as local path and file name</returns>
    Private Function RetrieveSingleObjectToLocalPath(ByVal ID As Long, ByVal bAutoRegister As Boolean, _
        ByVal odr As DataRow, ByVal sFolder As String, ByVal bShowGUI As Boolean) As String
        Dim strErrorInfo As String = Nothing
        Dim strResult As String
        Dim blnDownload As Boolean, blnAlwaysCheck As Boolean
        Dim iExAction As Integer
        Dim clsEntry As ObjectRepositoryMetaDataEntry
        Dim sName As String, sPath As String, strFileName As String, strQuickPath As String
        Dim ExcludeFileExtensions As List(Of String)
        Dim strErr As String, strCmd As String
        Dim strTmp As String, strData1 As String, strData2 As String
        Dim lngUserID As Long
        Dim strData6 As String

        Try
            strFileName = Nothing
            ' Same steps as RetrieveObjectToLocalPath except that related objects are never
            ' fetched; a change to one body usually applies to the other.
            clsEntry = ObjectRepositoryMetaDataCache.Instance(mvarDataAction).GetObjectEntry(ID)
            With clsEntry
                blnAlwaysCheck = .AlwaysCheckForUpdates
                ' Same fast path as the full retrieval: an already attempted object with a local
                ' file is returned without any checks.
                If Not blnAlwaysCheck AndAlso .DownloadAttempts > 0 Then
                    strQuickPath = ObjectDownloadPath(.ObjectDownloadPath, .PackageDownloadPath, .ContextDownloadPath) _
                        & "\" & .LocalName
                    If DatabaseContext.FileExists(strQuickPath) Then
                        'then we can just return the full path to the file
                        Return strQuickPath
                    End If
                End If

                If blnAlwaysCheck Then
                    ' get metadata from DB
                    .DataRow = GetObjectMetaData(ID, True)
                End If
            End With

            If sFolder Is Nothing OrElse sFolder.Trim.Length = 0 Then
                sFolder = DatabaseContext.TemporaryPath & clsEntry.LocalName
            End If

            ' As in the full retrieval, bAutoRegister False forces a download even when the local
            ' copy is current.
            blnDownload = Not (IsObjectUpToDate(clsEntry) = ObjectUpToDateResult.Yes) Or Not bAutoRegister
            If blnDownload Then
                sName = clsEntry.LocalName
                sPath = ObjectDownloadPath(clsEntry.ObjectDownloadPath, clsEntry.PackageDownloadPath, _
                    clsEntry.ContextDownloadPath) & "\"
                ExcludeFileExtensions = New List(Of String)
                ExcludeFileExtensions.Add(StringDecoder.Decode("ᒭᒵᒵ"))
                ExcludeFileExtensions.Add(StringDecoder.Decode("ᒮᓁᒮ"))
                ' A locked file is returned in place and counted as an attempt, with nothing
                ' downloaded.
                If FileInUse(sPath & sName, ExcludeFileExtensions) Then
                    clsEntry.DownloadAttempts = clsEntry.DownloadAttempts + 1
                    Return sPath & sName
                End If
                Select Case clsEntry.AccessMethod
                    Case ObjectRepositoryMetaDataEntry.ObjectAccessMethod.HTTP
                    Case ObjectRepositoryMetaDataEntry.ObjectAccessMethod.FTP
                    Case ObjectRepositoryMetaDataEntry.ObjectAccessMethod.DBChunks
                    Case ObjectRepositoryMetaDataEntry.ObjectAccessMethod.DBBlob
                        strFileName = FileBlobStore.ReadBlobFromDB(ID, sFolder)
                    Case ObjectRepositoryMetaDataEntry.ObjectAccessMethod.File
                        Dim ServerSource As String = "\\" & Trim(clsEntry.ServerLocation) & "\" & Trim(clsEntry.ServerResource)
                        strFileName = CStr(FileBlobStore.ReadBlobFromFile(ServerSource, sFolder))

                    ' Reported but not thrown, so the commit below still runs.
                    Case Else
                        strErr = StringDecoder.Decode("ᒽᓑᓎᒉᓊᓌᓌᓎᓜᓜᒉᓖᓎᓝᓑᓘᓍᒉᓏᓘᓛᒉᓝᓑᓎᒉᓘᓋᓓᓎᓌᓝᒉᓒᓜᒉᓗᓘᓝᒉᓜᓞᓙᓙᓘᓛᓝᓎᓍᒉᓋᓢᒉᓝᓑᓒᓜᒉᓟᓎᓛᓜᓒᓘᓗᒉᓘᓏᒉᓝᓑᓎᒉᒸᓋᓓᓎᓌᓝᒉᒻᓎᓙᓘᓜᓒᓝᓘᓛᓢᒉᒬᓕᓒᓎᓗᓝᒗᒉᒹᓕᓎᓊᓜᓎᒉᓌᓘᓗᓝᓊᓌᓝᒉᓢᓘᓞᓛᒉᓜᓢᓜᓝᓎᓖᒉᓊᓍᓖᓒᓗᓒᓜᓝᓛᓊᓝᓘᓛᒉᓛᓎᓐᓊᓛᓍᓒᓗᓐᒉᓘᓋᓓᓎᓌᓝᒌ") & CStr(ID)
                        If bShowGUI Then
                            MsgBox(strErr, MsgBoxStyle.Critical, StringDecoder.Decode("ᒪᓙᓝᓒᓏᓢᒉᒸᓋᓓᓎᓌᓝᒉᒻᓎᓙᓘᓜᓒᓝᓘᓛᓢ"))
                        Else
                            ExceptionManager.Publish(New Exception(strErr))
                        End If
                End Select

                strTmp = ""
                strData1 = CStr(IIf(bAutoRegister, clsEntry.ObjectID, StringDecoder.Decode("ᒫᓂᒹᒪᒼᒼᒸᒫᒳᒮᒬᒽᒼᒵᒸᒰᒾᒹᒭᒪᒽᒮ")))
                strData2 = clsEntry.InternalVersion
                lngUserID = UserID
                strData6 = clsEntry.ObjectTypeID
                ' Action 1 records the download; a failed ControlService call ends in the Catch
                ' with an empty result.
                iExAction = DatabaseContext.CommitChangesToCache(1, strErrorInfo, sName, sPath, strTmp, strData1, strData2, lngUserID, strData6)
                UserID = lngUserID
                If Not ServiceHelper.ControlService(StringDecoder.Decode("ᒪᓙᓝᓒᓏᓢᒸᓋᓓᓎᓌᓝᒻᓎᓙᓘᓜᓒᓝᓘᓛᓢᒼᓎᓛᓟᓒᓌᓎ"), iExAction, True, strErrorInfo) Then
                    Throw New BelteRiaException(Constants.GetLocalString(StringDecoder.Decode("ᒸᒫᒳᒮᒬᒽᒻᒮᒹᒸᒼᒲᒽᒸᒻᓂᒼᒮᒻᒿᒲᒬᒮᓈᒮᓁᒬᒮᒹᒽᒲᒸᒷᓈᒶᒮᒼᒼᒪᒰᒮ")))
                End If
            Else
                strFileName = sFolder
            End If

            ' No related-object step follows, so relatives are left to the caller, as
            ' RetrieveObjectsByConfiguration does.
            If strFileName IsNot Nothing AndAlso strFileName.Length > 0 Then
                strFileName = ObjectDownloadPath(clsEntry.ObjectDownloadPath, clsEntry.PackageDownloadPath, clsEntry.ContextDownloadPath) _
                   & "\" & clsEntry.LocalName
                If clsEntry.AutoRegister Then
                    If blnDownload Then
                        If bAutoRegister Then
                            strCmd = clsEntry.RegCmd.ToUpper
                            If strCmd.Length > 0 AndAlso String.Compare(clsEntry.PackageProcess, StringDecoder.Decode("ᓋᓘᓘᓝᓜᓝᓛᓊᓙ"), True) <> 0 Then
                                strData6 = ""
                                strData2 = ""
                                strData1 = ""
                                lngUserID = -1
                                strTmp = ""
                                ' Action 2 registers the file with the upper-cased command.
                                iExAction = DatabaseContext.CommitChangesToCache(2, strErrorInfo, strFileName, strData6, strCmd, strData2, strData1, lngUserID, strTmp)
                                If Not ServiceHelper.ControlService(StringDecoder.Decode("ᒪᓙᓝᓒᓏᓢᒸᓋᓓᓎᓌᓝᒻᓎᓙᓘᓜᓒᓝᓘᓛᓢᒼᓎᓛᓟᓒᓌᓎ"), iExAction, True, strErrorInfo) Then
                                    Throw New BelteRiaException(Constants.GetLocalString(StringDecoder.Decode("ᒸᒫᒳᒮᒬᒽᒻᒮᒹᒸᒼᒲᒽᒸᒻᓂᒼᒮᒻᒿᒲᒬᒮᓈᒮᓁᒬᒮᒹᒽᒲᒸᒷᓈᒶᒮᒼᒼᒪᒰᒮ")))
                                End If
                                If strCmd = StringDecoder.Decode("ᒰᒪᒬᒾᒽᒲᒵᒗᒮᓁᒮᒉᒘᒲᒉᒋᒎᒯᒲᒵᒮᒷᒪᒶᒮᒋ") AndAlso Not ZalleviaGACUtility.IsInGAC(strFileName) Then
                                    Throw New BelteRiaException(StringDecoder.Decode("ᒽᓑᓎᒉᓏᓒᓕᓎᒕᒉ") & strFileName & _
                                     StringDecoder.Decode("ᒕᒉᓠᓊᓜᒉᓗᓘᓝᒉᓍᓎᓙᓕᓘᓢᓎᓍᒉᓝᓘᒉᓝᓑᓎᒉᒰᓕᓘᓋᓊᓕᒉᒪᓜᓜᓎᓖᓋᓕᓢᒉᒬᓊᓌᓑᓎᒉᒑᒰᒪᒬᒒᒗ"), clsEntry.ObjectName)
                                End If
                            End If
                        End If
                    End If
                End If
            End If

            ' Counted only when the full path completes without an exception.
            clsEntry.DownloadAttempts = clsEntry.DownloadAttempts + 1
            strResult = strFileName
        Catch ex As Exception
            ExceptionManager.Publish(ex)
            strResult = ""
        End Try

        Return strResult
    End Function

    ''' <summary>
    ''' Returns whether the local copy of the object is up to date
    ''' </summary>
    ''' <param name="ObjectMetaData">The object's metadata</param>
    ''' <returns>Yes if the local file exists with the expected size and version, otherwise the reason it is not</returns>
    ''' <remarks></remarks>
    Private Function IsObjectUpToDate(ByVal ObjectMetaData As ObjectRepositoryMetaDataEntry) As ObjectUpToDateResult
        ' Checks run cheapest first and stop at the first failure: file presence, then size, then
        ' the version in the local profile file. When all pass, the function ends without
        ' assigning a value and returns the default 0, which is Yes.
        Dim Filename As String

        ' With downloads off every object counts as up to date, so retrievals that register never
        ' download.
        If mblnObjectDownloadActive Then
            With ObjectMetaData

                Filename = ObjectDownloadPath(.ObjectDownloadPath, .PackageDownloadPath, .ContextDownloadPath) _
                    & "\" & .LocalName
                If Not DatabaseContext.FileExists(Filename) Then
                    Return ObjectUpToDateResult.NoLocalFileNotFound
                End If
                ' Access method ID 3 compares against ActualCount, any other against Bytes.
                ' Example: Bytes 2048 and a 2048-byte file pass; a 2047-byte file gives
                ' NoFileSizeDifference.
                If DatabaseContext.GetFileSize(Filename) <> CInt(IIf(.ObjectAccessMethodID = 3, .ActualCount, .Bytes)) Then
                    Return ObjectUpToDateResult.NoFileSizeDifference
                End If
                ' GetLocalObjectVersion returns -1 on any failure, which reads as a version
                ' difference unless InternalVersion is also -1.
                If CInt(.InternalVersion) <> GetLocalObjectVersion(.ObjectID) Then
                    Return ObjectUpToDateResult.NoInternalVersionDifference
                End If
            End With
        Else
            IsObjectUpToDate = ObjectUpToDateResult.Yes
        End If
    End Function

    ''' <summary>
    ''' Unknown names throw BelteRiaPackageNotFoundException. A package whose process equals a fixed
    ''' name, compared case-sensitively, is retrieved without update checks and without recording
    ''' its version; every other package is checked and recorded.
    ''' </summary>
    Public Function RetrievePackage(ByVal Package As String) As Boolean
        Dim lPackageID As Long
        lPackageID = GetPackageID(Package)
        If lPackageID = -1 Then
            Throw New BelteRiaPackageNotFoundException(Package)
        End If
        If GetPackageProcess(lPackageID) = StringDecoder.Decode("ᒫᓘᓘᓝᓜᓝᓛᓊᓙ") Then
            Return RetrievePackageInternal(lPackageID, "", False)
        Else
            Return RetrievePackageInternal(lPackageID, "", True)
        End If

    End Function

    ''' <summary>
    ''' Only -1 is rejected; any other ID goes straight to a loop that retrieves every object with
    ''' update checks, without the cache-count shortcut RetrievePackage uses.
    ''' </summary>
    Public Function RetrievePackageByID(ByVal PackageID As Long) As Boolean
        If PackageID = -1 Then
            Throw New BelteRiaPackageNotFoundException(PackageID.ToString)
        End If
        If GetPackageProcess(PackageID) = StringDecoder.Decode("ᒫᓘᓘᓝᓜᓝᓛᓊᓙ") Then
            Return RetrievePackageInternalToLocalPath(PackageID, False)
        Else
            Return RetrievePackageInternalToLocalPath(PackageID, True)
        End If
    End Function

    ''' <summary>
    ''' A non-empty target makes RetrievePackageInternal always reload the object list, and False
    ''' means the local package version is never written.
    ''' </summary>
    Public Function RetrievePackageInto(ByVal PackageID As Long, ByVal TargetDirectory As String) As Boolean
        Return RetrievePackageInternal(PackageID, TargetDirectory, False)
    End Function

    ''' <summary>
    ''' Returns -1 for a blank or unknown name and throws when the name has no dot.
    ''' </summary>
    Public Function GetObjectID(ByVal Name As String) As Long
        'name must be "Package.Object"
        Dim strPackage As String, strObject As String
        Return GetIDFromPackageAndObject(Name, strPackage, strObject)
    End Function

    ''' <summary>
    ''' Returns the ID of the object from the SQL cache, and assigns the package and object names to the corresponding variables.
    ''' </summary>
    ''' <param name="PackageAndObject">The object name to retrieve</param>
    ''' <returns>The object ID, or -1 if not found or if the input parameter is empty</returns>
    ''' <remarks></remarks>
    Private Function GetIDFromPackageAndObject(ByVal PackageAndObject As String, ByRef Package As String, ByRef Obj As String) As Long
        Dim dbParam(3) As IDataParameter
        Dim lID As Long = -1

        If Trim(PackageAndObject) <> "" Then
            If InStr(PackageAndObject, ".") > 0 Then
                Package = Trim(Left(PackageAndObject, InStr(PackageAndObject, ".") - 1))
                Obj = Trim(Mid(PackageAndObject, InStr(PackageAndObject, ".") + 1))
            Else
                'set local variables
                Package = ""
                Obj = ""
                Throw New BelteRiaException( _
                    String.Format(Constants.GetLocalString(StringDecoder.Decode("ᒰᒮᒽᒸᒫᒳᒮᒬᒽᒲᒭᒫᓂᒷᒪᒶᒮᓈᒮᓁᒬᒮᒹᒽᒲᒸᒷᓈᒶᒮᒼᒼᒪᒰᒮ")), PackageAndObject), PackageAndObject)
            End If

            Dim paramObjectName As IDataParameter
            Dim paramContext As IDataParameter
            Dim objID As IDataParameter
            Dim paramPackageName As IDataParameter
            ' An empty cached value counts as a miss; DeleteObjectByName stores "" to force a
            ' fresh lookup.
            Dim strVersionID As String = CStr(DatabaseContext.ObjectPackageIDs(PackageAndObject))
            If strVersionID = "" Then
                Dim dsl As String = DatabaseContext.ConfigPath & StringDecoder.Decode("ᒗᓍᓋᓘᒗᓜᓙᒰᓎᓝᒸᓋᓓᓎᓌᓝᒲᒭᒫᓢᒷᓊᓖᓎ")
                ' The current ObjectContextID is sent along with both names, which are declared as
                ' 50-character NVarChar parameters.
                paramContext = mvarDataAction.GetDataParameter(StringDecoder.Decode("ᒩᓕᒸᓋᓓᓎᓌᓝᒬᓘᓗᓝᓎᓡᓝᒲᒭ"), SqlDbType.BigInt, ObjectContextID)
                paramPackageName = mvarDataAction.GetDataParameter(StringDecoder.Decode("ᒩᓜᒹᓊᓌᓔᓊᓐᓎ"), SqlDbType.NVarChar, 50, Package)
                paramObjectName = mvarDataAction.GetDataParameter(StringDecoder.Decode("ᒩᓜᒷᓊᓖᓎ"), SqlDbType.NVarChar, 50, Obj)
                objID = mvarDataAction.GetDataParameter(StringDecoder.Decode("ᒩᓕᒸᓋᓓᓎᓌᓝᒲᒭ"), SqlDbType.BigInt)
                objID.Direction = ParameterDirection.Output

                dbParam(0) = paramContext
                dbParam(1) = paramPackageName
                dbParam(2) = paramObjectName
                dbParam(3) = objID
                Try
                    mvarDataAction.ExecuteNonQueryParametrized(dsl, CommandType.StoredProcedure, dbParam)
                Catch Ex As ZalleviaDataException
                    Throw New BelteRiaException(Ex.ErrorNumber, Ex.Severity, String.Format(Constants.GetLocalString(StringDecoder.Decode("ᒼᒺᒵᓈᒮᓁᒬᒮᒹᒽᒲᒸᒷᓈᒶᒮᒼᒼᒪᒰᒮ")), dsl, StringDecoder.Decode("ᒹᓊᓌᓔᓊᓐᓎᒦ") & Package), Ex)
                End Try
                objID = dbParam(3)

                'prevents an invalid ID error when the object does not exist
                If IsDBNull(objID.Value) Then
                    strVersionID = ""
                ElseIf CLng(objID.Value) = -1 Then
                    strVersionID = ""
                Else
                    strVersionID = CStr(objID.Value)
                End If
                ' Only numeric results are cached and an existing key is never overwritten; a
                ' miss, whether -1 or null, is queried again next time.
                If IsNumeric(strVersionID) Then
                    'Add to our cache variable for next time
                    If Not DatabaseContext.ObjectPackageIDs.ContainsKey(PackageAndObject) Then
                        DatabaseContext.ObjectPackageIDs(PackageAndObject) = strVersionID
                    End If
                Else
                    strVersionID = ""
                End If
            End If
            If strVersionID = "" Then
                lID = -1
            Else
                lID = CLng(strVersionID)
            End If
        End If
        Return lID

    End Function

    ''' <summary>
    ''' Creates an object record through the entity returned by ObjectMetadata; any failure,
    ''' including a failed Save, is published and returns False. The download path defaults to the
    ''' literal &lt;PackagePath&gt; text, and on success the new ID is cached under Package.Name so
    ''' later name lookups skip the server.
    ''' </summary>
    Public Function CreateRepositoryObject(ByVal Type As String, ByVal Package As String, _
        ByVal Name As String, ByVal Description As String, ByVal Filename As String, _
        Optional ByVal DownloadPath As String = "<PackagePath>", Optional ByVal ShowErrors As Boolean = True) As Boolean
        Dim lPackageID As Long
        Dim e As MitaNexBase
        Dim strError As String = Nothing
        Try
            e = ObjectMetadata
            If e Is Nothing Then
                Throw New BelteRiaException(String.Format(Constants.GetLocalString(StringDecoder.Decode("ᒰᒮᒽᒮᒷᒽᒲᒽᓂᒸᒫᒳᒮᒬᒽᓈᒮᓁᒬᒮᒹᒽᒲᒸᒷᓈᒶᒮᒼᒼᒪᒰᒮ")), StringDecoder.Decode("ᒖᒚ")))
            End If
            e.Config(DatabaseContext.Credentials, StringDecoder.Decode("ᒸᓋᓓᓎᓌᓝᒻᓎᓙᓘᓜᓒᓝᓘᓛᓢᒸᓋᓓᓎᓌᓝᓜ"))
            e.NewRecord()
            With e
                If mblnAdminVersion Then .SetAddValue(StringDecoder.Decode("ᓈᓡᒫᓢᓙᓊᓜᓜᒬᓕᓊᓜᓜᒾᓙᓍᓊᓝᓎ"), StringDecoder.Decode("ᒚ"))
                .SetValue(StringDecoder.Decode("ᒷᓊᓖᓎ"), Name)
                .SetValue(StringDecoder.Decode("ᒭᓎᓜᓌᓛᓒᓙᓝᓒᓘᓗ"), Description)

                ' GetPackageID returns -1 for an unknown package, and that value is written as is.
                lPackageID = GetPackageID(Package)
                .SetValue(StringDecoder.Decode("ᒸᓋᓓᓎᓌᓝᒹᓊᓌᓔᓊᓐᓎᒲᒭ"), CStr(lPackageID))
                .SetValue(StringDecoder.Decode("ᒸᓋᓓᓎᓌᓝᒽᓢᓙᓎᒲᒭ"), GetObjectTypeID(Type))
                ' The access method ID is resolved by a fixed name through GetAccessMethodID,
                ' which memoizes it.
                .SetValue(StringDecoder.Decode("ᒸᓋᓓᓎᓌᓝᒪᓌᓌᓎᓜᓜᒶᓎᓝᓑᓘᓍᒲᒭ"), GetAccessMethodID(StringDecoder.Decode("ᒭᒫᒫᓕᓘᓋ")))
                .SetValue(StringDecoder.Decode("ᒵᓘᓌᓊᓕᒷᓊᓖᓎ"), Filename)
                .SetValue(StringDecoder.Decode("ᒭᓘᓠᓗᓕᓘᓊᓍᒹᓊᓝᓑ"), DownloadPath)
                If Not .Save(ShowErrors, strError) Then
                    ' The entity's error text, when present, is followed by a separator and then
                    ' the localized message.
                    Throw New BelteRiaException(CStr(IIf(strError = "", "", strError & StringDecoder.Decode("ᑶᑳᑶᑳ"))) _
                        & String.Format(Constants.GetLocalString(StringDecoder.Decode("ᒼᒪᒿᒮᒮᒷᒽᒲᒽᓂᒸᒫᒳᒮᒬᒽᓈᒮᓁᒬᒮᒹᒽᒲᒸᒷᓈᒶᒮᒼᒼᒪᒰᒮ")), StringDecoder.Decode("ᒖᒚ")))
                End If
                'Cache it
                DatabaseContext.ObjectPackageIDs(Package & "." & Name) = .RecordID
                ' Re-reads the new record's metadata with the DSL cache bypassed; the returned row
                ' is not used here.
                GetObjectMetaData(.RecordID, True)
            End With
            Return True
        Catch ex As Exception
            ExceptionManager.Publish(ex)
            Return False
        End Try
    End Function

    Public Function CreateServerObject(ByVal ObjectType As String, ByVal PackageName As String, _
        ByVal ObjectName As String, ByVal Description As String, ByVal Version As String, ByVal FileName As String) As Boolean

        ' Same as CreateRepositoryObject with a fixed token as download path and errors not shown;
        ' the Version argument is not passed on.
        Return CreateRepositoryObject(ObjectType, PackageName, ObjectName, Description, FileName, StringDecoder.Decode("ᒥᒹᓊᓌᓔᓊᓐᓎᒹᓊᓝᓑᒧ"), False)

    End Function

    ''' <summary>
    ''' Throws on a missing entity or a failed delete, so it only ever returns True; the name-to-ID
    ''' cache is left as is, and DeleteObjectByName clears it.
    ''' </summary>
    Public Function DeleteObject(ByVal ObjectID As Long) As Boolean
        Dim oeg As MitaNexBase

        oeg = ObjectMetadata
        If oeg Is Nothing Then
            Throw New BelteRiaException( _
              String.Format(Constants.GetLocalString(StringDecoder.Decode("ᒰᒮᒽᒮᒷᒽᒲᒽᓂᒸᒫᒳᒮᒬᒽᓈᒮᓁᒬᒮᒹᒽᒲᒸᒷᓈᒶᒮᒼᒼᒪᒰᒮ")), CStr(ObjectID)))
        End If
        oeg.Config(DatabaseContext.Credentials, StringDecoder.Decode("ᒸᓋᓓᓎᓌᓝᒻᓎᓙᓘᓜᓒᓝᓘᓛᓢᒸᓋᓓᓎᓌᓝᓜ"))
        oeg.Load(ObjectID)
        If Not oeg.Delete() Then
            Throw New BelteRiaException(String.Format(Constants.GetLocalString(StringDecoder.Decode("ᒭᒮᒵᒮᒽᒮᒮᒷᒽᒲᒽᓂᒸᒫᒳᒮᒬᒽᓈᒮᓁᒬᒮᒹᒽᒲᒸᒷᓈᒶᒮᒼᒼᒪᒰᒮ")), CStr(ObjectID)))
        End If
        Return True

    End Function

    Public Function DeleteObjectByName(ByVal ObjectName As String) As Boolean
        Dim lngID As Long
        Dim tmpPack As String
        Dim tmpObj As String
        Dim blnResult As Boolean

        lngID = GetIDFromPackageAndObject(ObjectName, tmpPack, tmpObj)
        If lngID = -1 Then
            Throw New BelteRiaObjectNotFoundException(ObjectName)
        End If

        blnResult = DeleteObject(lngID)
        If blnResult Then
            ' Clears the cached ID so later lookups of this name go back to the server.
            DatabaseContext.ObjectPackageIDs(ObjectName) = ""
        End If
        Return blnResult
    End Function

    Public Function DeleteServerObject(ByVal ObjectName As String) As Boolean

        Return DeleteObjectByName(ObjectName)

    End Function

    ''' <summary>
    ''' Memoizes the ID in DatabaseContext.AccessMethodIDs under a prefixed key; a null or
    ''' non-numeric output returns -1 and is not cached, so it is queried again on the next call.
    ''' </summary>
    Public Function GetAccessMethodID(ByVal AccessMethod As String) As Long
        Dim dbParam(1) As IDataParameter
        Dim lid As Long = -1
        Dim objAccessMethodID As IDataParameter
        Dim objAccessMethod As IDataParameter
        Dim strAccessMethodID As String = CStr(DatabaseContext.AccessMethodIDs(StringDecoder.Decode("ᓧ") & AccessMethod))

        If strAccessMethodID = "" Then
            Dim dsl As String = DatabaseContext.ConfigPath & StringDecoder.Decode("ᒗᓍᓋᓘᒗᓜᓙᒰᓎᓝᒪᓌᓌᓎᓜᓜᒶᓎᓝᓑᓘᓍᒲᒭ")
            objAccessMethod = mvarDataAction.GetDataParameter(StringDecoder.Decode("ᒩᒷᓊᓖᓎ"), SqlDbType.NVarChar, 50, AccessMethod)
            objAccessMethod.Direction = ParameterDirection.Input
            objAccessMethodID = mvarDataAction.GetDataParameter(StringDecoder.Decode("ᒩᒲᒭ"), SqlDbType.Int)
            objAccessMethodID.Direction = ParameterDirection.Output

            dbParam(0) = objAccessMethod
            dbParam(1) = objAccessMethodID
            Try
                mvarDataAction.ExecuteNonQueryParametrized(dsl, CommandType.StoredProcedure, dbParam)
            Catch Ex As ZalleviaDataException
                Throw New BelteRiaException(Ex.ErrorNumber, Ex.Severity, String.Format(Constants.GetLocalString(StringDecoder.Decode("ᒼᒺᒵᓈᒮᓁᒬᒮᒹᒽᒲᒸᒷᓈᒶᒮᒼᒼᒪᒰᒮ")), dsl, StringDecoder.Decode("ᒪᓌᓌᓎᓜᓜᒉᒶᓎᓝᓑᓘᓍᒦ") & AccessMethod), Ex)
            End Try

            objAccessMethodID = dbParam(1)

            If objAccessMethodID.Value Is DBNull.Value Then
                strAccessMethodID = ""
            Else
                strAccessMethodID = CStr(objAccessMethodID.Value)
            End If
            If IsNumeric(strAccessMethodID) Then
                'Add to our cache variable for next time
                DatabaseContext.AccessMethodIDs(StringDecoder.Decode("ᓧ") & AccessMethod) = strAccessMethodID
            Else
                strAccessMethodID = ""
            End If
        End If
        If strAccessMethodID = "" Then
            lid = -1
        Else
            lid = CLng(strAccessMethodID)
        End If

        Return lid

    End Function

    ''' <summary>
    ''' Throws when the object is unknown or the procedure fails; otherwise sets License, using ""
    ''' when the server sends null, and returns True.
    ''' </summary>
    Public Function GetObjectClassLicense(ByVal ObjectName As String, ByVal ProgID As String, ByRef License As String) As Boolean
        'name must be "Package.Object"
        Dim dbParam(2) As IDataParameter
        Dim lid As Long
        Dim paramObjectID As IDataParameter
        Dim paramLicense As IDataParameter
        Dim paramProgID As IDataParameter
        Dim strPackage As String
        Dim strObject As String

        lid = GetIDFromPackageAndObject(ObjectName, strPackage, strObject)

        If lid = -1 Then
            Throw New BelteRiaObjectNotFoundException(ObjectName)
        End If

        Dim dsl As String = DatabaseContext.ConfigPath & StringDecoder.Decode("ᒗᓍᓋᓘᒗᓜᓙᒸᓋᓓᓎᓌᓝᒻᓎᓙᓘᓜᓒᓝᓘᓛᓢᒬᓕᓊᓜᓜᓈᒰᓎᓝᒵᓒᓌᓎᓗᓜᓎ")
        paramObjectID = mvarDataAction.GetDataParameter(StringDecoder.Decode("ᒩᒸᓋᓓᓎᓌᓝᒲᒭ"), SqlDbType.Int, lid)
        paramProgID = mvarDataAction.GetDataParameter(StringDecoder.Decode("ᒩᒹᓛᓘᓐᒲᒭ"), SqlDbType.NVarChar, 50, ProgID)
        ' Output parameter sized for 255 characters.
        paramLicense = mvarDataAction.GetDataParameter(StringDecoder.Decode("ᒩᒵᓒᓌᓎᓗᓜᓎ"), SqlDbType.NVarChar, 255, Nothing)
        paramLicense.Direction = ParameterDirection.Output

        dbParam(0) = paramObjectID
        dbParam(1) = paramProgID
        dbParam(2) = paramLicense
        Try
            mvarDataAction.ExecuteNonQueryParametrized(dsl, CommandType.StoredProcedure, dbParam)
        Catch Ex As ZalleviaDataException
            Throw New BelteRiaException(Ex.ErrorNumber, Ex.Severity, String.Format(Constants.GetLocalString(StringDecoder.Decode("ᒼᒺᒵᓈᒮᓁᒬᒮᒹᒽᒲᒸᒷᓈᒶᒮᒼᒼᒪᒰᒮ")), dsl, StringDecoder.Decode("ᒹᓛᓘᓐᒲᒭᒦ") & ProgID), Ex)
        End Try

        paramLicense = dbParam(2)
        If IsDBNull(paramLicense.Value) Then
            License = ""
        Else
            License = CStr(paramLicense.Value)
        End If
        Return True
    End Function

    ''' <summary>
    ''' -1 and "" are passed on as the context and type filter for the dialog to interpret.
    ''' </summary>
    Public Function DisplayObjectSelectionDialog(ByRef PackageAndObject As String) As Boolean
        Return DisplayObjectSelectionDialog(PackageAndObject, -1, "")
    End Function

    Public Function DisplayObjectSelectionDialog(ByRef PackageAndObject As String, ByVal ObjectContextID As Long) As Boolean
        Return DisplayObjectSelectionDialog(PackageAndObject, ObjectContextID, "")
    End Function

    ''' <summary>
    ''' Preloads the dialog with the context, type filter and current selection; PackageAndObject is
    ''' overwritten only on OK, and the dialog is disposed whichever way it closes.
    ''' </summary>
    Public Function DisplayObjectSelectionDialog(ByRef PackageAndObject As String, ByVal ObjectContextID As Long, ByVal ObjectType As String) As Boolean

        Dim Dlg As ObjectFileBrowser
        Dlg = New ObjectFileBrowser(DatabaseContext.Credentials, Me)
        Dlg.LoadFolderName(ObjectContextID)
        Dlg.SetObjectType(ObjectType)
        Dlg.ApplySelection(PackageAndObject)
        Try
            If Dlg.ShowDialog = System.Windows.Forms.DialogResult.OK Then
                PackageAndObject = Dlg.GetSelectedPath
                Return True
            Else
                Return False
            End If
        Finally
            Dlg.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Same memoized lookup as GetAccessMethodID, against the object type procedure and
    ''' DatabaseContext.ObjectTypeIDs.
    ''' </summary>
    Public Function GetObjectTypeID(ByVal Type As String) As Long
        Dim dbParam(1) As IDataParameter
        Dim LID As Long = -1
        Dim objTypeId As IDataParameter
        Dim objTypeName As IDataParameter
        Dim dsl As String
        Dim strTypeID As String = CStr(DatabaseContext.ObjectTypeIDs(StringDecoder.Decode("ᓧ") & Type))

        If strTypeID = "" Then

            dsl = DatabaseContext.ConfigPath & StringDecoder.Decode("ᒗᓍᓋᓘᒗᓜᓙᒰᓎᓝᒸᓋᓓᓎᓌᓝᒽᓢᓙᓎᒲᒭᒫᓢᒷᓊᓖᓎ")

            objTypeName = mvarDataAction.GetDataParameter(StringDecoder.Decode("ᒩᒷᓊᓖᓎ"), SqlDbType.NVarChar, 50, Type)
            objTypeId = mvarDataAction.GetDataParameter(StringDecoder.Decode("ᒩᒲᒭ"), SqlDbType.Int)

            objTypeId.Direction = ParameterDirection.Output

            dbParam(0) = objTypeName
            dbParam(1) = objTypeId

            Try
                mvarDataAction.ExecuteNonQueryParametrized(dsl, CommandType.StoredProcedure, dbParam)
            Catch Ex As ZalleviaDataException
                Throw New BelteRiaException(Ex.ErrorNumber, Ex.Severity, String.Format(Constants.GetLocalString(StringDecoder.Decode("ᒼᒺᒵᓈᒮᓁᒬᒮᒹᒽᒲᒸᒷᓈᒶᒮᒼᒼᒪᒰᒮ")), dsl, StringDecoder.Decode("ᒽᓢᓙᓎᒦ") & Type), Ex)
            End Try

            objTypeId = dbParam(1)

            If IsDBNull(objTypeId.Value) Then
                strTypeID = ""
            Else
                strTypeID = CStr(objTypeId.Value)
            End If

            If IsNumeric(strTypeID) Then
                DatabaseContext.ObjectTypeIDs(StringDecoder.Decode("ᓧ") & Type) = strTypeID
            Else
                strTypeID = ""
            End If
        End If

        If strTypeID = "" Then
            LID = -1
        Else
            LID = CLng(strTypeID)
        End If

        Return LID

    End Function

    ''' <summary>
    ''' Caches by a key built from the current ObjectContextID and the package name, so the same
    ''' name is resolved separately for each context.
    ''' </summary>
    Public Function GetPackageID(ByVal Package As String) As Long
        Dim dbParam(3) As IDataParameter
        Dim lID As Long = -1

        If DatabaseContext.PackageIDs.ContainsKey(StringDecoder.Decode("ᒬ") & CStr(ObjectContextID) & StringDecoder.Decode("ᒹ") & Package) Then
            lID = CLng(DatabaseContext.PackageIDs(StringDecoder.Decode("ᒬ") & CStr(ObjectContextID) & StringDecoder.Decode("ᒹ") & Package))
        End If

        If lID = -1 Then
            Dim tmpParam As IDataParameter
            Dim objPackageID As IDataParameter
            Dim objContext As IDataParameter
            Dim objPackageName As IDataParameter
            Dim dsl As String = DatabaseContext.ConfigPath & StringDecoder.Decode("ᒗᓍᓋᓘᒗᓜᓙᒰᓎᓝᒸᓋᓓᓎᓌᓝᒹᓊᓌᓔᓊᓐᓎᒲᒭᒫᓢᒷᓊᓖᓎ")
            objContext = mvarDataAction.GetDataParameter(StringDecoder.Decode("ᒩᒸᓋᓓᓎᓌᓝᒬᓘᓗᓝᓎᓡᓝᒲᒭ"), SqlDbType.Int)
            objContext.Direction = ParameterDirection.Input
            objContext.Value = ObjectContextID
            objPackageName = mvarDataAction.GetDataParameter(StringDecoder.Decode("ᒩᒷᓊᓖᓎ"), SqlDbType.NVarChar, 50, Package)
            objPackageID = mvarDataAction.GetDataParameter(StringDecoder.Decode("ᒩᒹᓊᓌᓔᓊᓐᓎᒲᒭ"), SqlDbType.Int)
            objPackageID.Direction = ParameterDirection.Output
            ' A Bit output parameter is included in the call; its value is read back below but
            ' does not affect the result.
            tmpParam = mvarDataAction.GetDataParameter(StringDecoder.Decode("ᒩᒪᓕᓠᓊᓢᓜᒬᓑᓎᓌᓔ"), SqlDbType.Bit)
            tmpParam.Direction = ParameterDirection.Output

            dbParam(0) = objContext
            dbParam(1) = objPackageName
            dbParam(2) = objPackageID
            dbParam(3) = tmpParam

            Try
                mvarDataAction.ExecuteNonQueryParametrized(dsl, CommandType.StoredProcedure, dbParam)
            Catch Ex As ZalleviaDataException
                Throw New BelteRiaException(Ex.ErrorNumber, Ex.Severity, String.Format(Constants.GetLocalString(StringDecoder.Decode("ᒼᒺᒵᓈᒮᓁᒬᒮᒹᒽᒲᒸᒷᓈᒶᒮᒼᒼᒪᒰᒮ")), dsl, StringDecoder.Decode("ᒹᓊᓌᓔᓊᓐᓎᒦ") & Package), Ex)
            End Try

            objPackageID = dbParam(2)
            tmpParam = dbParam(3)
            ' IsNumeric rejects DBNull, so an unknown package gives -1 and leaves the cache
            ' untouched.
            If IsNumeric(objPackageID.Value) Then

                lID = CLng(objPackageID.Value)

                DatabaseContext.PackageIDs(StringDecoder.Decode("ᒬ") & CStr(ObjectContextID) & StringDecoder.Decode("ᒹ") & Package) = lID
            Else
                lID = -1
            End If
        End If

        Return lID

    End Function
    ''' <summary>
    ''' Returns UBound, which equals the row count because ForceRefresh allocates one spare slot.
    ''' Example: 3 rows give mObjects(0 To 3) and a count of 3; no rows give mObjects(0) and 0.
    ''' </summary>
    Public Function ObjectCount() As Integer

        If mData Is Nothing Then
            ForceRefresh()
        End If
        Return UBound(mObjects)
    End Function

    Public Function ObjectExists(ByVal Name As String) As Boolean
        'name must be "Package.Object"

        ObjectExists = (GetObjectID(Name) <> -1)

    End Function

    ''' <summary>
    ''' The call that triggers the load returns Nothing; after that, indexes 0 to ObjectCount - 1
    ''' hold rows, index ObjectCount holds Nothing, and any other index returns Nothing.
    ''' </summary>
    Public Function Objects(ByVal i As Integer) As ObjectInfo
        If mData Is Nothing Then
            ForceRefresh()
        ElseIf i >= 0 And i <= UBound(mObjects) Then
            Objects = mObjects(i)
        End If
    End Function

    ''' <summary>
    ''' Returns whether the local copy/cache of the given object is up to date
    ''' </summary>
    ''' <param name="ObjectName">Fully qualified object name (Package.Object)</param>
    ''' <returns>true if the object is up to date, false otherwise</returns>
    ''' <remarks></remarks>
    Public Function ObjectUpToDate(ByVal ObjectName As String) As Boolean
        ' True only for 0, that is Yes or UpToDate; unknown names throw.
        Return (ObjectUpToDateWithResult(ObjectName) = ObjectUpToDateResult.Yes)
    End Function

    ''' <summary>
    ''' Returns whether the local copy/cache of the given object is up to date
    ''' </summary>
    ''' <param name="ObjectName">Fully qualified object name (Package.Object)</param>
    ''' <returns>Yes if the object is up to date, otherwise the reason it is not</returns>
    Public Function ObjectUpToDateWithResult(ByVal ObjectName As String) As ObjectUpToDateResult
        Dim objMetadata As ObjectRepositoryMetaDataEntry
        Dim ID As Long
        Dim objPkg As String = Nothing
        Dim objObj As String = Nothing
        ID = GetIDFromPackageAndObject(ObjectName, objPkg, objObj)
        If ID = -1 Then
            Throw New BelteRiaObjectNotFoundException(ObjectName)
        End If
        ' An ID that resolves but has no cache entry reports NoCacheProblem rather than throwing.
        objMetadata = ObjectRepositoryMetaDataCache.Instance(mvarDataAction).GetObjectEntry(ID)
        If objMetadata Is Nothing Then
            Return ObjectUpToDateResult.NoCacheProblem
        Else
            Return IsObjectUpToDate(objMetadata)
        End If
    End Function

    ''' <summary>
    ''' Returns true if the given package is up-to-date
    ''' </summary>
    ''' <param name="PackageName">The package to check</param>
    ''' <remarks></remarks>
    Public Function PackageUpToDate(ByVal PackageName As String) As Boolean
        ' Unknown packages report False; known ones compare the server's version count with the
        ' one written locally after the last checked retrieval.
        Dim lPackageID As Long

        lPackageID = GetPackageID(PackageName)
        If lPackageID = -1 Then
            Return False
        Else
            Return CheckPackageInCacheCount(lPackageID)
        End If
    End Function

    ''' <summary>
    ''' Always returns True; load failures surface as BelteRiaException.
    ''' </summary>
    Public Function Refresh() As Boolean

        ForceRefresh()

        Refresh = True

    End Function

    Public Function Refresh(ByVal Package As String) As Boolean

        ForceRefresh(Package)

        Refresh = True

    End Function

    ''' <summary>
    ''' Both overloads forward only ID and File, so ShowStatus and the access method do not change
    ''' the outcome.
    ''' </summary>
    Public Function StoreObject(ByVal ID As Long, ByVal File As String, ByVal ShowStatus As Boolean) As Boolean

        StoreObject = StoreObjectFile(ID, File)

    End Function

    Public Function StoreObject(ByVal ID As Long, ByVal File As String, ByVal ShowStatus As Boolean, ByVal sAccessMethod As String) As Boolean

        StoreObject = StoreObjectFile(ID, File)

    End Function

    ''' <summary>
    ''' Throws when the name is unknown; otherwise defers to StoreObjectFile, which may also throw.
    ''' </summary>
    Public Function StoreObjectByName(ByVal Name As String, ByVal File As String) As Boolean
        Dim ID As Long
        Dim strPackageName As String
        Dim strObjectName As String

        ID = GetIDFromPackageAndObject(Name, strPackageName, strObjectName)

        If ID = -1 Then
            Throw New BelteRiaObjectNotFoundException(Name)
        End If
        Return StoreObjectFile(ID, File)

    End Function

    ''' <summary>
    ''' Memoizes the process name in DatabaseContext.PackageProcesses; an empty result is not cached
    ''' and is queried again on every call.
    ''' </summary>
    Public Function GetPackageProcess(ByVal PackageID As Long) As String
        Dim dbParam(1) As IDataParameter
        Dim strSP As String = ""

        If DatabaseContext.PackageProcesses.ContainsKey(StringDecoder.Decode("ᒹ") & CStr(PackageID)) Then
            strSP = CStr(DatabaseContext.PackageProcesses(StringDecoder.Decode("ᒹ") & CStr(PackageID)))
        End If
        If strSP = "" Then
            Dim objPackageID As IDataParameter
            Dim objParam As IDataParameter
            Dim dsl As String = DatabaseContext.ConfigPath & StringDecoder.Decode("ᒗᓍᓋᓘᒗᓜᓙᒰᓎᓝᒸᓋᓓᓎᓌᓝᒹᓊᓌᓔᓊᓐᓎᒹᓛᓘᓌᓎᓜᓜᒫᓢᒲᒭ")

            ' set up in/out parameter definitions
            objParam = mvarDataAction.GetDataParameter(StringDecoder.Decode("ᒩᒹᓊᓌᓔᓊᓐᓎᒹᓛᓘᓌᓎᓜᓜ"), SqlDbType.NVarChar, 50, Nothing)
            objParam.Direction = ParameterDirection.Output
            objPackageID = mvarDataAction.GetDataParameter(StringDecoder.Decode("ᒩᒹᓊᓌᓔᓊᓐᓎᒲᒭ"), SqlDbType.Int, PackageID)

            dbParam(0) = objPackageID
            dbParam(1) = objParam

            Try
                mvarDataAction.ExecuteNonQueryParametrized(dsl, CommandType.StoredProcedure, dbParam)
            Catch Ex As ZalleviaDataException
                Throw New BelteRiaException(Ex.ErrorNumber, Ex.Severity, String.Format(Constants.GetLocalString(StringDecoder.Decode("ᒼᒺᒵᓈᒮᓁᒬᒮᒹᒽᒲᒸᒷᓈᒶᒮᒼᒼᒪᒰᒮ")), dsl, StringDecoder.Decode("ᒹᓊᓌᓔᓊᓐᓎᒦ") & CStr(PackageID)), Ex)
            End Try

            objPackageID = dbParam(0)
            objParam = dbParam(1)

            If CStr(objParam.Value) <> "" Then
                strSP = CStr(objParam.Value)
                DatabaseContext.PackageProcesses(StringDecoder.Decode("ᒹ") & CStr(PackageID)) = strSP
            Else
                strSP = ""
            End If
        End If
        Return strSP

    End Function

#Region "    Private Method    "

    ''' <summary>
    ''' bForce selects BypassCache so the caller sees the current server row; returns the first row,
    ''' or Nothing when no rows come back.
    ''' </summary>
    Private Function GetObjectMetaData(ByVal lObjectID As Long, ByVal bForce As Boolean) As DataRow
        Dim eCacheSetting As IZalleviaDataAction.DSLCacheSetting

        If bForce Then
            eCacheSetting = IZalleviaDataAction.DSLCacheSetting.BypassCache
        Else
            eCacheSetting = IZalleviaDataAction.DSLCacheSetting.UseCache
        End If

        Dim tblMetadata As DataTable
        Dim strSQL As String = DatabaseContext.ConfigPath & StringDecoder.Decode("ᒗᓍᓋᓘᒗᓜᓙᒰᓎᓝᒸᓋᓓᓎᓌᓝᒻᓎᓙᓘᓜᓒᓝᓘᓛᓢᒸᓋᓓᓎᓌᓝᓈᒷᓘᒫᒵᒸᒫᒉᒩᒲᒭᒦ") & lObjectID.ToString()
        Try
            tblMetadata = mvarDataAction.GetDataTable(strSQL, eCacheSetting)
        Catch ex As ZalleviaDataException
            Throw New BelteRiaException(ex.ErrorNumber, ex.Severity, String.Format(Constants.GetLocalString(StringDecoder.Decode("ᒼᒺᒵᓈᒮᓁᒬᒮᒹᒽᒲᒸᒷᓈᒶᒮᒼᒼᒪᒰᒮ")), strSQL, StringDecoder.Decode("ᒸᓋᓓᓎᓌᓝᒲᒭᒦ") & CStr(lObjectID)), ex)
        End Try
        If (tblMetadata IsNot Nothing) AndAlso (tblMetadata.Rows.Count > 0) Then
            Return tblMetadata.Rows(0)
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Makes sure the objects entity is available locally and returns a new instance of it.
    ''' </summary>
    Private ReadOnly Property ObjectMetadata() As MitaNexBase
        Get
            ' A retrieval failure, not-found included, is only published; the instance is still
            ' created from the fixed type and assembly names.
            Try
                RetrieveObjectByName(StringDecoder.Decode("ᒭᓊᓝᓊᒶᓘᓍᓞᓕᓎᓜᒗᒪᓙᓝᓒᓏᓢᒸᓋᓓᓎᓌᓝᒻᓎᓙᓘᓜᓒᓝᓘᓛᓢᒸᓋᓓᓎᓌᓝᓜᒮᓗᓝᓒᓝᓢ"))
            Catch ex As Exception
                ExceptionManager.Publish(ex)
            End Try

            Return CType(Zallevia.Framework.Application.InstanceCreator.CreateInstance(StringDecoder.Decode("ᒪᓙᓝᓒᓏᓢᒸᓋᓓᓎᓌᓝᒻᓎᓙᓘᓜᓒᓝᓘᓛᓢᒸᓋᓓᓎᓌᓝᓜᒮᓗᓝᓒᓝᓢ"), StringDecoder.Decode("ᒪᓙᓝᓒᓏᓢᒗᒯᓛᓊᓖᓎᓠᓘᓛᓔᒗᒫᓞᓜᓒᓗᓎᓜᓜᒵᓘᓐᓒᓌᒗᒸᓋᓓᓎᓌᓝᒻᓎᓙᓘᓜᓒᓝᓘᓛᓢᒸᓋᓓᓎᓌᓝᓜᒮᓗᓝᓒᓝᓢ")), MitaNexBase)

        End Get
    End Property

    ''' <summary>
    ''' Saves File as the object's LocalName through the entity. Any exception there, including a
    ''' failed Save, falls back to FileBlobStore.StoreBlob, and the original exception is rethrown
    ''' only when that also returns False.
    ''' </summary>
    Private Function StoreObjectFile(ByVal ID As Long, ByVal File As String) As Boolean
        Dim strError As String = Nothing
        Try
            Dim oeg As MitaNexBase = ObjectMetadata
            oeg.Config(DatabaseContext.Credentials, StringDecoder.Decode("ᒸᓋᓓᓎᓌᓝᒻᓎᓙᓘᓜᓒᓝᓘᓛᓢᒸᓋᓓᓎᓌᓝᓜ"))
            oeg.Load(ID)
            If mblnAdminVersion Then
                oeg.SetAddValue(StringDecoder.Decode("ᓈᓡᒫᓢᓙᓊᓜᓜᒬᓕᓊᓜᓜᒾᓙᓍᓊᓝᓎ"), StringDecoder.Decode("ᒚ"))
            End If
            oeg.SetValue(StringDecoder.Decode("ᒵᓘᓌᓊᓕᒷᓊᓖᓎ"), File)
            If Not oeg.Save(False, strError) Then
                Throw New BelteRiaException(IIf(strError = "", "", strError & StringDecoder.Decode("ᑶᑳᑶᑳ")).ToString() _
                    & String.Format(Constants.GetLocalString(StringDecoder.Decode("ᒼᒪᒿᒮᒮᒷᒽᒲᒽᓂᒸᒫᒳᒮᒬᒽᓈᒮᓁᒬᒮᒹᒽᒲᒸᒷᓈᒶᒮᒼᒼᒪᒰᒮ")), CStr(ID)))
            End If
            Return True
        Catch ex As Exception
            If FileBlobStore.StoreBlob(ID, File, False) Then
                Return True
            End If
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Does nothing when TargetDirectory is empty and the local package version already matches the
    ''' server. Otherwise it lists the package's objects, retrieves each, raises progress, and
    ''' records the package version only when AlwaysCheckForUpdates is set and every retrieval
    ''' returned a path. It returns True in every case that does not throw.
    ''' </summary>
    Private Function RetrievePackageInternal(ByVal PackageID As Long, ByVal TargetDirectory As String, ByVal AlwaysCheckForUpdates As Boolean) As Boolean
        Dim l As Integer, i As Integer, lCount As Integer
        Dim blnFirst As Boolean, blnSuccess As Boolean
        Dim dbParam(0) As IDataParameter

        blnSuccess = True
        ' Or evaluates both sides, so CheckPackageInCacheCount queries the server even when a
        ' target directory already decides the outcome.
        If Not (TargetDirectory = "") Or Not CheckPackageInCacheCount(PackageID) Then
            Dim objPackageID As IDataParameter
            Dim strSP As String = DatabaseContext.ConfigPath & StringDecoder.Decode("ᒗᓍᓋᓘᒗᓜᓙᒰᓎᓝᒸᓋᓓᓎᓌᓝᓜᓈᒷᓘᒫᒵᒸᒫᓈᒫᓢᒹᓊᓌᓔᓊᓐᓎ")
            objPackageID = mvarDataAction.GetDataParameter(StringDecoder.Decode("ᒩᒹᓊᓌᓔᓊᓐᓎᒲᒭ"), SqlDbType.Int, PackageID)
            dbParam(0) = objPackageID
            Dim dtObjects As DataTable
            Dim bPercent As Byte, bLastPercent As Byte

            Try
                dtObjects = mvarDataAction.GetDataTableParametrized(strSP, CommandType.StoredProcedure, dbParam)
            Catch Ex As ZalleviaDataException
                Throw New BelteRiaException(Ex.ErrorNumber, Ex.Severity, String.Format(Constants.GetLocalString(StringDecoder.Decode("ᒼᒺᒵᓈᒮᓁᒬᒮᒹᒽᒲᒸᒷᓈᒶᒮᒼᒼᒪᒰᒮ")), strSP, StringDecoder.Decode("ᒹᓊᓌᓔᓊᓐᓎᒲᒭᒦ") & CStr(PackageID)), Ex)
            End Try

            blnFirst = True
            bLastPercent = 0
            bPercent = 0
            Try
                For Each dr As DataRow In dtObjects.Rows
                    If blnFirst Then
                        ' The first row also carries the package's version count and size; the
                        ' size is the divisor for the percentage.
                        lCount = CInt(dr(StringDecoder.Decode("ᒹᓊᓌᓔᓊᓐᓎᒲᓗᓝᓎᓛᓗᓊᓕᒿᓎᓛᓜᓒᓘᓗ")))
                        i = CInt(dr(StringDecoder.Decode("ᒹᓊᓌᓔᓊᓐᓎᒼᓒᓣᓎ")))
                        blnFirst = False
                    End If
                    RaiseEvent RetrievingObjectFromPackage(PackageID, CLng(dr(StringDecoder.Decode("ᒲᒭ"))), dr(StringDecoder.Decode("ᒷᓊᓖᓎ")).ToString())

                    If TargetDirectory = "" Then
                        ' And evaluates both sides, so every object is retrieved even after one
                        ' failed; a single empty result keeps blnSuccess False for the rest of the
                        ' loop.
                        blnSuccess = blnSuccess And Not (RetrieveObjectToLocalPath(CLng(dr(StringDecoder.Decode("ᒲᒭ"))), AlwaysCheckForUpdates, dr, "", mvarDataAction.UserCredentials.AllowGUI) = "")
                    Else
                        ' Each object is read into TargetDirectory plus its trimmed LocalName,
                        ' though the path returned is still the repository one.
                        blnSuccess = blnSuccess And Not (RetrieveObjectToLocalPath(CLng(dr(StringDecoder.Decode("ᒲᒭ"))), AlwaysCheckForUpdates, dr, TargetDirectory & "\" & Trim(CStr(dr(StringDecoder.Decode("ᒵᓘᓌᓊᓕᒷᓊᓖᓎ")))), mvarDataAction.UserCredentials.AllowGUI) = "")
                    End If
                    l = l + 1
                    ' Integer division: with a size of 8, objects 1, 2 and 3 give 12, 25 and 37; a
                    ' size of 0 leaves the percentage at 0 and no progress event is raised.
                    If i > 0 Then bPercent = CByte((100 * l) \ i)
                    If bPercent <> bLastPercent Then
                        RaiseEvent RetrievePackageProgress(PackageID, bPercent)
                        bLastPercent = bPercent
                    End If
                Next dr
            Catch ex As Exception
                ' let the user know we had an error, but keep going
                ExceptionManager.Publish(ex)
            Finally
                ' The table is disposed even when the loop throws.
                If dtObjects IsNot Nothing Then
                    dtObjects.Dispose()
                End If
            End Try

            ' Only a successful checked retrieval is recorded, so a later RetrievePackage call can
            ' skip the package through CheckPackageInCacheCount.
            If Not (PackageID = -1) And AlwaysCheckForUpdates And blnSuccess Then
                WritePackageVersionToLocalCache(PackageID, lCount)
            End If
        End If

        Return True

    End Function

    ''' <summary>
    ''' Same loop as RetrievePackageInternal without the cache-count gate or a target folder; every
    ''' object is retrieved with update checks and registration, and AlwaysCheckForUpdates only
    ''' decides whether the version is recorded.
    ''' </summary>
    Private Function RetrievePackageInternalToLocalPath(ByVal PackageID As Long, ByVal AlwaysCheckForUpdates As Boolean) As Boolean
        Dim l As Integer, i As Integer, lCount As Integer
        Dim blnFirst As Boolean, blnSuccess As Boolean
        Dim bPercent As Byte, bLastPercent As Byte
        Dim dbParam(0) As IDataParameter

        blnSuccess = True
        Dim objPackageID As IDataParameter
        Dim strSP As String = DatabaseContext.ConfigPath & StringDecoder.Decode("ᒗᓍᓋᓘᒗᓜᓙᒰᓎᓝᒸᓋᓓᓎᓌᓝᓜᓈᒷᓘᒫᒵᒸᒫᓈᒫᓢᒹᓊᓌᓔᓊᓐᓎ")
        objPackageID = mvarDataAction.GetDataParameter(StringDecoder.Decode("ᒩᒹᓊᓌᓔᓊᓐᓎᒲᒭ"), SqlDbType.Int, PackageID)
        dbParam(0) = objPackageID
        Dim dtObjects As DataTable
        Try
            dtObjects = mvarDataAction.GetDataTableParametrized(strSP, CommandType.StoredProcedure, dbParam)
        Catch Ex As ZalleviaDataException
            Throw New BelteRiaException(Ex.ErrorNumber, Ex.Severity, String.Format(Constants.GetLocalString(StringDecoder.Decode("ᒼᒺᒵᓈᒮᓁᒬᒮᒹᒽᒲᒸᒷᓈᒶᒮᒼᒼᒪᒰᒮ")), strSP, StringDecoder.Decode("ᒹᓊᓌᓔᓊᓐᓎᒲᒭᒦ") & CStr(PackageID)), Ex)
        End Try
        blnFirst = True
        bLastPercent = 0
        bPercent = 0
        Try
            For Each dr As DataRow In dtObjects.Rows
                If blnFirst Then
                    lCount = CInt(dr(StringDecoder.Decode("ᒹᓊᓌᓔᓊᓐᓎᒲᓗᓝᓎᓛᓗᓊᓕᒿᓎᓛᓜᓒᓘᓗ")))
                    i = CInt(dr(StringDecoder.Decode("ᒹᓊᓌᓔᓊᓐᓎᒼᓒᓣᓎ")))
                    blnFirst = False
                End If
                RaiseEvent RetrievingObjectFromPackage(PackageID, CLng(dr(StringDecoder.Decode("ᒲᒭ"))), dr(StringDecoder.Decode("ᒷᓊᓖᓎ")).ToString())

                ' Passes True and no row whatever the AlwaysCheckForUpdates argument is.
                blnSuccess = blnSuccess And Not (RetrieveObjectToLocalPath(CLng(dr(StringDecoder.Decode("ᒲᒭ"))), True, Nothing, "", mvarDataAction.UserCredentials.AllowGUI) = "")
                l = l + 1
                If i > 0 Then bPercent = CByte((100 * l) \ i)
                If bPercent <> bLastPercent Then
                    RaiseEvent RetrievePackageProgress(PackageID, bPercent)
                    bLastPercent = bPercent
                End If
            Next dr
        Catch ex As Exception
            ' let the user know we had an error, but keep going
            ExceptionManager.Publish(ex)
        Finally
            If dtObjects IsNot Nothing Then
                dtObjects.Dispose()
            End If
        End Try
        If Not (PackageID = -1) And AlwaysCheckForUpdates And blnSuccess Then
            WritePackageVersionToLocalCache(PackageID, lCount)
        End If

        Return True
    End Function

    ''' <summary>
    ''' Action 3 of CommitChangesToCache records the package ID and its version count for the
    ''' current user; the ByRef parameters are only converted to text, never modified.
    ''' </summary>
    Private Sub WritePackageVersionToLocalCache(ByRef PackageID As Long, ByRef PackageCount As Integer)
        Dim iReturnValue As Integer
        Dim strErrorInfo As String = Nothing
        Dim Param1 As String = ""
        Dim Param2 As String = ""
        Dim Param3 As String = ""
        Dim Param5 As String = CStr(PackageID)
        Dim Param6 As String = CStr(PackageCount)
        Dim lngUserID As Long = UserID
        Dim param7 As String = ""
        Dim iExAction As Short = DatabaseContext.CommitChangesToCache(3, strErrorInfo, Param1, Param2, Param3, Param5, Param6, lngUserID, param7)
        ' A changed user ID from the commit goes through the setter and refreshes the context.
        UserID = lngUserID

        iReturnValue = iExAction
        If Not ServiceHelper.ControlService(StringDecoder.Decode("ᒪᓙᓝᓒᓏᓢᒸᓋᓓᓎᓌᓝᒻᓎᓙᓘᓜᓒᓝᓘᓛᓢᒼᓎᓛᓟᓒᓌᓎ"), iReturnValue, True, strErrorInfo) Then
            Throw New BelteRiaException(Constants.GetLocalString(StringDecoder.Decode("ᒸᒫᒳᒮᒬᒽᒻᒮᒹᒸᒼᒲᒽᒸᒻᓂᒼᒮᒻᒿᒲᒬᒮᓈᒮᓁᒬᒮᒹᒽᒲᒸᒷᓈᒶᒮᒼᒼᒪᒰᒮ")))
        End If

    End Sub

    ''' <summary>
    ''' Compares the server's version count for the package with the number stored locally; a null
    ''' from the server gives False, so the package is treated as needing retrieval.
    ''' </summary>
    Private Function CheckPackageInCacheCount(ByRef PackageID As Long) As Boolean
        Dim dbParam(1) As IDataParameter
        Dim bResult As Boolean
        Dim objPackageID As IDataParameter
        Dim objPackageCount As IDataParameter

        Dim strSP As String = DatabaseContext.ConfigPath & StringDecoder.Decode("ᒗᓍᓋᓘᒗᓜᓙᒰᓎᓝᒸᓋᓓᓎᓌᓝᒹᓊᓌᓔᓊᓐᓎᒲᓗᓝᓎᓛᓗᓊᓕᒿᓎᓛᓜᓒᓘᓗ")
        objPackageID = mvarDataAction.GetDataParameter(StringDecoder.Decode("ᒩᒹᓊᓌᓔᓊᓐᓎᒲᒭ"), SqlDbType.Int, PackageID)
        objPackageCount = mvarDataAction.GetDataParameter(StringDecoder.Decode("ᒩᒲᓗᓝᓎᓛᓗᓊᓕᒿᓎᓛᓜᓒᓘᓗ"), SqlDbType.Int)
        objPackageCount.Direction = ParameterDirection.Output

        dbParam(0) = objPackageID
        dbParam(1) = objPackageCount

        Try
            mvarDataAction.ExecuteNonQueryParametrized(strSP, CommandType.StoredProcedure, dbParam)
        Catch Ex As ZalleviaDataException
            Throw New BelteRiaException(Ex.ErrorNumber, Ex.Severity, String.Format(Constants.GetLocalString(StringDecoder.Decode("ᒼᒺᒵᓈᒮᓁᒬᒮᒹᒽᒲᒸᒷᓈᒶᒮᒼᒼᒪᒰᒮ")), strSP, StringDecoder.Decode("ᒹᓊᓌᓔᓊᓐᓎᒲᒭᒦ") & CStr(PackageID)), Ex)
        End Try

        objPackageCount = dbParam(1)
        If objPackageCount.Value Is DBNull.Value Then
            'then it failed, so just return false
            bResult = False
        Else
            bResult = (GetLocalPackageVersion(PackageID) = CInt(objPackageCount.Value))
        End If
        Return bResult

    End Function

    ''' <summary>
    ''' Reloads the full object list into mObjects, replacing any earlier list; each entry keeps the
    ''' trimmed name, type, package and version plus the numeric ID.
    ''' </summary>
    Private Sub ForceRefresh()
        If mData IsNot Nothing Then
            mData = Nothing
        End If

        Dim i As Integer
        Try
            mData = mvarDataAction.GetDataSetParametrized(mConfigPath & StringDecoder.Decode("ᒗᓍᓋᓘᒗᓜᓙᒰᓎᓝᒸᓋᓓᓎᓌᓝᒻᓎᓙᓘᓜᓒᓝᓘᓛᓢᒸᓋᓓᓎᓌᓝᓜᒪᓕᓕ"), CommandType.StoredProcedure, Nothing)
        Catch ex As ZalleviaDataException
            Throw New BelteRiaException(ex.ErrorNumber, ex.Severity, String.Format(Constants.GetLocalString(StringDecoder.Decode("ᒼᒺᒵᓈᒮᓁᒬᒮᒹᒽᒲᒸᒷᓈᒶᒮᒼᒼᒪᒰᒮ")), StringDecoder.Decode("ᒾᓜᓎᓛᒉᒲᒭᒦ") & CStr(UserID)), ex)
        End Try

        If mData Is Nothing Then
            ' A Nothing data set becomes an exception, so a normal return always leaves mData
            ' loaded.
            Throw New BelteRiaException(String.Format(Constants.GetLocalString(StringDecoder.Decode("ᒼᒺᒵᓈᒮᓁᒬᒮᒹᒽᒲᒸᒷᓈᒶᒮᒼᒼᒪᒰᒮ")), StringDecoder.Decode("ᓜᓙᒰᓎᓝᒸᓋᓓᓎᓌᓝᒻᓎᓙᓘᓜᓒᓝᓘᓛᓢᒸᓋᓓᓎᓌᓝᓜᒪᓕᓕ"), ""))
        End If

        If mData.Tables(0).Rows.Count <> 0 Then
            ' ReDim with the row count gives Rows.Count + 1 slots, which ObjectCount relies on to
            ' return UBound as the count.
            ReDim mObjects(mData.Tables(0).Rows.Count)

            For Each row As DataRow In mData.Tables(0).Rows
                mObjects(i) = New ObjectInfo
                mObjects(i).Name = Trim(CStr(row(StringDecoder.Decode("ᒷᓊᓖᓎ"))) & "")
                mObjects(i).ObjectType = Trim(CStr(row(StringDecoder.Decode("ᒽᓢᓙᓎᒷᓊᓖᓎ"))) & "")
                mObjects(i).PackageName = Trim(CStr(row(StringDecoder.Decode("ᒹᓊᓌᓔᓊᓐᓎᒷᓊᓖᓎ"))) & "")
                mObjects(i).Version = Trim(CStr(row(StringDecoder.Decode("ᒿᓎᓛᓜᓒᓘᓗ"))) & "")
                mObjects(i).ID = CLng(row(StringDecoder.Decode("ᒲᒭ")))
                i = i + 1
            Next row
        Else
            ' An empty result still leaves one Nothing slot, so UBound returns 0.
            ReDim mObjects(0)
        End If

    End Sub

    ''' <summary>
    ''' Same as ForceRefresh but filtered by a package-name parameter; mObjects then holds only that
    ''' package's objects until the next refresh.
    ''' </summary>
    Private Sub ForceRefresh(ByVal Package As String)
        Dim params(0) As IDataParameter

        If mData IsNot Nothing Then
            mData = Nothing
        End If

        Dim i As Integer
        Try
            params(0) = mvarDataAction.GetDataParameter(StringDecoder.Decode("ᒩᓜᒹᓊᓌᓔᓊᓐᓎᒷᓊᓖᓎ"), SqlDbType.NVarChar, 50, Package)
            mData = mvarDataAction.GetDataSetParametrized(mConfigPath & StringDecoder.Decode("ᒗᓍᓋᓘᒗᓜᓙᒰᓎᓝᒸᓋᓓᓎᓌᓝᒻᓎᓙᓘᓜᓒᓝᓘᓛᓢᒸᓋᓓᓎᓌᓝᓜᒫᓢᒹᓊᓌᓔᓊᓐᓎᒷᓊᓖᓎ"), CommandType.StoredProcedure, params)
        Catch ex As ZalleviaDataException
            Throw New BelteRiaException(ex.ErrorNumber, ex.Severity, String.Format(Constants.GetLocalString(StringDecoder.Decode("ᒼᒺᒵᓈᒮᓁᒬᒮᒹᒽᒲᒸᒷᓈᒶᒮᒼᒼᒪᒰᒮ")), StringDecoder.Decode("ᒾᓜᓎᓛᒉᒲᒭᒦ") & CStr(UserID)), ex)
        End Try

        If mData Is Nothing Then
            Throw New BelteRiaException(String.Format(Constants.GetLocalString(StringDecoder.Decode("ᒼᒺᒵᓈᒮᓁᒬᒮᒹᒽᒲᒸᒷᓈᒶᒮᒼᒼᒪᒰᒮ")), StringDecoder.Decode("ᓜᓙᒰᓎᓝᒸᓋᓓᓎᓌᓝᒻᓎᓙᓘᓜᓒᓝᓘᓛᓢᒸᓋᓓᓎᓌᓝᓜᒫᓢᒹᓊᓌᓔᓊᓐᓎᒷᓊᓖᓎ"), ""))
        End If

        If mData.Tables(0).Rows.Count <> 0 Then
            ReDim mObjects(mData.Tables(0).Rows.Count)

            For Each row As DataRow In mData.Tables(0).Rows
                mObjects(i) = New ObjectInfo
                mObjects(i).Name = Trim(CStr(row(StringDecoder.Decode("ᒷᓊᓖᓎ"))) & "")
                mObjects(i).ObjectType = Trim(CStr(row(StringDecoder.Decode("ᒽᓢᓙᓎᒷᓊᓖᓎ"))) & "")
                mObjects(i).PackageName = Trim(CStr(row(StringDecoder.Decode("ᒹᓊᓌᓔᓊᓐᓎᒷᓊᓖᓎ"))) & "")
                mObjects(i).Version = Trim(CStr(row(StringDecoder.Decode("ᒿᓎᓛᓜᓒᓘᓗ"))) & "")
                mObjects(i).ID = CLng(row(StringDecoder.Decode("ᒲᒭ")))
                i = i + 1
            Next row
        Else
            ReDim mObjects(0)
        End If

    End Sub
    ''' <summary>
    ''' Retrieves the objects related to the given object
    ''' </summary>
    ''' <param name="ObjectID">The object whose related objects are retrieved</param>
    ''' <remarks></remarks>
    Private Sub RetrieveRelatedObjects(ByVal ObjectID As Long)

        Dim strSQL As String
        Dim tbl As DataTable = Nothing
        strSQL = DatabaseContext.ConfigPath & StringDecoder.Decode("ᒗᓍᓋᓘᒗᓜᓙᒰᓎᓝᒸᓋᓓᓎᓌᓝᒻᓎᓙᓘᓜᓒᓝᓘᓛᓢᒻᓎᓕᓊᓝᓎᓍᒸᓋᓓᓎᓌᓝᓜᒉᒩᒸᓋᓓᓎᓌᓝᒻᓎᓙᓘᓜᓒᓝᓘᓛᓢᒸᓋᓓᓎᓌᓝᒲᒭᒦ") & ObjectID.ToString()
        Try
            tbl = mvarDataAction.GetDataTable(strSQL, IZalleviaDataAction.DSLCacheSetting.UseCache)
        Catch ex As ZalleviaDataException
            Throw New BelteRiaException(ex.ErrorNumber, ex.Severity, String.Format(Constants.GetLocalString(StringDecoder.Decode("ᒼᒺᒵᓈᒮᓁᒬᒮᒹᒽᒲᒸᒷᓈᒶᒮᒼᒼᒪᒰᒮ")), strSQL, StringDecoder.Decode("ᒸᓋᓓᓎᓌᓝᒲᒭᒦ") & CStr(ObjectID)), ex)
        End Try

        Try
            For Each rData As DataRow In tbl.Rows
                RetrieveObjectToLocalPath(CLng(rData(StringDecoder.Decode("ᒻᓎᓕᓊᓝᓎᓍᒸᓋᓓᓎᓌᓝᒲᒭ"))), True, Nothing, "", mvarDataAction.UserCredentials.AllowGUI)
            Next
        Finally
            If tbl IsNot Nothing Then
                tbl.Dispose()
            End If
        End Try

    End Sub

#End Region

    ''' <summary>
    ''' Retrieves the object and its relatives one at a time, skipping IDs listed in
    ''' dtObjectsNotDownloadable. Rows.Contains looks IDs up by primary key, so the table needs one
    ''' when it has rows. Relatives are recursed into only when that table has rows. The string
    ''' returned is the path from the last retrieval made; any exception is published and Nothing is
    ''' returned.
    ''' </summary>
    Public Function RetrieveObjectsByConfiguration(ByVal ObjectID As Long, ByRef dtObjectsNotDownloadable As DataTable) As String
        Dim strResult As String = Nothing
        Dim strFile As String
        Dim strSQL As String
        Dim tbl As DataTable = Nothing

        strFile = ""
        strSQL = DatabaseContext.ConfigPath & StringDecoder.Decode("ᒗᓍᓋᓘᒗᓜᓙᒰᓎᓝᒸᓋᓓᓎᓌᓝᒻᓎᓙᓘᓜᓒᓝᓘᓛᓢᒻᓎᓕᓊᓝᓎᓍᒸᓋᓓᓎᓌᓝᓜᒉᒩᒸᓋᓓᓎᓌᓝᒻᓎᓙᓘᓜᓒᓝᓘᓛᓢᒸᓋᓓᓎᓌᓝᒲᒭᒦ") & ObjectID.ToString()
        Try
            tbl = mvarDataAction.GetDataTable(strSQL, IZalleviaDataAction.DSLCacheSetting.UseCache)
        Catch ex As ZalleviaDataException
            Throw New BelteRiaException(ex.ErrorNumber, ex.Severity, String.Format(Constants.GetLocalString(StringDecoder.Decode("ᒼᒺᒵᓈᒮᓁᒬᒮᒹᒽᒲᒸᒷᓈᒶᒮᒼᒼᒪᒰᒮ")), strSQL, StringDecoder.Decode("ᒸᓋᓓᓎᓌᓝᒲᒭᒦ") & CStr(ObjectID)), ex)
        End Try

        Try
            If (dtObjectsNotDownloadable.Rows.Count > 0 AndAlso Not dtObjectsNotDownloadable.Rows.Contains(ObjectID)) OrElse dtObjectsNotDownloadable.Rows.Count = 0 Then
                ' The requested object is fetched first, so its path is the result when it has no
                ' relatives.
                strFile = RetrieveSingleObjectToLocalPath(ObjectID, True, Nothing, "", mvarDataAction.UserCredentials.AllowGUI)
            End If

            If tbl.Rows.Count > 0 Then
                For Each rData As DataRow In tbl.Rows
                    If dtObjectsNotDownloadable Is Nothing OrElse dtObjectsNotDownloadable.Rows.Count = 0 OrElse _
                        dtObjectsNotDownloadable.Rows.Count > 0 AndAlso Not dtObjectsNotDownloadable.Rows.Contains(rData(StringDecoder.Decode("ᒻᓎᓕᓊᓝᓎᓍᒸᓋᓓᓎᓌᓝᒲᒭ"))) Then
                        ' Direct relatives are fetched without their own relatives; the loop below
                        ' recurses into them.
                        strFile = RetrieveSingleObjectToLocalPath(CLng(rData(StringDecoder.Decode("ᒻᓎᓕᓊᓝᓎᓍᒸᓋᓓᓎᓌᓝᒲᒭ"))), True, Nothing, "", mvarDataAction.UserCredentials.AllowGUI)
                    End If
                Next

                For Each rData As DataRow In tbl.Rows
                    If dtObjectsNotDownloadable.Rows.Count > 0 AndAlso Not dtObjectsNotDownloadable.Rows.Contains(rData(StringDecoder.Decode("ᒻᓎᓕᓊᓝᓎᓍᒸᓋᓓᓎᓌᓝᒲᒭ"))) Then
                        ' Each recursion begins by fetching the relative again, which the fast
                        ' path answers from the local file unless the entry demands update checks.
                        strFile = RetrieveObjectsByConfiguration(CLng(rData(StringDecoder.Decode("ᒻᓎᓕᓊᓝᓎᓍᒸᓋᓓᓎᓌᓝᒲᒭ"))), dtObjectsNotDownloadable)
                    End If
                Next
            End If
            strResult = strFile
        Catch ex As Exception
            ExceptionManager.Publish(ex)
        Finally
            If tbl IsNot Nothing Then
                tbl.Dispose()
            End If
        End Try

        Return strResult
    End Function

    Public Function RetrieveObjectsByConfiguration(ByVal ObjectName As String, ByRef dtObjectsNotDownloadable As DataTable) As String
        Dim lID As Long
        Dim strPackage As String
        Dim strObject As String

        lID = GetIDFromPackageAndObject(ObjectName, strPackage, strObject)
        ' A name without a dot throws here, before any retrieval starts.
        Return RetrieveObjectsByConfiguration(lID, dtObjectsNotDownloadable)
    End Function

    ''' <summary>
    ''' Reads the package version from a profile file under DefaultObjectCachePath, in a per-user
    ''' section, keyed by package ID. Str puts a leading space before positive numbers, so 42
    ''' becomes " 42" and Trim gives the key 42. The buffer is cut at the first marker character and
    ''' Val parses the leading number, so non-numeric text reads as 0.
    ''' </summary>
    Private Function GetLocalPackageVersion(ByRef PackageID As Long) As Integer
        Dim strDLL As String = DatabaseContext.DefaultObjectCachePath & StringDecoder.Decode("ᓅᒸᒫᒳᒮᒬᒽᒻᒮᒹᒸᒼᒲᒽᒸᒻᓂᒗᒵᒸᒰ")
        Dim strReturn As String = New String(ChrW(0), 255)
        Dim strSection As String = DatabaseContext.UserPrefix(UserID) & StringDecoder.Decode("ᒹᒪᒬᒴᒪᒰᒮᒼ")
        Dim strKey As String = Trim(Str(PackageID))
        Dim strDefault As String = StringDecoder.Decode("ᒖᒚ")
        DatabaseContext.GetPrivateProfileString(strSection, strKey, strDefault, strReturn, 255, strDLL)
        ' When the marker is absent InStr gives 0 and Left receives -1, which raises
        ' ArgumentException; this method does not catch it.
        Return CInt(Val(Trim(Left(strReturn, InStr(strReturn, StringDecoder.Decode("ᑩ")) - 1))))
    End Function

    ''' <summary>
    ''' Same profile lookup as GetLocalPackageVersion in the per-user objects section; any exception
    ''' is published and -1 returned, which IsObjectUpToDate treats as a version mismatch.
    ''' </summary>
    Public Function GetLocalObjectVersion(ByRef ObjectID As Long) As Integer
        Dim strDLL As String
        Dim strReturn As String

        Try
            strDLL = DatabaseContext.DefaultObjectCachePath & StringDecoder.Decode("ᓅᒸᒫᒳᒮᒬᒽᒻᒮᒹᒸᒼᒲᒽᒸᒻᓂᒗᒵᒸᒰ")
            strReturn = New String(ChrW(0), 255)
            Dim strSection As String = DatabaseContext.UserPrefix(UserID) & StringDecoder.Decode("ᒸᒫᒳᒮᒬᒽᒼ")
            Dim strKey As String = Trim(Str(ObjectID))
            Dim strDefault As String = StringDecoder.Decode("ᒖᒚ")
            DatabaseContext.GetPrivateProfileString(strSection, strKey, strDefault, strReturn, 255, strDLL)
            GetLocalObjectVersion = CInt(Val(Trim(Left(strReturn, InStr(strReturn, StringDecoder.Decode("ᑩ")) - 1))))

        Catch ex As Exception
            ExceptionManager.Publish(ex)
            GetLocalObjectVersion = -1

        End Try

    End Function

    ''' <summary>
    ''' Returns whether the given file is currently in use by another user.
    ''' </summary>
    ''' <param name="FileName">The full path to the file to check</param>
    ''' <param name="FileExtensionsToCheck">An optional list of file extensions where this check should be done. If Nothing, then all extensions are checked. For performance reasons, callers should specify extensions.</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function FileInUse(ByVal FileName As String, Optional ByVal FileExtensionsToCheck As List(Of String) = Nothing) As Boolean
        ' Missing files and unlisted extensions report False without being opened. A listed file
        ' is opened for reading with FileShare.None; an IOException, as when another process holds
        ' it, reports True. Other exceptions, such as denied access, are published and rethrown.
        Try
            If System.IO.File.Exists(FileName) Then
                ' List entries are matched with Contains, which is case-sensitive, against
                ' FileExtension's result, which is upper-case and has no dot.
                If (FileExtensionsToCheck Is Nothing) OrElse (FileExtensionsToCheck.Count = 0) OrElse (FileExtensionsToCheck.Contains(FileExtension(FileName))) Then
                    ' try to open the file in read mode.
                    ' If we can open it then no one else is using it
                    ' If we cannot open it, the file must be in use
                    Dim fs As FileStream = System.IO.File.Open(FileName, FileMode.Open, FileAccess.Read, FileShare.None)
                    ' The stream is closed at once; opening it was the whole test.
                    fs.Close()
                End If
            End If
            Return False
        Catch ex As System.IO.IOException
            Return True
        Catch ex As Exception
            ExceptionManager.Publish(ex)
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Returns the upper-case extension of the given file name, or an empty string if it has none.
    ''' </summary>
    Public Function FileExtension(ByVal FileName As String) As String
        ' Scans backwards for the last dot in the whole string, so a dot in a folder name counts
        ' when the file has none: C:\a.b\file gives B\FILE, x.dll gives DLL, and no dot gives "".
        ' A Nothing name is published and gives "".
        Try
            For i As Integer = FileName.Length - 1 To 0 Step -1
                If String.Compare(FileName.Substring(i, 1), ".") = 0 Then
                    Return FileName.Substring(i + 1).ToUpper()
                End If
            Next
            Return ""
        Catch ex As Exception
            ExceptionManager.Publish(ex)
            Return ""
        End Try
    End Function

End Class
