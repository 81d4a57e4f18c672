' Wraps one entity's metadata, looked up by name or by ID in the constructor, and uses it to run
' record-level queries, compute permissions, build view field lists, and open viewer, find and
' view dialogs for that entity. Most members read mEntity directly. Heavier objects (repository,
' attributes, plug-ins, actions, constraints, name field) are built on first use and cached on the
' instance. Permission results are cached in Static locals keyed by user ID, so they are shared
' only within one instance. Every display path checks GetPermissions first, then resolves the
' Viewer plug-in through GetEntityPlugIn and falls back to the template form host or the object
' viewer.
Imports Zallevia.Framework.BusinessLogic.GenericEntity
Imports Zallevia.Framework.BusinessLogic
Imports Zallevia.Framework.DataServices
Imports Zallevia.Framework.Licensing
Imports Zallevia.Framework.ExceptionManagement
Imports Zallevia.Framework.WindowsForms
Imports System.Windows.Forms
Imports System.Reflection
Imports Zallevia.Framework.ObjectRepository
''' <summary>
''' Wrapper class for Zallevia entities
''' </summary>
Public Class EntityInfo
    ''' <summary>
    ''' The entity whose records are the fields of the entities, with their attributes.
    ''' </summary>
    Public Const ENTITY_NAME As String = "Entity Fields"

#Region "Member Variables"
    ''' <summary>
    ''' Shared by every query method in the class; it is built once in the constructor from the same
    ''' credentials the metadata lookups use.
    ''' </summary>
    Private mDataAction As DataAction
    Private mApp As ValroVan
    Private mUserCredentials As UserCredentials
    ''' <summary>
    ''' Set by the constructor and never replaced, so every property and method of this instance
    ''' reads the same metadata object.
    ''' </summary>
    Private mEntity As EntityLevelMetaData
    Private mAttributes As EntityAttributes
    Private mPlugIns As EntityPlugIns
    Private mActions As EntityActions
    ''' <summary>
    ''' Created lazily by the AOR property and used only when GetEntityPlugIn is asked to download a
    ''' plug-in's repository object.
    ''' </summary>
    Private mAOR As ZalleviaObjectRepository
    ''' <summary>
    ''' Cache for GetEntityConstraints; once it is assigned, that method no longer queries the
    ''' database.
    ''' </summary>
    Private mConstr() As EntityConstraint
    Private msngParentEntityID As Long = -1
    Private mstrParentEntityName As String = EMPTY_STRING
    Private mstrEntityNameField As String = EMPTY_STRING
#End Region

#Region "Constructor"
    ''' <summary>
    ''' Resolves the metadata by entity name. Both constructors store the credentials in the shared
    ''' Constants.UserCredentials, so each new instance overwrites the value any earlier instance
    ''' stored there.
    ''' </summary>
    Friend Sub New(ByVal Application As ValroVan, ByVal EntityName As String)
        mApp = Application
        mUserCredentials = Application.UserCredentials
        ' Constants is reached by type name, so this assignment is shared state rather than state
        ' of this instance.
        Constants.UserCredentials = mUserCredentials

        'create the DataAction object
        mDataAction = New DataAction(mUserCredentials)

        'setup the entity info object
        mEntity = MetadataSingleton.Instance.EntityMetaData(EntityName, mUserCredentials)
    End Sub

    ''' <summary>
    ''' Same setup as the name-based constructor, except that the metadata is looked up by numeric
    ''' ID with an extra False argument.
    ''' </summary>
    Friend Sub New(ByVal Application As ValroVan, ByVal EntityID As Long)
        mApp = Application
        mUserCredentials = Application.UserCredentials
        Constants.UserCredentials = mUserCredentials

        'create the DataAction object
        mDataAction = New DataAction(mUserCredentials)

        'setup the entity info object
        mEntity = MetadataSingleton.Instance.EntityMetaData(EntityID, mUserCredentials, False)
    End Sub
#End Region

#Region "Properties"
    ''' <summary>
    ''' Gets the instance of the current ValroVan
    ''' </summary>
    ''' <remarks>Indicates what ValroVan is being used</remarks>
    Public ReadOnly Property Application() As ValroVan
        Get
            Return mApp
        End Get
    End Property

    ''' <summary>
    ''' Lazy initializer. The repository is created with this instance's credentials on first access
    ''' and reused after that.
    ''' </summary>
    Private ReadOnly Property AOR() As ZalleviaObjectRepository
        Get
            If mAOR Is Nothing Then
                mAOR = New ZalleviaObjectRepository(mUserCredentials)
            End If
            Return mAOR
        End Get
    End Property

    Public ReadOnly Property EntityID() As Long
        Get
            ' The ID passes through CInt, so it must fit in Int32 range; a larger value raises
            ' OverflowException before it is widened back to Long.
            Return CInt(mEntity.ID)
        End Get
    End Property

    Public ReadOnly Property EntityName() As String
        Get
            'get the EntityName from the underlying MetaData object
            Return mEntity.Name
        End Get
    End Property

    Public ReadOnly Property DisplayName() As String
        Get
            'get the Display Name from the underlying MetaData object
            Return mEntity.DisplayName
        End Get
    End Property

    ''' <summary>
    ''' The overloads differ only in which culture is used and whether AutoMapDisplayName is passed.
    ''' Without a CultureID they use the culture of the current credentials.
    ''' </summary>
    Public Overridable ReadOnly Property DisplayNameWCulture() As String
        Get
            Return mEntity.DisplayNameWithCulture(mUserCredentials.CultureID, mUserCredentials)
        End Get
    End Property

    ''' <summary>
    ''' Passes the auto-map flag through to the metadata object unchanged, still using the
    ''' credentials' culture.
    ''' </summary>
    Public Overridable ReadOnly Property DisplayNameWCulture(ByVal AutoMapDisplayName As Boolean) As String
        Get
            Return mEntity.DisplayNameWithCulture(mUserCredentials.CultureID, AutoMapDisplayName, mUserCredentials)
        End Get
    End Property

    Public Overridable ReadOnly Property DisplayNameWCulture(ByVal CultureID As Long) As String
        Get
            Return mEntity.DisplayNameWithCulture(CultureID, mUserCredentials)
        End Get
    End Property

    Public Overridable ReadOnly Property DisplayNameWCulture(ByVal CultureID As Long, ByVal AutoMapDisplayName As Boolean) As String
        Get
            Return mEntity.DisplayNameWithCulture(CultureID, AutoMapDisplayName, mUserCredentials)
        End Get
    End Property
    ''' <summary>
    ''' Walks the child hierarchy depth-first. Each child ID is appended before that child's own
    ''' children are fetched, so for a parent 10 with children 11 and 12, where 11 has child 13,
    ''' ChildNames receives 11, 13, 12.
    ''' </summary>
    Private Sub GetChildren(ByVal ParentID As Long, ByRef ChildNames As ArrayList)
        Dim dt As DataTable = Nothing
        ' The parent ID is appended as text after the procedure name, so the result is an
        ' exec-style call string rather than a parameterised command.
        Dim sSql As String = mUserCredentials.EntitiesDatabase + Constants.DOT + "spGetChildren" + Constants.SPACE + ParentID.ToString
        Try
            dt = mDataAction.GetDataTable(sSql)
            ' Recursion ends only when a child has no rows of its own; ChildNames is shared by
            ' every level and accumulates across the whole walk.
            For Each Row As DataRow In dt.Rows
                ChildNames.Add(Row("ID").ToString)
                GetChildren(Convert.ToInt64(Row("ID")), ChildNames)
            Next
        Catch ex As Exception
            ' Disposes the table on failure and rethrows the original exception, so callers such
            ' as GetEntityConstraints see it unchanged.
            If Not dt Is Nothing Then dt.Dispose()
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Returns the active monitor rules bound to this entity or any entity below it in the child
    ''' hierarchy. The result is cached in mConstr for the life of the instance.
    ''' </summary>
    Public Function GetEntityConstraints() As EntityConstraint()
        ' A second call, even with changed database contents, returns the first result.
        If mConstr Is Nothing Then
            Dim sSql As String
            Dim Names As New ArrayList
            Dim strIn As String
            Dim strSql As String
            Dim crn As EntityConstraint
            Dim row As DataRow
            Dim dt As DataTable
            Dim colConstraints As New ArrayList
            ' The entity's own ID goes first so that its rules are matched together with those of
            ' its descendants.
            Names.Add(Me.EntityID.ToString)
            GetChildren(Me.EntityID, Names)

            ' Joins the IDs with quote-comma-quote. For IDs 12, 15 and 20 this gives 12','15','20,
            ' which the surrounding quotes in the SQL turn into the list '12','15','20'.
            strIn = String.Join("','", CType(Names.ToArray(GetType(String)), String()))

            strSql = "select EM.DisplayName, EA.AttributeValue from EntityMonitors EM " & _
                "inner join vwEntityBaseViews EBV on EM.EntityID = EBV.EntityID and EBV.Type = 'Base View' " & _
                "inner join EntityAttributes EA on EA.RecordID = EM.ID and EA.Name = 'Rule' " & _
                "where EM.ID = EM.EntityID And EM.Active = 1 And (EBV.BaseEntityRecordID in ( '{3}' ) And EM.BaseEntityID = {1}) "

            ' Fills the placeholders in strSql positionally; strIn supplies the ID list for the IN
            ' clause.
            sSql = String.Format(strSql, mUserCredentials.EntitiesDatabase, Application.GetEntityBaseView(Constants.ENTITYMONITORS_ENTITY_NAME), Application.GetEntityBaseView(Constants.ENTITIES_ENTITY_NAME), strIn)

            Try
                dt = mDataAction.GetDataTable(sSql)
                For Each row In dt.Rows
                    crn = New EntityConstraint
                    crn.NameInDatabase = row(0).ToString
                    crn.Name = row(1).ToString
                    crn.FailureMessage = row(2).ToString
                    crn.ConstraintText = row(3).ToString
                    colConstraints.Add(crn)
                Next
            Finally
                If Not dt Is Nothing Then dt.Dispose()
                ' Runs in Finally, so mConstr is set even when the query throws; later calls then
                ' return whatever was collected before the failure.
                mConstr = CType(colConstraints.ToArray(GetType(EntityConstraint)), EntityConstraint())
            End Try

        End If
        Return mConstr
    End Function

    ''' <summary>
    ''' Returns true if the current entity is a subtype of another entity.
    ''' </summary>
    ''' <remarks>Indicates whether or no the current entity is a subtype of another entity</remarks>
    Public ReadOnly Property IsSubType() As Boolean
        Get
            ' Only a positive ParentID marks a subtype; 0 or a negative value is treated as a
            ' top-level entity.
            Return (mEntity.ParentID > 0)
        End Get
    End Property

    Public ReadOnly Property BaseView() As String
        Get
            Return mEntity.BaseView
        End Get
    End Property

    Public ReadOnly Property BaseDatabase() As String
        Get
            Return mEntity.BaseDatabase
        End Get
    End Property


    Public ReadOnly Property BaseTable() As String
        Get
            Return mEntity.BaseTable
        End Get
    End Property

    ''' <summary>
    ''' Builds a fresh structure on each call from the metadata's procedure names.
    ''' </summary>
    Public ReadOnly Property StoredProcedures() As EntityStoredProcedures
        Get
            Dim sp As EntityStoredProcedures
            ' The single-record and related-record slots share one procedure name, and so do the
            ' two delete slots below.
            sp.spGetSingle = mEntity.spGetRecord
            sp.spGetRelated = mEntity.spGetRecord
            sp.spCreate = mEntity.spCreateRecord
            sp.spUpdate = mEntity.spUpdateRecord
            sp.spDeleteSingle = mEntity.spDeleteRecord
            sp.spDeleteRelated = mEntity.spDeleteRecord
            sp.spAddToList = mEntity.spAddToList
            sp.spGetDependants = mEntity.spGetDependants
            sp.spRelinkDependants = mEntity.spRelinkDependants
            Return sp
        End Get
    End Property

    Public ReadOnly Property spGetSingle() As String
        Get
            Return mEntity.spGetRecord
        End Get
    End Property

    Public ReadOnly Property spCreate() As String
        Get
            Return mEntity.spCreateRecord
        End Get
    End Property

    Public ReadOnly Property spUpdate() As String
        Get
            Return mEntity.spUpdateRecord
        End Get
    End Property

    Public ReadOnly Property spDeleteSingle() As String
        Get
            Return mEntity.spDeleteRecord
        End Get
    End Property

    Public ReadOnly Property spAddToList() As String
        Get
            Return mEntity.spAddToList
        End Get
    End Property

    Public ReadOnly Property spRelinkDependencies() As String
        Get
            Return mEntity.spRelinkDependants
        End Get
    End Property

    Public ReadOnly Property spGetDependants() As String
        Get
            Return mEntity.spGetDependants
        End Get
    End Property

    ''' <summary>
    ''' Returns String.Empty rather than throwing when the field name is not in the entity's field
    ''' collection.
    ''' </summary>
    Public Function GetEntityFieldDisplayName(ByVal FieldName As String) As String
        If Not mEntity.Fields(FieldName) Is Nothing Then
            Return mEntity.Fields(FieldName).DisplayName
        Else
            Return String.Empty
        End If
    End Function

    ''' <summary>
    ''' Creates and configures the business object for one record. It uses the entity's Entity
    ''' plug-in when one is defined, and the generic MitaNex class in the MitaNex assembly when
    ''' neither plug-in name is set.
    ''' </summary>
    Public Function GetEntityObject(ByVal RecordID As Long) As MitaNexBase
        'look in EntityPlugIns collection for the record for the entity type - if it doesnt already exist, go get new record of this type from zallevia database (if allowed)
        Dim plugIn As EntityPlugIn
        ' Passing True makes GetEntityPlugIn also fetch the plug-in's repository object before the
        ' plug-in is instantiated.
        plugIn = GetEntityPlugIn(EntityPlugInType.Entity, True)
        ' Three cases. Both names set: use the plug-in. Both empty: use the generic class. Exactly
        ' one set, for example AssemblyName "X" with ClassName empty: this test and the next both
        ' pass, and the missing-data exception is thrown.
        If plugIn.AssemblyName = String.Empty OrElse plugIn.ClassName = String.Empty Then
            If plugIn.AssemblyName <> String.Empty OrElse plugIn.ClassName <> String.Empty Then
                Throw New ZalleviaEntityPlugInMissingDataException(EntityName, EntityPlugInType.Entity, plugIn.AssemblyName, plugIn.ClassName)
            Else
                ' Only the local copy of the plug-in structure is changed here; the entity's
                ' stored plug-in list is left as it was.
                plugIn.AssemblyName = "MitaNex"
                plugIn.ClassName = "Zallevia.Framework.BusinessLogic.GenericEntity.MitaNex"
            End If
        End If
        'now make sure to create an instance of this entity
        Dim GE As MitaNexBase = CType(System.Activator.CreateInstance(plugIn.AssemblyName, plugIn.ClassName).Unwrap(), MitaNexBase)
        ' Config receives the record ID as given. The display code passes -1 for a new record.
        GE.Config(mUserCredentials, EntityName, RecordID)
        Return GE
    End Function

    ''' <summary>
    ''' Works out the current user's entity-level permissions in two layers: licensing first, then
    ''' the user's permission row. A Deny from licensing cannot be lifted by the database row. The
    ''' result is cached per instance until the user ID changes.
    ''' </summary>
    Public Function GetPermissions() As EntityPermissions
        ' Static locals in an instance method belong to this EntityInfo instance. Separate
        ' instances for the same entity each compute and cache their own result.
        Static mProjGlobalPermsUserID As Long
        Static mProjGlobalPerms As EntityPermissions
        Dim sSQL As String
        Dim ds As DataTable

        ' A cached user ID of 0 is never treated as a cache hit, so the permissions are rebuilt on
        ' every call until a nonzero user ID has been stored.
        If mProjGlobalPermsUserID = 0 OrElse mProjGlobalPermsUserID <> mUserCredentials.ZalleviaUserID Then
            Dim lm As Object = Nothing
            Try
                ' If the licensing object cannot be created, the error is published and lm stays
                ' Nothing, which the checks below treat as unlicensed.
                lm = InstanceCreator.CreateInstance(LICENSING_ASSEMBLY, LICENSING_MANAGER_CLASS, mUserCredentials)
            Catch ex As Exception
                ExceptionManager.Publish(ex)
            End Try
            ' Each license key is built as entity ID, entity name and action name joined by
            ' PERIOD, with one check per action. Viewer denies Read and ObjectViewer, Create
            ' denies Create, Edit denies Edit, in-place editing and Merge, and Delete denies
            ' Delete and Merge.
            If lm Is Nothing OrElse lm.IsLicensed(EntityID.ToString + Constants.PERIOD + EntityName + Constants.PERIOD + LOBJ_VIEWER_ACT_FULLNAME) = False Then
                mProjGlobalPerms.Read = EntityPermissionType.Deny
                mProjGlobalPerms.ObjectViewer = EntityPermissionType.Deny
            End If
            If lm Is Nothing OrElse lm.IsLicensed(EntityID.ToString + Constants.PERIOD + EntityName + Constants.PERIOD + LOBJ_CREATE_ACT_FULLNAME) = False Then
                mProjGlobalPerms.Create = EntityPermissionType.Deny
            End If
            If lm Is Nothing OrElse lm.IsLicensed(EntityID.ToString + Constants.PERIOD + EntityName + Constants.PERIOD + LOBJ_EDIT_ACT_FULLNAME) = False Then
                mProjGlobalPerms.Edit = EntityPermissionType.Deny
                mProjGlobalPerms.AllowInPlaceEditing = EntityPermissionType.Deny
                mProjGlobalPerms.Merge = EntityPermissionType.Deny
            End If
            If lm Is Nothing OrElse lm.IsLicensed(EntityID.ToString + Constants.PERIOD + EntityName + Constants.PERIOD + LOBJ_DELETE_ACT_NAME) = False Then
                mProjGlobalPerms.Delete = EntityPermissionType.Deny
                mProjGlobalPerms.Merge = EntityPermissionType.Deny
            End If
            ' The permission row is read only when at least one of Read, Edit, Create or Delete
            ' survived the license checks. If all four are denied, the database is not queried.
            If mProjGlobalPerms.Read <> EntityPermissionType.Deny OrElse mProjGlobalPerms.Edit <> EntityPermissionType.Deny OrElse mProjGlobalPerms.Create <> EntityPermissionType.Deny OrElse mProjGlobalPerms.Delete <> EntityPermissionType.Deny Then
                sSQL = mUserCredentials.EntitiesDatabase + Constants.DOT + ENTITYPERMISSIONS_VIEW + Constants.SPACE + ENTITY_PARAM + Constants.EQUALS + CStr(Me.EntityID) + Constants.COMMA + Constants.SPACE + USERLISTID_PARAM + Constants.EQUALS + mUserCredentials.ZalleviaUserID.ToString
                ' A Nothing table is treated as a retrieval failure and raised as an exception. An
                ' empty table is treated as "no grants", which is a different outcome.
                ds = mDataAction.GetDataTable(sSQL, IZalleviaDataAction.DSLCacheSetting.Refresh)
                If ds Is Nothing Then
                    Throw New ValroVanEntityPermissionsRetrievalException(EntityName, mUserCredentials.ZalleviaUserID)
                Else
                    ' With no row for this user, every flag becomes Deny, including the ones
                    ' licensing left open.
                    If ds.Rows.Count = 0 Then
                        'no permissions in the collection for this user so deny all
                        mProjGlobalPerms.Read = EntityPermissionType.Deny
                        mProjGlobalPerms.Create = EntityPermissionType.Deny
                        mProjGlobalPerms.Edit = EntityPermissionType.Deny
                        mProjGlobalPerms.Delete = EntityPermissionType.Deny
                        mProjGlobalPerms.Merge = EntityPermissionType.Deny
                        mProjGlobalPerms.ObjectViewer = EntityPermissionType.Deny
                        mProjGlobalPerms.AllowInPlaceEditing = EntityPermissionType.Deny
                    Else
                        'set the permissions
                        With ds.Rows(0)
                            ' Each flag changes only if licensing did not deny it. A True column
                            ' gives Allow and False gives NotSet. For example, Read licensed with
                            ' column Read=True becomes Allow, while Edit licensed with Edit=False
                            ' becomes NotSet.
                            If mProjGlobalPerms.Read <> EntityPermissionType.Deny Then mProjGlobalPerms.Read = CType(IIf(CType(.Item("Read"), Boolean) = True, EntityPermissionType.Allow, EntityPermissionType.NotSet), EntityPermissionType)
                            If mProjGlobalPerms.Create <> EntityPermissionType.Deny Then mProjGlobalPerms.Create = CType(IIf(CType(.Item("Create"), Boolean) = True, EntityPermissionType.Allow, EntityPermissionType.NotSet), EntityPermissionType)
                            If mProjGlobalPerms.Edit <> EntityPermissionType.Deny Then mProjGlobalPerms.Edit = CType(IIf(CType(.Item("Edit"), Boolean) = True, EntityPermissionType.Allow, EntityPermissionType.NotSet), EntityPermissionType)
                            If mProjGlobalPerms.Delete <> EntityPermissionType.Deny Then mProjGlobalPerms.Delete = CType(IIf(CType(.Item("Delete"), Boolean) = True, EntityPermissionType.Allow, EntityPermissionType.NotSet), EntityPermissionType)
                            If mProjGlobalPerms.Merge <> EntityPermissionType.Deny Then mProjGlobalPerms.Merge = CType(IIf(CType(.Item("Merge"), Boolean) = True, EntityPermissionType.Allow, EntityPermissionType.NotSet), EntityPermissionType)
                            If mProjGlobalPerms.ObjectViewer <> EntityPermissionType.Deny Then mProjGlobalPerms.ObjectViewer = CType(IIf(CType(.Item("ObjectViewer"), Boolean) = True, EntityPermissionType.Allow, EntityPermissionType.NotSet), EntityPermissionType)

                            ' In-place editing is recomputed only when the edit license is
                            ' present; otherwise it keeps the Deny set above.
                            If lm.IsLicensed(EntityID.ToString + Constants.PERIOD + EntityName + Constants.PERIOD + LOBJ_EDIT_ACT_FULLNAME) = True Then
                                ' In-place editing needs both ApplyInPlaceEditing on the row and
                                ' Edit already resolved to Allow. Edit at NotSet, for example,
                                ' lands in the Deny branch.
                                If CType(.Item("ApplyInPlaceEditing"), Boolean) = True AndAlso mProjGlobalPerms.Edit = EntityPermissionType.Allow Then
                                    ' The location is trimmed and upper-cased before comparison,
                                    ' so differences in case or padding in the stored value still
                                    ' match the grid constant.
                                    If Trim(UCase(CType(.Item("InPlaceEditingStartLocation"), String))) = LOBJ_INPLACEEDITINGPLOCATION_GRID Then
                                        mProjGlobalPerms.AllowInPlaceEditing = mProjGlobalPerms.Edit
                                    Else
                                        ' For any location other than the grid, the
                                        ' InPlaceEditingMode column alone decides between Allow
                                        ' and Deny.
                                        If CType(.Item("InPlaceEditingMode"), Boolean) Then
                                            mProjGlobalPerms.AllowInPlaceEditing = EntityPermissionType.Allow
                                        Else
                                            mProjGlobalPerms.AllowInPlaceEditing = EntityPermissionType.Deny
                                        End If
                                    End If
                                Else
                                    mProjGlobalPerms.AllowInPlaceEditing = EntityPermissionType.Deny
                                End If
                            End If
                        End With
                    End If
                End If
            End If

            ' The user ID is recorded last, so an exception thrown above leaves the cache invalid
            ' and the next call recomputes.
            mProjGlobalPermsUserID = mUserCredentials.ZalleviaUserID
        End If

        Return mProjGlobalPerms
    End Function

    Public Function GetAttachmentPermissions(Optional ByVal CategoryID As Long = -1) As EntityPermissions
        Static mProjAttachmentPermsUserID As Long
        Static mProjAttachmentPermsCategoryID As Long
        Static mProjAttachmentPerms As EntityPermissions
        Dim sSQL As String
        Dim ds As DataTable
        ' The cache is reused only when both the user ID and the category match the previous call.
        ' A change in either, or a stored user ID of 0, forces a new query.
        If mProjAttachmentPermsUserID = 0 OrElse mProjAttachmentPermsUserID <> mUserCredentials.ZalleviaUserID OrElse mProjAttachmentPermsCategoryID <> CategoryID Then
            sSQL = mUserCredentials.EntitiesDatabase + Constants.DOT + ENTITYPERMISSIONS_VIEW + Constants.SPACE + ENTITY_PARAM + Constants.EQUALS + CStr(Me.EntityID) + Constants.COMMA + Constants.SPACE + USERLISTID_PARAM + Constants.EQUALS + mUserCredentials.ZalleviaUserID.ToString + Constants.COMMA + Constants.SPACE + "@CategoryID" + Constants.EQUALS + CStr(CategoryID)
            ds = mDataAction.GetDataTable(sSQL, IZalleviaDataAction.DSLCacheSetting.Refresh)
            If ds Is Nothing Then
                Throw New ValroVanEntityPermissionsRetrievalException(EntityName, mUserCredentials.ZalleviaUserID)
            Else
                ' No row for this user and category denies every flag.
                If ds.Rows.Count = 0 Then
                    mProjAttachmentPerms.Read = EntityPermissionType.Deny
                    mProjAttachmentPerms.Create = EntityPermissionType.Deny
                    mProjAttachmentPerms.Edit = EntityPermissionType.Deny
                    mProjAttachmentPerms.Delete = EntityPermissionType.Deny
                    mProjAttachmentPerms.Merge = EntityPermissionType.Deny
                    mProjAttachmentPerms.ObjectViewer = EntityPermissionType.Deny
                    mProjAttachmentPerms.AllowInPlaceEditing = EntityPermissionType.Deny
                Else
                    'set the permissions
                    With ds.Rows(0)
                        ' True gives Allow and False gives NotSet; there is no earlier Deny to
                        ' preserve in this method.
                        mProjAttachmentPerms.Read = CType(IIf(CType(.Item("Read"), Boolean) = True, EntityPermissionType.Allow, EntityPermissionType.NotSet), EntityPermissionType)
                        mProjAttachmentPerms.Create = CType(IIf(CType(.Item("Create"), Boolean) = True, EntityPermissionType.Allow, EntityPermissionType.NotSet), EntityPermissionType)
                        mProjAttachmentPerms.Edit = CType(IIf(CType(.Item("Edit"), Boolean) = True, EntityPermissionType.Allow, EntityPermissionType.NotSet), EntityPermissionType)
                        mProjAttachmentPerms.Delete = CType(IIf(CType(.Item("Delete"), Boolean) = True, EntityPermissionType.Allow, EntityPermissionType.NotSet), EntityPermissionType)
                    End With
                End If
            End If
            'store category and user so that we do not go through this process everytime on a project template
            mProjAttachmentPermsCategoryID = CategoryID
            mProjAttachmentPermsUserID = mUserCredentials.ZalleviaUserID

        End If
        Return mProjAttachmentPerms
    End Function

    ''' <summary>
    ''' Returns Nothing when the entity has no field-level security, so callers must test for
    ''' Nothing before indexing. Otherwise it returns an EntityFieldPermissions object cached per
    ''' instance.
    ''' </summary>
    Public Function GetFieldPermissions() As EntityFieldPermissions
        Static mProjFieldPerms As EntityFieldPermissions
        ' With field-level security off, the cached object is neither checked nor replaced.
        If mEntity.FieldLevelSecurity = False Then
            Return Nothing
        Else
            ' The cached object is reused only if it was built for the same user and entity ID;
            ' otherwise a new one is constructed below.
            If Not mProjFieldPerms Is Nothing Then
                If mProjFieldPerms.ZalleviaUserID = mUserCredentials.ZalleviaUserID AndAlso mProjFieldPerms.EntityID = EntityID Then
                    Return mProjFieldPerms ' use the cached field perms object
                End If
            End If
        End If

        ' Builds a new permissions object and replaces the cache with it, so the next call for the
        ' same user and entity returns this object.
        mProjFieldPerms = New EntityFieldPermissions(mUserCredentials, EntityID, mUserCredentials.ZalleviaUserID)
        Return mProjFieldPerms
    End Function

    ''' <summary>
    ''' Reads the value of the entity's name field for one record from the base view, with the
    ''' record ID bound as a BigInt parameter.
    ''' </summary>
    Public Function GetEntityRecordName(ByVal RecordID As Long) As String
        Dim Params(0) As IDataParameter
        Params(0) = mDataAction.GetDataParameter(RECORDID_PARAM, SqlDbType.BigInt, RecordID)
        Dim sSQL As String = SELECT_KEYWORD + Constants.SPACE + NameField + Constants.SPACE + _
                             FROM_KEYWORD + Constants.SPACE + BaseDatabase + Constants.DOT + BaseView + Constants.SPACE + _
                             WHERE_KEYWORD + Constants.SPACE + RECORDID_PARAM + "=@" + RECORDID_PARAM

        ' The record ID is never concatenated into this SQL; only object names from the metadata
        ' are.
        Dim RecordName As Object = mDataAction.ExecuteScalarParametrized(sSQL, CommandType.Text, Params)

        ' No matching row yields Nothing, which is turned into an empty string so the ToString
        ' below cannot fail.
        If RecordName Is Nothing Then
            RecordName = EMPTY_STRING
        End If
        ' The value is trimmed, so padding from fixed-width character columns is removed.
        GetEntityRecordName = RecordName.ToString.Trim
    End Function

    ''' <summary>
    ''' Reverse of GetEntityRecordName: looks up the ID of the record whose name field equals
    ''' RecordName. It returns -1 when nothing numeric comes back or on any error.
    ''' </summary>
    Public Function GetRecordIDFromRecordName(ByVal RecordName As String) As Long
        Dim objRetVal As Object
        Dim params() As IDataParameter
        Dim sSQL As String

        Try

            ' When the name field falls back to the ID field, non-numeric input cannot match, so
            ' the method returns -1 without running a query. For example, "abc" gives -1 and "42"
            ' goes on to the lookup.
            If NameField = Constants.ID_FIELD AndAlso IsNumeric(RecordName) = False Then
                GetRecordIDFromRecordName = -1
                Exit Function
            End If

            ' The name is bound as @RecordName instead of being embedded, so quotes in the input
            ' do not alter the statement.
            sSQL = Constants.SELECT_KEYWORD + Constants.SPACE + Constants.ID_FIELD + Constants.SPACE + Constants.FROM_KEYWORD + Constants.SPACE + BaseDatabase + Constants.DOT + BaseView + Constants.SPACE + Constants.WHERE_KEYWORD + Constants.SPACE + NameField + Constants.EQUALS + "@RecordName"

            'set up a Parameter to pass (as opposed to possibly embedding a single quote in the SQL statement)
            ReDim params(0)
            ' The parameter type comes from the name field's metadata, so the comparison uses the
            ' column's own SQL type.
            With mEntity.Fields(NameField)
                Select Case .ToSqlType
                    ' Character types also receive the column's declared size; every other type is
                    ' created without a size.
                    Case SqlDbType.VarChar, SqlDbType.NVarChar, SqlDbType.Char, SqlDbType.NChar
                        params(0) = mDataAction.GetDataParameter("@RecordName", .ToSqlType, .SQLFieldSize, RecordName)
                    Case Else
                        params(0) = mDataAction.GetDataParameter("@RecordName", .ToSqlType, RecordName)
                End Select
            End With

            ' Only the first column of the first row is returned. If several records share the
            ' same name, just one ID comes back.
            objRetVal = mDataAction.ExecuteScalarParametrized(sSQL, CommandType.Text, params)

            ' Any non-numeric result, such as a missing row, is reported as -1 rather than raising
            ' an error.
            If IsNumeric(objRetVal) Then
                Return CType(objRetVal, Long)
            Else
                Return -1
            End If
        Catch ex As Exception
            ' Errors are published and turned into -1, so callers cannot tell a failed lookup from
            ' a missing record.
            ExceptionManager.Publish(ex)
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' The name field used by the name-to-ID lookups and by GetEntityRecordName.
    ''' </summary>
    Public ReadOnly Property NameField() As String
        Get
            'this is the reliance on the meta data we do not have a "name field" property
            'so instead, lets extract the first field in the entity meta data with the IsNameField property set to true
            'if not found, we will use the "ID" field instead.
            'Furthermore, only retrieve the name field metadata if we havent already done it before
            'Therefore, if the member variable is not set, then perform the step below, otherwise just return the
            'already found value.
            If mstrEntityNameField = Constants.EMPTY_STRING Then
                ' Fields are scanned in collection order; the first one flagged IsNameField wins
                ' and the scan stops there.
                For Each ef As EntityFieldMetaData In mEntity.Fields
                    If ef.IsNameField = True Then
                        mstrEntityNameField = ef.Name
                        Exit For
                    End If
                Next
                ' The ID field is the fallback, so the property always returns a field name and
                ' the lookup runs only once per instance.
                If mstrEntityNameField = Constants.EMPTY_STRING Then mstrEntityNameField = Constants.ID_FIELD
            End If
            Return mstrEntityNameField
        End Get
    End Property

    ''' <summary>
    ''' Using an empty base view name selects the entity's own field list.
    ''' </summary>
    Public Function GetDefaultViewFields() As ViewFields
        Return GetDefaultViewFields(EMPTY_STRING)
    End Function
    ''' <summary>
    ''' Builds the default columns for a view. An empty name, or the entity's own name compared
    ''' case-insensitively, uses the entity fields marked DefaultInView. Any other name uses the
    ''' fields of that base view that belong to this entity.
    ''' </summary>
    Public Function GetDefaultViewFields(ByVal EntityBaseViewName As String) As ViewFields
        Dim sFields As New ViewFields
        Dim perm As EntityFieldPermissions = Nothing
        ' Field permissions are fetched through the application's entity collection rather than
        ' from Me, so the cached permissions of that shared instance are used.
        If mEntity.FieldLevelSecurity = True Then
            perm = Application.Entities(mEntity.Name).GetFieldPermissions
        End If
        ' String.Compare with True ignores case, so "persons" matches an entity named "Persons".
        If EntityBaseViewName.Length = 0 OrElse String.Compare(EntityBaseViewName, EntityName, True) = 0 Then
            For Each f As EntityFieldMetaData In mEntity.Fields
                If f.DefaultInView Then
                    If Not perm Is Nothing Then
                        ' A field is shown only if its Read permission is exactly Allow; NotSet
                        ' hides it just as Deny does.
                        If perm Is Nothing OrElse perm(f.Name).Read <> EntityPermissionType.Allow Then Continue For
                    End If
                    Dim vf As New ViewField(f.Name, f.DisplayNameWithCulture(mUserCredentials.CultureID, mUserCredentials), f.Description, f.SQLDataType, f.Width, mEntity.Name, f.Name, Me.Application)
                    sFields.Add(vf)
                End If

            Next
        Else
            ' An unknown base view name raises ArgumentException rather than returning an empty
            ' list.
            Dim bvm As EntityBaseViewMetaData = mEntity.BaseViews(EntityBaseViewName)
            If bvm Is Nothing Then
                Throw New System.ArgumentException(String.Format("The entity base view '{0}' was not found the ""Entity Base Views"" collection.  Check this base view name.", EntityBaseViewName), "EntityBaseViewName")
            End If
            For Each bvf As EntityBaseViewFieldMetaData In bvm.Fields
                ' Base view fields that belong to other joined entities are left out, even if they
                ' are flagged for the default view.
                If bvf.DefaultInvView = True AndAlso String.Compare(EntityName, bvf.Entity, True) = 0 Then
                    If Not perm Is Nothing Then
                        If perm Is Nothing OrElse perm(bvf.Name).Read <> EntityPermissionType.Allow Then Continue For
                    End If
                    Dim vf As New ViewField(bvf.Name, bvf.DisplayNameWithCulture(mUserCredentials.CultureID, mUserCredentials), bvf.Description, bvf.SQLDataType, bvf.Width, bvf.Entity, bvf.EntityField, Me.Application)
                    sFields.Add(vf)
                End If
            Next
        End If
        Return sFields
    End Function

    ''' <summary>
    ''' Method to get all available fields of the entity default base view.
    ''' </summary>
    ''' <returns> All the entity fields defined for entirty.</returns>
    ''' <remarks>
    ''' This method returns an collection of viewfield objects that can be displayed entity information
    ''' </remarks>
    Public Function GetAvailableViewFields(ByVal EntityBaseViewName As String) As ViewFields
        ' Same selection rules as GetDefaultViewFields, but every field the user may read is
        ' returned, not only the default-in-view ones, and each ViewField also carries
        ' SQLAllowNull.
        Dim sFields As New ViewFields
        Dim perm As EntityFieldPermissions = Nothing
        If mEntity.FieldLevelSecurity = True Then
            perm = Application.Entities(mEntity.Name).GetFieldPermissions
        End If
        'add to the columns collection the columns defined in the default base view for the entity 
        If EntityBaseViewName.Length = 0 OrElse String.Compare(EntityBaseViewName, EntityName, True) = 0 Then
            ' Unlike the base view branch below, these fields are added keyed by their field name.
            For Each f As EntityFieldMetaData In mEntity.Fields
                If Not perm Is Nothing Then
                    If perm Is Nothing OrElse perm(f.Name).Read <> EntityPermissionType.Allow Then Continue For
                End If
                ' Uses the current credentials' culture for the caption and the entity's own name
                ' as the source entity.
                Dim vf As New ViewField(f.Name, f.DisplayNameWithCulture(Me.mUserCredentials.CultureID, mUserCredentials), f.Description, f.SQLDataType, f.SQLAllowNull, f.Width, mEntity.Name, f.Name, Me.Application)
                sFields.Add(vf, vf.FieldName)
            Next
        Else
            Dim bvm As EntityBaseViewMetaData = mEntity.BaseViews(EntityBaseViewName)
            If bvm Is Nothing Then
                Throw New System.ArgumentException(String.Format("The entity base view '{0}' was not found the ""Entity Base Views"" collection.  Check this base view name.", EntityBaseViewName), "EntityBaseViewName")
            End If
            ' Only this entity's fields are listed from a named base view; the case-insensitive
            ' match mirrors GetDefaultViewFields.
            For Each bvf As EntityBaseViewFieldMetaData In bvm.Fields
                If String.Compare(EntityName, bvf.Entity, True) = 0 Then
                    If Not perm Is Nothing Then
                        If perm Is Nothing OrElse perm(bvf.Name).Read <> EntityPermissionType.Allow Then Continue For
                    End If
                    Dim vf As New ViewField(bvf.Name, bvf.DisplayNameWithCulture(mUserCredentials.CultureID, mUserCredentials), bvf.Description, bvf.SQLDataType, bvf.SQLAllowNull, bvf.Width, bvf.Entity, bvf.EntityField, Me.Application)
                    sFields.Add(vf)
                End If
            Next
        End If
        Return sFields
    End Function

    ''' <summary>
    ''' Shows the dialog without an owner form.
    ''' </summary>
    Public Function DisplayNewViewDialog(ByVal ViewCategoryID As Long, ByRef ViewGE As MitaNexBase) As System.Windows.Forms.DialogResult
        Return DisplayNewViewDialog(ViewCategoryID, ViewGE, Nothing)
    End Function
    ''' <summary>
    ''' Opens the view dialog in new-view mode for this entity and the given category. ViewGE is
    ''' assigned only when the user confirms with OK; on any other result it keeps the value the
    ''' caller passed.
    ''' </summary>
    Public Function DisplayNewViewDialog(ByVal ViewCategoryID As Long, ByRef ViewGE As MitaNexBase, ByVal ParentForm As Form) As System.Windows.Forms.DialogResult
        Dim Plugin As EntityPlugIn
        Plugin = mApp.Entities(Constants.ENTITYDYNAMICVIEWS_ENTITY_NAME).GetEntityPlugIn(EntityPlugInType.Viewer, True)

        ' The dialog class is created by assembly and class name and used only through the
        ' IZalleviaViewDialog interface.
        Dim dlg As IZalleviaViewDialog = CType(System.Activator.CreateInstance(Constants.IAPTIFY_VIEWDIALOG_ASSEMBLY, Constants.IAPTIFY_VIEWDIALOG_CLASS).Unwrap(), IZalleviaViewDialog)
        dlg.NewView(Me.Application, Me.EntityID, ViewCategoryID)
        DisplayNewViewDialog = dlg.ShowViewsDialog(ParentForm)

        ' The return value is the dialog's own result, so callers can branch on OK or Cancel.
        If DisplayNewViewDialog = Windows.Forms.DialogResult.OK Then
            ViewGE = dlg.ViewsEntityObject
        End If
    End Function


    ''' <summary>
    ''' Delete an entity record using the passed record id value.
    ''' </summary>
    Public Function DeleteEntityRecord(ByVal RecordID As Long, ByRef ErrorString As String) As Boolean
        ' A fresh business object is built for the record, and Delete is called on that object.
        Dim GE As MitaNexBase = GetEntityObject(RecordID)
        ' On failure, the object's LastUserError is copied to ErrorString. On success, ErrorString
        ' is left untouched.
        If GE.Delete = False Then
            ErrorString = GE.LastUserError
            Return False
        End If

        Return True
    End Function


    ''' <summary>
    ''' Delete a subset of entity records given the passed recordIDs collection.
    ''' </summary>
    Public Sub DeleteEntityRecords(ByVal RecordIDs As Long(), ByRef ErrorString As String)
        ' Tries every ID even after failures and collects one message per failed record. For IDs 5
        ' and 7 that both fail, ErrorString ends up as the two messages joined by a new line.
        Dim i As Integer
        Dim TmpStr As String

        ' An empty array has UBound -1, so the loop body never runs and ErrorString is left as
        ' passed.
        For i = 0 To UBound(RecordIDs)
            TmpStr = EMPTY_STRING
            If DeleteEntityRecord(RecordIDs(i), TmpStr) = False Then
                ' A Nothing ErrorString is normalised first so that the concatenation below starts
                ' from a string.
                If ErrorString Is Nothing Then ErrorString = EMPTY_STRING
                ' The separator is added only between messages, never before the first one.
                If ErrorString <> EMPTY_STRING Then ErrorString = ErrorString & Constants.vbNewLine
                ErrorString = ErrorString & TmpStr & String.Format(CultureUtility.GetCultureLocal("Failed to delete the record with ID ""{0}""", "FailedToDeleteRecordWithID", mUserCredentials), RecordIDs(i).ToString)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Every DisplayNewEntityRecord overload forwards to the three-argument version, filling in the
    ''' empty parameters string, no object viewer, or no parent form as needed.
    ''' </summary>
    Public Sub DisplayNewEntityRecord()
        DisplayNewEntityRecord(EMPTY_STRING, False, Nothing)
    End Sub

    Public Sub DisplayNewEntityRecord(ByVal parentForm As Form)
        DisplayNewEntityRecord(EMPTY_STRING, False, parentForm)
    End Sub

    Public Sub DisplayNewEntityRecord(ByVal NewRecordParameters As String)
        DisplayNewEntityRecord(NewRecordParameters, False, Nothing)
    End Sub

    Public Sub DisplayNewEntityRecord(ByVal NewRecordParameters As String, ByVal parentForm As Form)
        DisplayNewEntityRecord(NewRecordParameters, False, parentForm)
    End Sub

    Public Sub DisplayNewEntityRecord(ByVal UseObjectViewer As Boolean)
        DisplayNewEntityRecord(EMPTY_STRING, UseObjectViewer, Nothing)
    End Sub

    Public Sub DisplayNewEntityRecord(ByVal UseObjectViewer As Boolean, ByVal parentForm As Form)
        DisplayNewEntityRecord(EMPTY_STRING, UseObjectViewer, parentForm)
    End Sub

    Public Sub DisplayNewEntityRecord(ByVal NewRecordParameters As String, ByVal UseObjectViewer As Boolean)
        DisplayNewEntityRecord(NewRecordParameters, UseObjectViewer, Nothing)
    End Sub

    ''' <summary>
    ''' Opens a form for a new record, passing record ID -1 to the shared display routine. Subtype
    ''' entities raise ValroVanException because they are displayed through
    ''' DisplaySubTypeEntityRecordDialog instead.
    ''' </summary>
    Public Sub DisplayNewEntityRecord(ByVal NewRecordParameters As String, ByVal UseObjectViewer As Boolean, ByVal parentForm As Form)
        ' The same subtype guard appears in every public DisplayEntityRecord overload that takes a
        ' record ID.
        If Not Me.IsSubType Then
            DisplayEntityRecordInternal(-1, NewRecordParameters, UseObjectViewer, parentForm)
        Else
            Throw New ValroVanException(CultureUtility.GetCultureLocal("This entity is a subtype enity and cannot be viewed as a normal record.", "ThisEntityIsSubTypeAndCannotBeViewed", mUserCredentials))
        End If
    End Sub

    ''' <summary>
    ''' The short overloads supply UseObjectViewer False and/or no parent form.
    ''' </summary>
    Public Sub DisplayEntityRecord(ByVal RecordID As Long)
        DisplayEntityRecord(RecordID, False)
    End Sub

    Public Sub DisplayEntityRecord(ByVal RecordID As Long, ByVal parentForm As Form)
        DisplayEntityRecord(RecordID, False, parentForm)
    End Sub

    Public Sub DisplayEntityRecord(ByVal RecordID As Long, ByVal UseObjectViewer As Boolean)
        DisplayEntityRecord(RecordID, UseObjectViewer, Nothing)
    End Sub

    ''' <summary>
    ''' Opens an existing record by ID with no new-record parameters.
    ''' </summary>
    Public Sub DisplayEntityRecord(ByVal RecordID As Long, ByVal UseObjectViewer As Boolean, ByVal parentForm As Form)
        If Not Me.IsSubType Then
            DisplayEntityRecordInternal(RecordID, EMPTY_STRING, UseObjectViewer, parentForm)
        Else
            Throw New ValroVanException(CultureUtility.GetCultureLocal("This entity is a subtype enity and cannot be viewed as a normal record.", "ThisEntityIsSubTypeAndCannotBeViewed", mUserCredentials))
        End If
    End Sub

    ''' <summary>
    ''' Variant that also forwards NewRecordParams; for an existing record, these are appended to
    ''' the form name.
    ''' </summary>
    Public Sub DisplayEntityRecord(ByVal RecordID As Long, ByVal NewRecordParams As String, ByVal UseObjectViewer As Boolean, ByVal parentForm As Form)
        If Not Me.IsSubType Then
            DisplayEntityRecordInternal(RecordID, NewRecordParams, UseObjectViewer, parentForm)
        Else
            Throw New ValroVanException(CultureUtility.GetCultureLocal("This entity is a subtype enity and cannot be viewed as a normal record.", "ThisEntityIsSubTypeAndCannotBeViewed", mUserCredentials))
        End If
    End Sub

    ''' <summary>
    ''' Shared display routine for record IDs. It checks permissions, builds a form name that
    ''' encodes the entity and record, and opens the record in the object viewer, a plug-in viewer,
    ''' or the template form host. Errors are published and shown rather than thrown.
    ''' </summary>
    Private Sub DisplayEntityRecordInternal(ByVal RecordID As Long, ByVal NewRecordParams As String, ByVal UseObjectViewer As Boolean, ByVal parentForm As Form)
        Dim TopLevelPlugin As EntityPlugIn

        Try
            'first check some basic permissions before allowing the view of this entity record in the viewer
            If RecordID > 0 Then
                ' A positive ID is an existing record and needs Read exactly Allow. A denial shows
                ' a message and returns without opening anything.
                If Me.GetPermissions.Read <> EntityPermissionType.Allow Then
                    ZalleviaMessageBox.Show(Constants.RecordPermissionDeniedMessage(Me.EntityName, "Read"))
                    Exit Sub
                End If
            End If
            ' An ID of 0 or below is treated as a new record, so Create must be Allow instead.
            If RecordID <= 0 Then
                If Me.GetPermissions.Create <> EntityPermissionType.Allow Then
                    ZalleviaMessageBox.Show(Constants.RecordPermissionDeniedMessage(Me.EntityName, "Create"))
                    Exit Sub
                End If
            End If


            Dim strFormName As String
            ' For entity "Persons" and record 42, the name is Persons + PERIOD + PARAM_TOKEN +
            ' PERIOD + 42, with PERIOD + NewRecordParams appended when parameters are given.
            If RecordID > 0 Then
                strFormName = Me.EntityName + PERIOD + PARAM_TOKEN + PERIOD + RecordID.ToString
                If Not NewRecordParams Is Nothing AndAlso NewRecordParams <> EMPTY_STRING Then
                    strFormName = strFormName + PERIOD + NewRecordParams
                End If
            Else
                ' A new record's name is the entity name, PERIOD and the parameters, which may be
                ' empty.
                strFormName = Me.EntityName + PERIOD + NewRecordParams
            End If

            ' The object viewer path builds the business object here; the other paths pass only
            ' the form name and let the viewer load the record.
            If UseObjectViewer = True Then
                Dim Viewer As IZalleviaObjectViewer
                Viewer = CType(System.Activator.CreateInstance(Constants.IAPTIFY_OBJECTVIEWER_ASSEMBLY, Constants.IAPTIFY_OBJECTVIEWER_CLASS).Unwrap(), IZalleviaObjectViewer)

                Dim GE As MitaNexBase = Me.GetEntityObject(RecordID)
                ' When the parent is itself modal, the viewer is opened as a dialog; otherwise it
                ' is modeless.
                If Not parentForm Is Nothing AndAlso parentForm.Modal Then
                    Viewer.ShowDialog(GE)
                Else
                    Viewer.Show(GE)
                End If
            Else
                'otherwise we can either use the Viewer from the Entity Plugin, OR just the default Form shell

                TopLevelPlugin = GetEntityPlugIn(EntityPlugInType.Viewer, True)
                ' Same three-way plug-in rule as GetEntityObject: both names empty means the
                ' template host, exactly one empty is an error, and both set means the plug-in is
                ' used.
                If TopLevelPlugin.AssemblyName = EMPTY_STRING OrElse TopLevelPlugin.ClassName = EMPTY_STRING Then
                    ' Only a half-configured plug-in reaches this throw, which the Catch below
                    ' turns into a message box.
                    If TopLevelPlugin.AssemblyName <> EMPTY_STRING OrElse TopLevelPlugin.ClassName <> EMPTY_STRING Then
                        Throw New ZalleviaEntityPlugInMissingDataException(Me.EntityName, EntityPlugInType.Viewer, TopLevelPlugin.AssemblyName, TopLevelPlugin.ClassName)
                    Else
                        'no plugin defined, so use the template form -- ZalleviaTopLevelViewer
                        Dim auth As IZalleviaFormTemplateHost = FormTemplateHostCache.GetFormTemplateHost(mUserCredentials)
                        ' The template host follows the same modal rule, and it gets the parent
                        ' form only in the modal case.
                        If Not parentForm Is Nothing AndAlso parentForm.Modal Then
                            auth.TopLevelEntityShowDialog(strFormName, parentForm)
                        Else
                            auth.TopLevelEntityShow(strFormName, Nothing)
                        End If
                    End If
                Else
                    'plugin defined, so create new instance of it
                    Dim strAssemblyName As String = TopLevelPlugin.AssemblyName
                    Dim strClassName As String = TopLevelPlugin.ClassName

                    'Instantiate the class 
                    Dim entityViewer As IZalleviaTopLevelViewer
                    ' The plug-in class must implement IZalleviaTopLevelViewer, or the cast fails
                    ' and the Catch reports it.
                    entityViewer = CType(System.Activator.CreateInstance(strAssemblyName, strClassName).Unwrap(), IZalleviaTopLevelViewer)
                    ' The plug-in receives the form name, not a business object, so it must parse
                    ' the record from strFormName itself.
                    entityViewer.Config(mUserCredentials, strFormName)

                    'display the form 
                    If Not parentForm Is Nothing AndAlso parentForm.Modal = True Then
                        entityViewer.ShowDialog(parentForm)
                    Else
                        entityViewer.Show(Nothing)
                    End If
                End If
            End If
        Catch ex As Exception
            ' The message shows the plug-in's assembly and class names next to the error text to
            ' help identify which viewer failed.
            ExceptionManager.Publish(ex)
            ZalleviaMessageBox.Show(Constants.ViewerFailureMessage(EntityName), ex.Message + Constants.vbNewLine + TopLevelPlugin.AssemblyName + Constants.COLON + TopLevelPlugin.ClassName, Constants.MessageBoxCaption())
        End Try
    End Sub

    ''' <summary>
    ''' Overload for an already-built business object. The permission rules are the same but use
    ''' GE.RecordID. Both the template host and the plug-in viewer are always shown as dialogs here,
    ''' and errors are only shown to the user.
    ''' </summary>
    Private Sub DisplayEntityRecordInternal(ByVal GE As MitaNexBase, ByVal UseObjectViewer As Boolean, ByVal parentForm As Form)
        Dim TopLevelPlugin As EntityPlugIn

        Try
            'first check some basic permissions before allowing the view of this entity record in the viewer
            If GE.RecordID > 0 Then
                If Me.GetPermissions.Read <> EntityPermissionType.Allow Then
                    ZalleviaMessageBox.Show(Constants.RecordPermissionDeniedMessage(Me.EntityName, "Read"))
                    Exit Sub
                End If
            End If
            ' A RecordID of 0 or below marks the object as unsaved, so Create permission is
            ' required.
            If GE.RecordID <= 0 Then
                If Me.GetPermissions.Create <> EntityPermissionType.Allow Then
                    ZalleviaMessageBox.Show(Constants.RecordPermissionDeniedMessage(Me.EntityName, "Create"))
                    Exit Sub
                End If
            End If

            ' The object viewer is the only path here that can open modeless.
            If UseObjectViewer = True Then
                Dim Viewer As IZalleviaObjectViewer
                Viewer = CType(System.Activator.CreateInstance(Constants.IAPTIFY_OBJECTVIEWER_ASSEMBLY, Constants.IAPTIFY_OBJECTVIEWER_CLASS).Unwrap(), IZalleviaObjectViewer)

                ' The object viewer's dialog call receives the parent form only on this path.
                If Not parentForm Is Nothing AndAlso parentForm.Modal = True Then
                    Viewer.ShowDialog(GE, parentForm)
                Else
                    Viewer.Show(GE)
                End If
            Else
                'otherwise we can either use the Viewer from the Entity Plugin, OR just the default Form shell

                Dim strFormName As String = Me.EntityName + PERIOD
                TopLevelPlugin = GetEntityPlugIn(EntityPlugInType.Viewer, True)
                If TopLevelPlugin.AssemblyName = EMPTY_STRING OrElse TopLevelPlugin.ClassName = EMPTY_STRING Then
                    If TopLevelPlugin.AssemblyName <> EMPTY_STRING OrElse TopLevelPlugin.ClassName <> EMPTY_STRING Then
                        Throw New ZalleviaEntityPlugInMissingDataException(Me.EntityName, EntityPlugInType.Viewer, TopLevelPlugin.AssemblyName, TopLevelPlugin.ClassName)
                    Else
                        'no plugin defined, so use the template form -- ZalleviaTopLevelViewer
                        Dim auth As IZalleviaFormTemplateHost = FormTemplateHostCache.GetFormTemplateHost(mUserCredentials)
                        ' The host is configured with this instance's credentials before it is
                        ' given the object.
                        auth.Config(mUserCredentials)
                        ' Shown modally even when parentForm is Nothing.
                        auth.TopLevelEntityShowDialog(GE, parentForm)
                    End If
                Else
                    'plugin defined, so create new instance of it
                    Dim strAssemblyName As String = TopLevelPlugin.AssemblyName
                    Dim strClassName As String = TopLevelPlugin.ClassName

                    'Instantiate the class 
                    Dim entityViewer As IZalleviaTopLevelViewer
                    ' The plug-in is configured with the business object itself rather than a form
                    ' name.
                    entityViewer = CType(System.Activator.CreateInstance(strAssemblyName, strClassName).Unwrap(), IZalleviaTopLevelViewer)
                    entityViewer.Config(GE)

                    'display the form dialog
                    entityViewer.ShowDialog(parentForm)
                End If
            End If
        Catch ex As Exception
            ' A failure to show the record is reported here and the method returns normally.
            ZalleviaMessageBox.Show(Constants.ViewerFailureMessage(EntityName), ex.Message + Constants.vbNewLine + TopLevelPlugin.AssemblyName + Constants.COLON + TopLevelPlugin.ClassName, Constants.MessageBoxCaption())
        End Try

    End Sub

    ''' <summary>
    ''' Object-based overloads default to UseObjectViewer False and no parent form.
    ''' </summary>
    Public Sub DisplayEntityRecord(ByVal GE As MitaNexBase)
        DisplayEntityRecord(GE, False, Nothing)
    End Sub

    Public Sub DisplayEntityRecord(ByVal GE As MitaNexBase, ByVal UseObjectViewer As Boolean)
        DisplayEntityRecord(GE, UseObjectViewer, Nothing)
    End Sub

    ''' <summary>
    ''' Rejects a Nothing object up front, since the internal routine reads GE.RecordID straight
    ''' away.
    ''' </summary>
    Public Sub DisplayEntityRecord(ByVal GE As MitaNexBase, ByVal UseObjectViewer As Boolean, ByVal parentForm As Form)
        If GE Is Nothing Then Throw New ArgumentNullException("GE")

        Me.DisplayEntityRecordInternal(GE, UseObjectViewer, parentForm)
    End Sub

    Public Function DisplayEntityRecordDialog(ByVal GE As MitaNexBase) As System.Windows.Forms.DialogResult

        Return DisplayEntityRecordDialog(GE, False, Nothing)
    End Function

    Public Function DisplayEntityRecordDialog(ByVal GE As MitaNexBase, ByVal UseObjectViewer As Boolean) As System.Windows.Forms.DialogResult

        Return DisplayEntityRecordDialog(GE, UseObjectViewer, Nothing)
    End Function

    ''' <summary>
    ''' Like DisplayEntityRecord for a business object, but returns the dialog's result to the
    ''' caller.
    ''' </summary>
    Public Function DisplayEntityRecordDialog(ByVal GE As MitaNexBase, ByVal UseObjectViewer As Boolean, ByVal parentForm As Form) As System.Windows.Forms.DialogResult
        If GE Is Nothing Then Throw New ArgumentNullException("GE")

        Return DisplayEntityRecordDialogInternal(GE, UseObjectViewer, parentForm)
    End Function

    ''' <summary>
    ''' Returns the result of whichever dialog is shown. A permission denial or a caught error falls
    ''' out of the function with the default DialogResult, which is None.
    ''' </summary>
    Private Function DisplayEntityRecordDialogInternal(ByVal GE As MitaNexBase, ByVal UseObjectViewer As Boolean, ByVal parentForm As Form) As System.Windows.Forms.DialogResult
        Dim TopLevelPlugin As EntityPlugIn

        Try
            'first check some basic permissions before allowing the view of this entity record in the viewer
            If GE.RecordID > 0 Then
                If Me.GetPermissions.Read <> EntityPermissionType.Allow Then
                    ZalleviaMessageBox.Show(Constants.RecordPermissionDeniedMessage(Me.EntityName, "Read"))
                    ' Exit Function with no Return value yields DialogResult.None, so callers can
                    ' tell that no dialog was shown.
                    Exit Function
                End If
            End If
            If GE.RecordID <= 0 Then
                If Me.GetPermissions.Create <> EntityPermissionType.Allow Then
                    ZalleviaMessageBox.Show(Constants.RecordPermissionDeniedMessage(Me.EntityName, "Create"))
                    Exit Function
                End If
            End If

            If UseObjectViewer = True Then
                Dim Viewer As IZalleviaObjectViewer
                Viewer = CType(System.Activator.CreateInstance(Constants.IAPTIFY_OBJECTVIEWER_ASSEMBLY, Constants.IAPTIFY_OBJECTVIEWER_CLASS).Unwrap(), IZalleviaObjectViewer)

                ' With the object viewer, the viewer's own ShowDialog result is passed back.
                Return Viewer.ShowDialog(GE, parentForm)
            Else
                'otherwise we can either use the Viewer from the Entity Plugin, OR just the default Form shell

                Dim strFormName As String = Me.EntityName + PERIOD
                TopLevelPlugin = GetEntityPlugIn(EntityPlugInType.Viewer, True)
                If TopLevelPlugin.AssemblyName = EMPTY_STRING OrElse TopLevelPlugin.ClassName = EMPTY_STRING Then
                    If TopLevelPlugin.AssemblyName <> EMPTY_STRING OrElse TopLevelPlugin.ClassName <> EMPTY_STRING Then
                        Throw New ZalleviaEntityPlugInMissingDataException(Me.EntityName, EntityPlugInType.Viewer, TopLevelPlugin.AssemblyName, TopLevelPlugin.ClassName)
                    Else
                        'no plugin defined, so use the template form -- ZalleviaTopLevelViewer
                        Dim auth As IZalleviaFormTemplateHost = FormTemplateHostCache.GetFormTemplateHost(mUserCredentials)
                        auth.Config(mUserCredentials)
                        ' The template host's dialog result is returned directly.
                        Return auth.TopLevelEntityShowDialog(GE, parentForm)
                    End If
                Else
                    'plugin defined, so create new instance of it
                    Dim strAssemblyName As String = TopLevelPlugin.AssemblyName
                    Dim strClassName As String = TopLevelPlugin.ClassName

                    'Instantiate the class 
                    Dim entityViewer As IZalleviaTopLevelViewer
                    entityViewer = CType(System.Activator.CreateInstance(strAssemblyName, strClassName).Unwrap(), IZalleviaTopLevelViewer)
                    entityViewer.Config(GE)

                    'display the form dialog
                    Return entityViewer.ShowDialog(parentForm)
                End If
            End If
        Catch ex As Exception
            ' Errors are published and shown, then the function ends with DialogResult.None.
            ExceptionManager.Publish(ex)
            ZalleviaMessageBox.Show(Constants.ViewerFailureMessage(EntityName), ex.Message + Constants.vbNewLine + TopLevelPlugin.AssemblyName + Constants.COLON + TopLevelPlugin.ClassName, Constants.MessageBoxCaption())
        End Try

    End Function

    ''' <summary>
    ''' The shorter overloads pass an empty command string, which the internal routine replaces with
    ''' a default.
    ''' </summary>
    Public Function DisplaySubTypeEntityRecordDialog(ByVal subTypeGE As MitaNexBase, ByVal Caption As String) As System.Windows.Forms.DialogResult
        Return DisplaySubTypeEntityRecordDialog(subTypeGE, EMPTY_STRING, Caption, Nothing)
    End Function

    Public Function DisplaySubTypeEntityRecordDialog(ByVal subTypeGE As MitaNexBase, ByVal Caption As String, ByVal parentForm As Form) As System.Windows.Forms.DialogResult
        Return DisplaySubTypeEntityRecordDialog(subTypeGE, EMPTY_STRING, Caption, parentForm)
    End Function

    Public Function DisplaySubTypeEntityRecordDialog(ByVal subTypeGE As MitaNexBase, ByVal CmdString As String, ByVal Caption As String) As System.Windows.Forms.DialogResult
        Return DisplaySubTypeEntityRecordDialog(subTypeGE, CmdString, Caption, Nothing)
    End Function

    ''' <summary>
    ''' Rejects a Nothing subtype object before its sequence field is read.
    ''' </summary>
    Public Function DisplaySubTypeEntityRecordDialog(ByVal subTypeGE As MitaNexBase, ByVal CmdString As String, ByVal Caption As String, ByVal parentForm As Form) As System.Windows.Forms.DialogResult
        If subTypeGE Is Nothing Then Throw New ArgumentNullException("subTypeGE")

        Return DisplaySubTypeEntityRecordDialogInternal(subTypeGE, CmdString, Caption, parentForm)
    End Function

    ''' <summary>
    ''' Shows a subtype record in a dialog. Whether the record is new or existing is decided from
    ''' the parent subtype's sequence field rather than from RecordID. Any failure is published,
    ''' reported, and returned as DialogResult.Abort.
    ''' </summary>
    Private Function DisplaySubTypeEntityRecordDialogInternal(ByVal subTypeGE As MitaNexBase, ByVal CmdString As String, ByVal Caption As String, Optional ByVal parentForm As Form = Nothing) As System.Windows.Forms.DialogResult
        Dim TopLevelPlugin As EntityPlugIn

        Try
            'first check some basic permissions before allowing the view of this entity record in the viewer
            If IsNumeric(subTypeGE.GetValue(subTypeGE.ParentSubType.SequenceField)) AndAlso CInt(subTypeGE.GetValue(subTypeGE.ParentSubType.SequenceField)) > 0 Then
                ' A sequence value that is numeric and above 0 marks an existing subtype row, so
                ' Read must be Allow.
                If Me.GetPermissions.Read <> EntityPermissionType.Allow Then
                    ZalleviaMessageBox.Show(Constants.RecordPermissionDeniedMessage(Me.EntityName, "Read"))
                    Exit Function
                End If
            End If
            ' A non-numeric or non-positive sequence value marks a new row and requires Create;
            ' the two conditions are exact complements.
            If Not IsNumeric(subTypeGE.GetValue(subTypeGE.ParentSubType.SequenceField)) OrElse CInt(subTypeGE.GetValue(subTypeGE.ParentSubType.SequenceField)) <= 0 Then
                If Me.GetPermissions.Create <> EntityPermissionType.Allow Then
                    ZalleviaMessageBox.Show(Constants.RecordPermissionDeniedMessage(Me.EntityName, "Create"))
                    Exit Function
                End If
            End If

            'Two options here: either use the Viewer from the Entity Plugin, OR just the default Form shell
            TopLevelPlugin = GetEntityPlugIn(EntityPlugInType.Viewer, True)
            ' An empty command string becomes the parent business object's entity name followed by
            ' PERIOD.
            If CmdString = EMPTY_STRING Then
                CmdString = subTypeGE.ParentGE.EntityName + PERIOD
            End If
            ' The usual plug-in rule applies: both names empty means the template host, exactly
            ' one empty raises an error, and both set means the plug-in is instantiated.
            If TopLevelPlugin.AssemblyName = EMPTY_STRING OrElse TopLevelPlugin.ClassName = EMPTY_STRING Then
                If TopLevelPlugin.AssemblyName <> EMPTY_STRING OrElse TopLevelPlugin.ClassName <> EMPTY_STRING Then
                    Throw New ZalleviaEntityPlugInMissingDataException(Me.EntityName, EntityPlugInType.Viewer, TopLevelPlugin.AssemblyName, TopLevelPlugin.ClassName)
                Else
                    'no plugin defined, so use the template form -- ZalleviaTopLevelViewer
                    Dim auth As IZalleviaFormTemplateHost = FormTemplateHostCache.GetFormTemplateHost(mUserCredentials)
                    auth.Config(mUserCredentials)
                    Return auth.SubTypeEntityShowDialog(CmdString, Caption, subTypeGE, parentForm)
                End If
            Else
                'plugin defined, so create new instance of it
                Dim strAssemblyName As String = TopLevelPlugin.AssemblyName
                Dim strClassName As String = TopLevelPlugin.ClassName

                'Instantiate the class 
                Dim entityViewer As IZalleviaSubTypeViewer
                ' A viewer plugin used for subtypes must implement IZalleviaSubTypeViewer. A class
                ' implementing only the top-level viewer interface fails the cast and ends in the
                ' Abort path.
                entityViewer = CType(System.Activator.CreateInstance(strAssemblyName, strClassName).Unwrap(), IZalleviaSubTypeViewer)
                ' The plug-in gets the subtype object, the command string and the caption in one
                ' Config call before it is shown.
                entityViewer.Config(subTypeGE, CmdString, Caption)

                'display the form dialog
                Return entityViewer.ShowDialog(parentForm)
            End If

        Catch ex As Exception
            ExceptionManager.Publish(ex)
            ZalleviaMessageBox.Show(CultureUtility.GetCultureLocal("The subTypeGE parameter must be a record in the Zallevia SQL Server database in order to use this method.", "TheSubTypeGEParamMustBeRecord", mUserCredentials), ex.Message + Constants.vbNewLine + TopLevelPlugin.AssemblyName + Constants.COLON + TopLevelPlugin.ClassName, CultureUtility.GetCultureLocal("ValroVan", "ValroVan", mUserCredentials))
            ' Abort distinguishes a failure from None, which this method returns after a
            ' permission denial.
            Return Windows.Forms.DialogResult.Abort
        End Try

    End Function

    ''' <summary>
    ''' Shows the properties form with no owner.
    ''' </summary>
    Public Sub DisplayEntityProperties()
        DisplayEntityProperties(Nothing)
    End Sub

    ''' <summary>
    ''' Opens the properties form for this entity's ID modally.
    ''' </summary>
    Public Sub DisplayEntityProperties(ByVal ParentForm As Form)
        Dim frm As New EntityPropertiesForm()
        frm.Config(Me.Application, EntityID)
        ' ShowDialog blocks until the properties form closes.
        frm.ShowDialog(ParentForm)
    End Sub

    ''' <summary>
    ''' The short overloads pass Nothing for the parent form and the two enum parameters, which
    ''' gives those enums their zero value.
    ''' </summary>
    Public Function DisplayEntityFindDialog(ByVal SearchString As String, ByVal HiddenFilter As String, ByRef DisplayName As String) As Long
        Return DisplayEntityFindDialog(SearchString, HiddenFilter, DisplayName, Nothing, Nothing, Nothing)
    End Function

    Public Function DisplayEntityFindDialog(ByVal SearchString As String, ByVal HiddenFilter As String, ByRef DisplayName As String, ByVal ParentForm As Form) As Long
        Return DisplayEntityFindDialog(SearchString, HiddenFilter, DisplayName, ParentForm, Nothing, Nothing)
    End Function

    ''' <summary>
    ''' Returns the ID of the record that was found, or -1 if the dialog is cancelled. DisplayName
    ''' is set only when a record is chosen through the dialog; on the FindByName path it is passed
    ''' by reference to the find object.
    ''' </summary>
    Public Function DisplayEntityFindDialog(ByVal SearchString As String, ByVal HiddenFilter As String, ByRef DisplayName As String, ByVal ParentForm As Form, ByVal SearchType As Zallevia.Framework.Application.SearchType, ByVal ExecuteSearchImmediately As ExecuteSearchImmediately) As Long
        Dim f As GenericFindBase
        ' The find object comes from the Find plug-in, or the generic find class when none is
        ' configured, as set up by GetFindObject.
        f = Me.GetFindObject(FindMode.FindMode)

        ' Non-blank search text skips the dialog and searches by the trimmed name. Text made only
        ' of spaces counts as blank and opens the dialog.
        If Len(Trim(SearchString)) <> 0 Then
            Return f.FindByName(Trim(SearchString), DisplayName, HiddenFilter, ParentForm, CType(SearchType, Zallevia.Framework.Application.SearchType))
        Else
            'show the diaglog here
            If f.ShowDialog(HiddenFilter, ParentForm, CType(SearchType, Zallevia.Framework.Application.SearchType), CType(ExecuteSearchImmediately, Zallevia.Framework.Application.ExecuteSearchImmediately)) = Windows.Forms.DialogResult.OK Then
                ' The selected name is copied out before the ID is returned.
                DisplayName = f.SelectedName
                Return f.SelectedID()
            Else
                ' Cancelling or closing the dialog without OK yields -1 and leaves DisplayName
                ' unchanged.
                Return -1
            End If
        End If
    End Function
    ''' <summary>
    ''' Lazily built once per instance for this entity's ID and reused after that.
    ''' </summary>
    Public ReadOnly Property EntityAttributes() As EntityAttributes
        Get
            If mAttributes Is Nothing Then
                mAttributes = New EntityAttributes(mUserCredentials, EntityID)
            End If
            Return mAttributes
        End Get
    End Property

    ''' <summary>
    ''' Lazily loaded plug-in list. GetEntityPlugIn looks up plug-ins by type name in this
    ''' collection.
    ''' </summary>
    Public ReadOnly Property EntityPlugIns() As EntityPlugIns
        Get
            If mPlugIns Is Nothing Then
                mPlugIns = New EntityPlugIns(mUserCredentials, EntityID)
            End If
            Return mPlugIns
        End Get
    End Property
    ''' <summary>
    ''' Each overload creates a new dependencies object on every call and passes the remaining
    ''' arguments through; nothing is cached.
    ''' </summary>
    Public Function GetEntityDependencies(ByVal RecordID As Long) As EntityDependenciesBase
        Return GetEntityDependencies(RecordID, EMPTY_STRING)
    End Function
    ''' <summary>
    ''' Passes the given transaction ID through, where the shorter overload passed an empty one.
    ''' </summary>
    Public Function GetEntityDependencies(ByVal RecordID As Long, ByVal TransactionID As String) As EntityDependenciesBase
        Return New EntityDependencies(mApp, Me.EntityName, RecordID, TransactionID)
    End Function

    Public Function GetEntityDependencies(ByVal RecordID As Long, ByVal TransactionID As String, ByVal DependenciesTableName As String) As EntityDependenciesBase
        Return New EntityDependencies(mApp, Me.EntityName, RecordID, TransactionID, DependenciesTableName)
    End Function

    Public Function GetEntityDependencies(ByVal RecordID As Long, ByVal TransactionID As String, ByVal ExcludeForeignKeys As Boolean, ByVal DependenciesTableName As String) As EntityDependenciesBase
        Return New EntityDependencies(mApp, Me.EntityName, RecordID, TransactionID, ExcludeForeignKeys, DependenciesTableName)
    End Function

    Public Function GetEntityDependencies(ByVal RecordID As Long, ByVal TransactionID As String, ByVal ExcludeForeignKeys As Boolean, ByVal OnlyExistenceCheck As Boolean, ByVal DependenciesTableName As String) As EntityDependenciesBase
        Return New EntityDependencies(mApp, Me.EntityName, RecordID, TransactionID, ExcludeForeignKeys, OnlyExistenceCheck, DependenciesTableName)
    End Function

    ''' <summary>
    ''' Converts the enum to its type text and delegates to the string overload.
    ''' </summary>
    Public Function GetEntityPlugIn(ByVal PlugInType As EntityPlugInType, ByVal DownloadObject As Boolean) As EntityPlugIn
        Dim PlugInTypeName As String
        ' The text form of the enum value is the key used to look up the plug-in collection.
        PlugInTypeName = Constants.EntityPlugInTypeText(PlugInType)
        Return GetEntityPlugIn(PlugInTypeName, DownloadObject)
    End Function

    ''' <summary>
    ''' Returns the plug-in record registered under PlugInTypeName. When there is none, it returns a
    ''' blank record, which callers read as "no plug-in" because both names are empty.
    ''' </summary>
    Public Function GetEntityPlugIn(ByVal PlugInTypeName As String, ByVal DownloadObject As Boolean) As EntityPlugIn
        Dim epi As EntityPlugIn
        ' A missing type gives PlugInType Other, ObjectTypeID -1 and empty names, not Nothing, so
        ' callers never need a null check.
        If EntityPlugIns.IndexOf(PlugInTypeName) = -1 Then
            epi.PlugInType = EntityPlugInType.Other
            epi.ObjectName = EMPTY_STRING
            epi.ObjectTypeID = -1
            epi.AssemblyName = EMPTY_STRING
            epi.ClassName = EMPTY_STRING
        Else
            epi = EntityPlugIns(PlugInTypeName)
            ' Downloading asks the object repository to fetch the plug-in's object by name before
            ' the caller instantiates its class.
            If DownloadObject = True Then
                Try
                    ' An empty result from the repository is turned into an exception so that it
                    ' is published like any other failure.
                    If Me.AOR.RetrieveObjectByName(epi.ObjectName) = EMPTY_STRING Then
                        Throw New ValroVanException(String.Format(CultureUtility.GetCultureLocal("An error occurred while retrieving the object repository object named ""{0}""", "AnErrorOccurredRetrievingTheObjRepObject", mUserCredentials), epi.ObjectName))
                    End If
                Catch ex As Exception
                    ' Download errors are only published. The plug-in record is still returned,
                    ' and the caller goes on to instantiate it.
                    ExceptionManager.Publish(ex)
                End Try
            End If
        End If
        Return epi
    End Function
    ''' <summary>
    ''' Counts matching rows in the base view for the given record ID and converts the scalar result
    ''' to Boolean. A missing or DBNull result, or any error, gives False.
    ''' </summary>
    Public Overridable Function EntityRecordExists(ByVal RecordID As Long) As Boolean
        Try
            Dim sSQL As String
            Dim objRetVal As Object
            ' The record ID is a Long formatted into the text, so only digits and a possible minus
            ' sign enter the SQL.
            sSQL = SELECT_KEYWORD + Constants.SPACE + COUNT_FUNCTION + Constants.SPACE + _
                             FIELD_ALL + Constants.SPACE + FROM_KEYWORD + Constants.SPACE + _
                             BaseDatabase + Constants.DOT + BaseView + Constants.SPACE + _
                             WHERE_KEYWORD + Constants.SPACE + RECORDID_PARAM + Constants.EQUALS + RecordID.ToString + _
                             Constants.SPACE + AND_KEYWORD + Constants.SPACE + Constants.OPENBRACKET + Environment.NewLine + _
                             SELECT_KEYWORD + Constants.SPACE + COUNT_FUNCTION + Constants.SPACE + _
                             FIELD_ALL + Constants.SPACE + FROM_KEYWORD + Constants.SPACE + _
                             BaseDatabase + Constants.DOT + BaseView + Constants.SPACE + _
                             WHERE_KEYWORD + Constants.SPACE + RECORDID_PARAM + Constants.EQUALS + RecordID.ToString + _
                             Constants.SPACE + ") > 0 "

            ' This call uses the data layer's configured cache settings, whereas the permission
            ' queries pass Refresh.
            objRetVal = mDataAction.ExecuteScalar(sSQL, IZalleviaDataAction.DSLCacheSetting.UseDSL_CacheSettings)
            ' A missing or null scalar is reported as "no record" rather than causing a conversion
            ' error.
            If objRetVal Is Nothing OrElse IsDBNull(objRetVal) = True Then
                'no record returned - this is not suppose to happen so return false
                Return False
            Else
                'A record with this id exists (presumed)
                Return CType(objRetVal, Boolean)
            End If
        Catch ex As Exception
            ' The entity name and record ID are attached to the published error so that the
            ' failing lookup can be identified.
            Dim p As New System.Collections.Specialized.NameValueCollection(1)
            p.Add("Entity", Me.EntityName)
            p.Add("RecordID", RecordID.ToString)
            ExceptionManager.Publish(ex, p)
            Return False ' Assume failure
        End Try
    End Function
    ''' <summary>
    ''' Lazily built once per instance from the application and entity ID.
    ''' </summary>
    Public Function EntityActions() As EntityActions
        If mActions Is Nothing Then
            mActions = New EntityActions(Me.Application, EntityID)
        End If
        Return mActions
    End Function
    ''' <summary>
    ''' Builds the find object for this entity. It uses the Find plug-in if one is configured, the
    ''' generic find type when both plug-in names are empty, and raises an error when only one name
    ''' is set.
    ''' </summary>
    Public Function GetFindObject(ByVal Mode As FindMode) As GenericFindBase
        Dim assemb As String
        Dim cls As String
        Dim f As GenericFindBase

        Dim epi As EntityPlugIn
        epi = GetEntityPlugIn(EntityPlugInType.Find, True)
        ' Same three-way rule as the viewer and entity plug-ins, applied to the Find plug-in type.
        If epi.AssemblyName = EMPTY_STRING OrElse epi.ClassName = EMPTY_STRING Then
            If epi.AssemblyName <> EMPTY_STRING OrElse epi.ClassName <> EMPTY_STRING Then
                Throw New ZalleviaEntityPlugInMissingDataException(Me.EntityName, EntityPlugInType.Find, epi.AssemblyName, epi.ClassName)
            Else
                assemb = Constants.GENERIC_FIND_ASSEMBLY
                cls = Constants.GENERIC_FIND_TYPE
            End If
        Else
            assemb = epi.AssemblyName
            cls = epi.ClassName
        End If
        ' Whichever class is chosen must derive from GenericFindBase, or the cast throws.
        f = CType(System.Activator.CreateInstance(assemb, cls).Unwrap(), GenericFindBase)
        ' The find object is configured before it is returned, so callers can call FindByName or
        ' ShowDialog on it immediately.
        f.Config(mUserCredentials, EntityName, Mode)
        Return f
    End Function

    ''' <summary>
    ''' Exposes the same metadata object used internally, not a copy.
    ''' </summary>
    Public ReadOnly Property EntityMetaData() As EntityLevelMetaData
        Get
            Return mEntity
        End Get
    End Property

    ''' <summary>
    ''' Returns the icon value from the entity's metadata unchanged.
    ''' </summary>
    Public ReadOnly Property Icon() As String
        Get
            Return mEntity.Icon
        End Get
    End Property
#End Region

End Class
