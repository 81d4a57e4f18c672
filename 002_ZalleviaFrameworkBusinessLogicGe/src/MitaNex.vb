Imports System.Runtime.Serialization
Imports System.Text
Imports Zallevia.Framework.DataServices
Imports Zallevia.Framework.Application
Imports Zallevia.Framework.BusinessLogic
Imports Zallevia.Framework.BusinessLogic.ProcessPipeline
Imports Zallevia.Framework.Licensing
Imports Zallevia.Framework.ExceptionManagement


<Serializable()> _
Partial Public Class MitaNex
    Inherits Zallevia.Framework.BusinessLogic.GenericEntity.MitaNexBase
    Implements ISerializable


#Region "DataMembers-Members associated with entity metadata, application, datal layer for actions, etc."
    Private _entityMetaData As EntityLevelMetaData
    Private _application As Zallevia.Framework.Application.ZalleviaApplication
    Private _dataAction As Zallevia.Framework.DataServices.DataAction
    Private _entityInfo As EntityInfo
    Private _eventFire As ZalleviaEventFire
    Private _userCredentials As UserCredentials
    Private _entityPermissions As Zallevia.Framework.Application.EntityPermissions
    Private _deleteStarted As Boolean
    Private _isCreatePending As Boolean
    Private _isCompleted As Boolean = False
    Private _loadedRecordVersion As Long = 0
    Private _hasDuplicates As Boolean
    Private _duplicateIds() As Long
    Private _dataFields As ZalleviaDataFieldsBase
    Private _fieldsCopy As ZalleviaDataFieldsBase
    Private _subTypeList As ZalleviaSubTypes
    Protected m_sTempRecordChangeXML As String
    Protected m_sTempRecordChangeString As String
#End Region

#Region " Embedded Objects needing RecordIDs "

    Private _disconnectedObjects As List(Of System.Collections.Generic.KeyValuePair(Of String, Long))
    Private _embeddedObjects As List(Of MitaNexBase)

    Private _cachePath As String = ""
    Protected ObjectDataForTransactionRollback As String = ""            'transient field. Holds data Prior to current tranaction. This is used for maitaining history records
    Protected InEditMode As Boolean = False
    Private _latestRecordVersion As Long = 0
    Protected Const m_c_GESerializationConstant As String = "_GE_Object_Data"
    Private _licenseManager As Licensing5Manager
    Private _saveStage As Integer = 0
    Private _extenderList As ExtenderObjectList

    ''' <summary>
    ''' Provides indexed access to embedded objects needing record id collection
    ''' </summary>
    ''' <param name="CreateIfNothing">If not found, create a new collection</param>
    Default Overrides ReadOnly Property EmbeddedObjectsNeedingRecordID(ByVal CreateIfNothing As Boolean) As List(Of MitaNexBase)
        Get
            ' Returns Nothing when no list exists and CreateIfNothing is False. Callers must
            ' check before iterating.
            If Me._embeddedObjects Is Nothing Then
                If CreateIfNothing Then
                    Me._embeddedObjects = New List(Of MitaNexBase)
                Else
                    'No Embedded Objects Exist
                    Return Nothing
                End If
            End If

            Return Me._embeddedObjects
        End Get
    End Property

    ''' <summary>
    ''' This property points to the original DisconnectedEmbeddedObjects to avoid unneeded duplicates with sub-types.  This is a key-value pair list for original values for object being deleted
    ''' </summary>
    ''' <remarks>If the GE is a sub-type, calls will walk the subtype chain till the base GE has the collection, so DEO's are not lost on with sub-types</remarks>
    Public Overrides ReadOnly Property DisconnectedEmbeddedObjects() As List(Of System.Collections.Generic.KeyValuePair(Of String, Long))
        Get
            'If there's no parent GE, then we are it...if there is one, it points to it's list, so we don't have to move them around all the time
            If Me.SubTypeLevel = 0 Then
                If _disconnectedObjects Is Nothing Then
                    Me._disconnectedObjects = New List(Of System.Collections.Generic.KeyValuePair(Of String, Long))

                End If
                Return Me._disconnectedObjects
            Else
                ' Subtypes never use their own list. Every level returns the base GE's list,
                ' so disconnected objects recorded at any level end up in one place.
                Return ParentGE.DisconnectedEmbeddedObjects
            End If

        End Get
    End Property

    ''' <summary>
    ''' Only the base GE's _disconnectedObjects is ever read, so clearing it on a subtype has no
    ''' effect on the shared list.
    ''' </summary>
    Protected Overrides Sub ResetEmbeddedObjectLists()
        'Just clear to null, get will re-create as needed
        Me._disconnectedObjects = Nothing
        Me._embeddedObjects = Nothing
    End Sub 'ResetEmbeddedObjectLists

#End Region

    Public Sub New()
    End Sub

#Region "Serialization Methods"

    Public Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        MyBase.New(info, context)
        Try
            Dim sName As String
            Dim objUC As UserCredentials
            'Entity created owner of new Entity object
            sName = info.GetString("EntityName")
            objUC = CType(info.GetValue("UserCredentials", GetType(UserCredentials)), UserCredentials)
            ' Config must run before Load so that metadata and fields exist. The key read here
            ' must match the key written in GetObjectData.
            Me.Config(objUC, sName)
            'call the method to Load data from the object data read from the Stream
            Me.Load(StringDecoder.Decode("ᓥ") & info.GetString(StringDecoder.Decode("ᓈᒰᒮᓈᒸᓋᓓᓎᓌᓝᓈᒭᓊᓝᓊ")))
        Catch ex As Exception
            Zallevia.Framework.ExceptionManagement.ExceptionManager.Publish(ex)
            Throw ex
        End Try
    End Sub

    '
    'Implements the Get Object data to serialize the data to the passed info store
    '
    Public Overridable Overloads Sub GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext) Implements ISerializable.GetObjectData
        ' The object data is stored under the same key the deserialising constructor reads. If
        ' the two keys differ, the object cannot be rebuilt.
        info.AddValue(StringDecoder.Decode("ᓈᒰᒮᓈᒸᓋᓓᓎᓌᓝᓈᒭᓊᓝᓊ"), Me.GetObjectData(False))
        info.AddValue("EntityName", Me.EntityName)
        info.AddValue("UserCredentials", Me.UserCredentials)
    End Sub

#End Region
#Region "Public Methods and Properties"


    Public Overrides Sub Config(ByVal UserCredentials As Framework.DataServices.UserCredentials, ByVal EntityName As String, ByVal RecordID As Long)
        'Call default Config
        MyBase.Config(UserCredentials, EntityName, RecordID)
        InitializeEntity()
    End Sub

    Public Overrides Sub Config(ByVal subType As ZalleviaSubTypeBase, ByVal RecordID As Long)
        MyBase.Config(subType, RecordID)
        InitializeEntity()
    End Sub

    ''' <summary>
    ''' The order matters. Metadata, entity info and entity permissions must exist before
    ''' LoadFields reads them, and _dataAction must exist before LoadSubTypes queries.
    ''' </summary>
    Private Sub InitializeEntity()
        _entityMetaData = MetadataSingleton.Instance().EntityMetaData(EntityName, UserCredentials)
        _application = New Zallevia.Framework.Application.ZalleviaApplication(UserCredentials)
        _entityInfo = _application.Entity(EntityName)
        'Create the data action object
        _dataAction = New Zallevia.Framework.DataServices.DataAction(UserCredentials)
        _userCredentials = UserCredentials
        _licenseManager = New Licensing5Manager(_userCredentials)

        _entityPermissions = _entityInfo.GetPermissions()
        'Call the Fields method to fill the collection
        If Fields.Count = 0 Then
            LoadFields(FieldLevelSecurity)
        End If
        LoadSubTypes() 'this will create the subtype collection once.  If we are cloning a sub-type, the base GE will have it's subtype collection populated on 
        'it's own so that point forward the collection will always be there.  We can simply not clone it.
        If RecordID <= 0 Then
            'If this is a base GE, NewRecord will be called here via the load that will automatically call NewRecord, otherwise call NewRecord yourself
            'Don't call NewRecord if there was a failure in the above Load.  You never want to call NewRecord as part of a parent GE with subtypes, it will 
            'impact the subtype when you only want to impact the parent GE
            If Me.SubTypeLevel = 0 Then NewRecord()
        ElseIf RecordID > 0 Then
            ' Load covers the rest of the setup for an existing record. NewRecord is called
            ' only on a base GE without a record, so a parent GE never resets its subtypes.
            Load(RecordID) 'this handles all the following... so don't do it twice (it would actually fail because the first call would delete them)
        End If

        _extenderList = Nothing

    End Sub

    ''' <summary>
    ''' The ID field never becomes a data field. With field-level security, a field absent from
    ''' the permission list gets neither read nor edit. Without it, edit is granted when the
    ''' entity allows either Edit or Create.
    ''' </summary>
    Private Sub LoadFields(ByVal LoadPermissions As Boolean)
        Dim f As ZalleviaDataField
        If Fields.Count = 0 Then 'create an ZalleviaDataFields even if there are no Fields
            Dim perms As EntityFieldPermissions = Nothing
            Dim fieldPerm As EntityFieldPermission
            If LoadPermissions Then
                perms = _entityInfo.GetFieldPermissions()
            End If
            For Each md As Zallevia.Framework.BusinessLogic.EntityFieldMetaData In _entityMetaData.Fields
                If md.Name <> "ID" Then
                    f = New ZalleviaDataField(Me, md.Name)
                    If LoadPermissions Then
                        If perms.IndexOf(f.Name) = -1 Then
                            f.SetUserPermissions(False, False)
                        Else
                            fieldPerm = perms.Item(f.Name)
                            f.SetUserPermissions(fieldPerm.Read = EntityPermissionType.ptReadOK, fieldPerm.Edit = EntityPermissionType.ptReadOK)
                        End If
                    Else
                        f.SetUserPermissions((_entityPermissions.Read = EntityPermissionType.ptReadOK), (_entityPermissions.Edit = EntityPermissionType.ptReadOK) OrElse (_entityPermissions.Create = EntityPermissionType.ptReadOK))
                    End If
                    Fields.Add(f, f.Name)
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' The collection is created once and filled only while it is empty. Each row's Name
    ''' becomes the key, so repeated calls do not add subtypes twice.
    ''' </summary>
    Private Sub LoadSubTypes()
        If _subTypeList Is Nothing Then
            _subTypeList = New ZalleviaSubTypes(Me)
        End If

        If _subTypeList.Count = 0 Then
            Dim dt As DataTable
            Dim sSQL As String
            Dim objSubType As ZalleviaSubTypeBase
            Dim drRow As DataRow

            sSQL = UserCredentials.EntitiesDatabase & StringDecoder.Decode("ᒗᓍᓋᓘᒗᓜᓙᒰᓎᓝᒼᓞᓋᒽᓢᓙᓎᒮᓗᓝᓒᓝᓒᓎᓜᒉᒩᒮᓗᓝᓒᓝᓢᒲᒭᒦ") & EntityID.ToString
            dt = _dataAction.GetDataTable(sSQL)
            For Each drRow In dt.Rows
                objSubType = New ZalleviaSubType(Me, drRow("Name").ToString)
                _subTypeList.Add(objSubType, objSubType.Name)
            Next
        End If
    End Sub

#End Region

    ''' <summary>
    ''' True only when the attribute exists, is numeric and reads exactly "1". A missing
    ''' attribute, "01" or "2" all give False.
    ''' </summary>
    Protected Overrides ReadOnly Property RecordHistoryOmitObjectData() As Boolean
        Get
            Dim attr As EntityAttribute = _entityInfo.EntityAttributes(StringDecoder.Decode("ᒸᓖᓒᓝᒸᓋᓓᓎᓌᓝᒭᓊᓝᓊ"))
            If attr Is Nothing Then Return False
            If IsNumeric(attr.Value) AndAlso attr.Value.ToString = "1" Then
                Return True
            Else
                Return False
            End If

        End Get
    End Property

#Region "Dupe Checking Support"
    ''' <summary>
    ''' Only base-level records with RecordID -1 are checked; all others pass at once. A result
    ''' other than Passed, Abort or OK reaches End Function and returns False.
    ''' </summary>
    Public Overrides Function CheckForDuplicates(ByVal AllowGUI As Boolean) As Boolean
        'Don't even check if you shouldn't be
        If SubTypeLevel > 0 OrElse RecordID <> -1 Then Return True

        'do we have an object to do dupe checking?
        Dim dupeChecker As IZalleviaDuplicateCheck = Me.GetDupeObject

        If dupeChecker Is Nothing Then
            'by default pass all dupe checking "silently"
            _hasDuplicates = False
            Return True
        Else
            'this GE is tied to a GE-based Handler object for dupe checking, 
            'so get to the business of looking for dupes!
            ReDim _duplicateIds(0)
            Dim lret As DuplicateCheckResult = dupeChecker.CheckForDuplicates(Me, _duplicateIds)

            ' For any result other than Passed, the IDs returned by the checker are cleaned in
            ' place: non-positive and repeated IDs are removed.
            If lret <> DuplicateCheckResult.DupeCheck_Passed Then
                RemoveDuplicateIDs(_duplicateIds)
            Else
                _hasDuplicates = False
            End If

            If lret = DuplicateCheckResult.DupeCheck_Passed Then
                _hasDuplicates = False
                ReDim _duplicateIds(0)
                Return True
            End If

            ' Abort always returns False, with or without the dialog. _hasDuplicates stays
            ' False because the save is refused rather than flagged.
            If lret = DuplicateCheckResult.DupeCheck_Abort Then
                If AllowGUI Then
                    ShowDuplicateMessage(dupeChecker.DuplicateMessageObject, _duplicateIds, lret)
                End If
                _hasDuplicates = False
                Return False
            End If

            ' Without a GUI, duplicates are flagged but the save may go on. With a GUI, the
            ' user's choice in the dialog decides the result.
            If lret = DuplicateCheckResult.DupeCheck_OK Then
                If AllowGUI Then
                    _hasDuplicates = True
                    'use the dupe object to do both lookup of ID -AND- get the message back
                    Return ShowDuplicateMessage(dupeChecker.DuplicateMessageObject, _duplicateIds, lret)
                End If
                _hasDuplicates = True
                Return True
            End If

        End If

    End Function

    ''' <summary>
    ''' A default message object is used when the checker supplies none. With one ID the user is
    ''' taken to that record; with more, to a popup list.
    ''' </summary>
    Private Function ShowDuplicateMessage(ByVal objDupeMesg As IZalleviaDuplicateMessage, ByVal lDupID As Long(), ByVal oPopupReturn As Zallevia.Framework.BusinessLogic.GenericEntity.DuplicateCheckResult) As Boolean
        If objDupeMesg Is Nothing Then
            objDupeMesg = New ZalleviaDuplicateMessage
        End If
        Dim oAction As DuplicateCheckMessageAction
        objDupeMesg.DuplicateResult = oPopupReturn
        objDupeMesg.DuplicateIDs = lDupID
        objDupeMesg.GE = Me
        oAction = objDupeMesg.Display()
        If oAction = DuplicateCheckMessageAction.ShowResults AndAlso lDupID IsNot Nothing Then
            If lDupID.Length = 1 Then
                _application.DisplayEntityRecord(EntityName, lDupID(0))
            Else
                _application.DisplayEntityPopupList(EntityName, GEConstants.DisplayDuplicatesCaption(EntityDisplayName), lDupID)
            End If
        End If
        ' Abort always gives False. OK gives True only when the user chose SaveAnyway. Any
        ' other result returns False by default.
        If oPopupReturn = DuplicateCheckResult.DupeCheck_Abort Then
            Return False
        ElseIf oPopupReturn = DuplicateCheckResult.DupeCheck_OK Then
            If oAction = DuplicateCheckMessageAction.SaveAnyway Then Return True
            Return False
        End If
    End Function

    ''' <summary>
    ''' The array is rebuilt only if a repeated or non-positive ID was seen. Kept values come
    ''' out in hashtable order, not input order. For example, {5, 5, 0, 7} becomes 5 and 7. If
    ''' nothing valid remains, the result is a one-element array holding 0.
    ''' </summary>
    Private Sub RemoveDuplicateIDs(ByRef lDetailsIDs As Long())

        Dim MyHashTable As New Hashtable
        Dim i As Integer, iKey As Long
        Dim bDupsFound As Boolean = False
        For i = 0 To UBound(lDetailsIDs)
            If lDetailsIDs(i) > 0 Then
                If Not MyHashTable.Contains(lDetailsIDs(i)) Then
                    MyHashTable.Add(lDetailsIDs(i), lDetailsIDs(i))
                Else
                    bDupsFound = True
                End If
            Else
                bDupsFound = True
            End If
        Next
        If bDupsFound Then
            If MyHashTable.Count = 0 Then
                ReDim lDetailsIDs(0)
            Else
                ReDim lDetailsIDs(MyHashTable.Count - 1)
                i = 0
                For Each iKey In MyHashTable.Values
                    lDetailsIDs(i) = iKey
                    i = i + 1
                Next
            End If
        End If

    End Sub
#End Region


#Region "Maging sub types with a Clone() of the Sub Types for an Edit activity"

    ''' <summary>
    ''' Dropping the saved copy means a later RestoreCopiedFields does nothing until
    ''' MakeFieldsCopy runs again.
    ''' </summary>
    Public Overrides Sub ClearFields()
        Me.Fields.Clear()
        If _fieldsCopy IsNot Nothing Then
            _fieldsCopy = Nothing 'being sure not to leave a hanger on start an edit session.  If we are on the base GE, eventually the sub-types will clean up their GE's following.
        End If
    End Sub
    Protected Overridable Sub MakeFieldsCopy()
        If _fieldsCopy Is Nothing Then
            _fieldsCopy = New ZalleviaDataFields(Me)
        End If

        ' An existing copy is reused and refilled from the current fields rather than
        ' replaced.
        _fieldsCopy.Clone(Me.Fields)
    End Sub

    Protected Overridable Sub RestoreCopiedFields()
        If Me._fieldsCopy IsNot Nothing Then
            Me.Fields.Clone(Me._fieldsCopy) 'this should basically clean up all the current field's elements and reset them from the backend GE.
        End If
    End Sub

    ''' <summary>
    ''' Subtypes that do not exist by name on this GE are skipped silently. A matching subtype
    ''' is emptied before each entry is merged or cloned in.
    ''' </summary>
    Protected Overrides Sub CloneSubType(ByVal SubTypeToClone As ZalleviaSubTypeBase, ByVal Merge As Boolean)

        If Me.SubTypes.IndexOf(SubTypeToClone.Name) <> -1 Then
            Dim st As ZalleviaSubTypeBase = Me.SubTypes(SubTypeToClone.Name)
            st.Clear()
            For Each objSTB As MitaNexBase In SubTypeToClone
                Dim objSTBCopy As MitaNexBase = st.Add()
                If Merge Then
                    objSTBCopy.Merge(objSTB)
                Else
                    objSTBCopy.Clone(objSTB)
                End If
            Next
        End If

    End Sub

#End Region


#Region "Delete() method, using entity attributes  and linked entities information "

    ''' <summary>
    ''' Default Delete
    ''' </summary>
    Public Overloads Overrides Function Delete(ByVal TransactionID As String) As Boolean
        Dim geList As List(Of MitaNexBase)
        If OnBeforeDeleteRecord(TransactionID) Then

            ' A mismatch is raised only when both IDs are non-empty and differ. An empty or
            ' Nothing ID joins whatever transaction is current.
            If Not TransactionID Is Nothing _
                             AndAlso TransactionID <> "" _
                             AndAlso Me.CurrentTransactionID <> "" _
                             AndAlso Me.CurrentTransactionID <> TransactionID Then
                Throw New MitaNexTransactionMismatchException(CurrentTransactionID, TransactionID)
            End If
            'first check whether licensing allows the delete
            Dim strEntityLicenseMsg As String
            Dim strEntityDisplayName As String

            ' check the access on entity level for grant and deny of licensing
            If Not _licenseManager.IsLicensed(EntityID.ToString & StringDecoder.Decode("ᓈ") & EntityName & StringDecoder.Decode("ᓈᒭᒮᒵᒮᒽᒮ"), Me) Then

                ' Licence and permission refusals return before any transaction is set up, so
                ' they do not need to finish one.
                strEntityLicenseMsg = ""
                strEntityDisplayName = ""

                strEntityDisplayName = CultureUtility.GetCultureLocal(StringDecoder.Decode("ᒰᓕᓘᓋᓊᓕᒗᒭᓎᓕᓎᓝᓎ"), StringDecoder.Decode("ᒭᓎᓕᓎᓝᓎ"), UserCredentials)

                strEntityLicenseMsg = String.Format(CultureUtility.GetCultureLocal(StringDecoder.Decode("ᒰᓕᓘᓋᓊᓕᒗᒵᓒᓌᓎᓗᓜᓒᓗᓐᒹᓎᓛᓖᓒᓜᓜᓒᓘᓗᓜᒯᓊᓒᓕᓞᓛᓎ"), StringDecoder.Decode("ᒽᓑᓎᒉᒾᓜᓎᓛᒕᒉᓤᒙᓦᒕᒉᓒᓜᒉᓗᓘᓝᒉᓕᓒᓌᓎᓗᓜᓎᓍᒉᓝᓘᒉᓙᓎᓛᓏᓘᓛᓖᒉᓝᓑᓎᒉᓊᓝᓝᓎᓖᓙᓝᓎᓍᒉᓤᒚᓦᒉᓊᓌᓝᓒᓘᓗᒉᓘᓗᒉᓝᓑᓎᒉᓤᒛᓦᒉᒮᓗᓝᓒᓝᓢᒗ"), UserCredentials), UserCredentials.SQLLogin, strEntityDisplayName, EntityDisplayNameWCulture)
                MyBase.SetLastError(strEntityLicenseMsg)
                MyBase.SetLastUserError("")
                Return False
            End If

            'check permissions and security on this entity.  Fail out if not allowed delete
            If _entityPermissions.Delete <> EntityPermissionType.ptReadOK Then

                MyBase.SetLastError(GEConstants.PermissionDeniedRecordMessage(StringDecoder.Decode("ᒭᓎᓕᓎᓝᓎ"), EntityName))
                MyBase.SetLastUserError("")
                Return False
            ElseIf FireEvent(StringDecoder.Decode("ᒫᓎᓏᓘᓛᓎᒻᓎᓌᓘᓛᓍᒭᓎᓕᓎᓝᓎᓍ")) Then
                ClearSubTypes()
                ' SetupTransaction may return a different ID. Every later save, delete and
                ' finish must use the returned value, not the one passed in.
                TransactionID = SetupTransaction(False, TransactionID)
                'here we want to see if any obejct in memory need to be deleted
                'then remove the children second (actually remove all embedded objects)
                Dim fld As ZalleviaDataFieldBase
                Dim ge As MitaNexBase
                ' Only link-record fields holding a positive ID with a live embedded object
                ' are handled. Objects without dynamic sharing are queued and deleted after
                ' the parent. Shared objects whose container owns the record are detached and
                ' saved first.
                For Each fld In Me.Fields
                    If fld.LinkType = FieldLinkType.LinkRecord AndAlso IsNumeric(fld.Value) AndAlso CLng(fld.Value) > 0 Then
                        'in this case we have the Embedded GE object instance "alive" in this env.
                        '--------------------------------------------------------------------------
                        If fld.EmbeddedObject IsNot Nothing AndAlso fld.EmbeddedObject.RecordID > 0 Then

                            If fld.EmbeddedObject.SupportsDynamicSharing = False Then
                                If IsNumeric(fld.Value) AndAlso CLng(fld.Value) > 0 Then
                                    'Add itself
                                    '  Add children assigned
                                    If geList Is Nothing Then geList = New List(Of MitaNexBase)
                                    geList.Add(fld.EmbeddedObject)
                                End If
                            Else
                                ge = fld.EmbeddedObject
                                If ge.ContainerOwnsRecord Then 'this is an embedded object with a parent container that OWNS the record
                                    ge.SetValue(StringDecoder.Decode("ᒸᓠᓗᓎᓛᒻᓎᓌᓘᓛᓍᒲᒭ"), -1) 'so detach the child record
                                    ge.SetValue(StringDecoder.Decode("ᒵᓘᓌᓔᓎᓍ"), 1)
                                    ' If saving the detached child fails, the transaction is
                                    ' rolled back before the parent row is touched. The parent
                                    ' is never deleted while a child still points at it.
                                    If Not ge.Save(False, "", TransactionID) Then
                                        'we failed so copy the error message and DO NOT delete the record or else we cause a huge data integrity issue
                                        SetLastError(ge.LastError)
                                        SetLastUserError(ge.LastUserError)
                                        FinishTransaction(False, TransactionID, False, False)
                                        Return False
                                    End If
                                End If
                                ge = Nothing
                            End If
                        End If
                    End If
                Next

                Dim strSQL As String
                Dim entityView As String
                strSQL = GenerateDeleteSQL()
                ' Only the first 80 characters of the base table name go into the view name.
                ' For example, a 100-character table with RecordID 42 gives the prefix, the
                ' first 80 characters, the separator, then 42.
                If _entityInfo.BaseTable.Length > 80 Then
                    entityView = StringDecoder.Decode("ᒌᒭᓎᓙᓎᓗᓍᓎᓗᓌᓢᒬᓑᓎᓌᓔᓈ") & _entityInfo.BaseTable.Substring(0, 80) & StringDecoder.Decode("ᓈ") & RecordID.ToString
                Else
                    entityView = StringDecoder.Decode("ᒌᒭᓎᓙᓎᓗᓍᓎᓗᓌᓢᒬᓑᓎᓌᓔᓈ") & _entityInfo.BaseTable & StringDecoder.Decode("ᓈ") & RecordID.ToString
                End If

                ' Every occurrence of one character in EntityName is doubled before the name
                ' is placed in the command text. RecordID and the database and view names are
                ' concatenated as they are.
                Dim spName As String = StringDecoder.Decode("ᒼᒮᒵᒮᒬᒽᒉᒐ") & Replace(EntityName, StringDecoder.Decode("ᒐ"), StringDecoder.Decode("ᒐᒐ")) & StringDecoder.Decode("ᒐᒉᒐᒽᓎᓖᓙᓘᓛᓊᓛᓢᒮᓗᓝᓒᓝᓢᒷᓊᓖᓎᒐᒕᒉᒓᒉᒲᒷᒽᒸᒉ") & entityView & StringDecoder.Decode("ᒉᒯᒻᒸᒶᒉ") & _entityInfo.BaseDatabase & StringDecoder.Decode("ᒗᓍᓋᓘᒗ") & _entityInfo.BaseView & StringDecoder.Decode("ᒉᓀᒱᒮᒻᒮᒉᒲᒭᒉᒦᒉ") & RecordID.ToString
                ' If the first command throws a ZalleviaDataException, a command is run on
                ' entityView and the first command is retried once. Any failure of that retry
                ' is swallowed and the delete carries on. Any other exception is published and
                ' stops the delete.
                Try
                    _dataAction.ExecuteNonQuery(spName, TransactionID)
                Catch ex As ZalleviaDataException
                    Try
                        _dataAction.ExecuteNonQuery(StringDecoder.Decode("ᒭᒻᒸᒹᒉᒽᒪᒫᒵᒮᒉ") & entityView, TransactionID)
                        _dataAction.ExecuteNonQuery(spName, TransactionID)
                    Catch innerex As Exception
                        'do nothing - ok

                    End Try

                Catch ex As Exception
                    FinishTransaction(False, TransactionID, False, False)
                    Zallevia.Framework.ExceptionManagement.ExceptionManager.Publish(ex)
                    SetLastError(ex.Message)
                    SetLastUserError("")
                    Return False
                End Try

                ' The record is deleted inside the transaction before the dependency check,
                ' and the check receives entityView. If any dependency remains, the whole
                ' transaction is rolled back, so the delete, the topic-link cleanup and the
                ' detached children are all undone together.
                Try
                    _dataAction.ExecuteNonQuery(strSQL, TransactionID)
                    'clean up topic code links.  This is important for preventing issues related to History pipeline failures, ie., Address records with associated Topic Code links, etc
                    Me.DeleteTopicCodeLinks(TransactionID)


                    'Check for record dependencies - if there are any, don't allow the delete to occur
                    Dim deps As EntityDependenciesBase = _application.GetEntityDependencies(EntityName, RecordID, TransactionID, True, True, entityView)
                    If Not deps Is Nothing AndAlso deps.Count > 0 Then
                        FinishTransaction(False, TransactionID, False, False)
                        SetLastError(GEConstants.DeleteFailureDependenciesExistMessage(EntityDisplayName, RecordID))
                        SetLastUserError("")
                        Return False
                    Else
                        ' _deleteStarted is set before the children are deleted, and it is
                        ' reset on every failure path after this point.
                        _deleteStarted = True
                        'then remove the children first
                        If geList IsNot Nothing Then
                            'we have anyone in the collection so now try to delete them

                            For Each ge In geList
                                ' Child records share the parent's transaction. The first
                                ' child that fails rolls everything back, copies its errors up
                                ' and clears _deleteStarted.
                                If Not (ge.Delete(TransactionID)) Then
                                    'Set the error and delete failure 
                                    SetLastError(ge.LastError)
                                    SetLastUserError(ge.LastUserError)
                                    FinishTransaction(False, TransactionID, False, False)

                                    _deleteStarted = False
                                    Return False
                                End If
                            Next

                        End If
                        ' The command on entityView runs only after a successful commit, and
                        ' without the transaction ID. Its errors are ignored.
                        ' OnAfterDeleteRecord and the after-delete event also fire only after
                        ' the commit.
                        If FinishTransaction(True, TransactionID, False, False) Then
                            Try
                                _dataAction.ExecuteNonQuery(StringDecoder.Decode("ᒭᒻᒸᒹᒉᒽᒪᒫᒵᒮᒉ") & entityView)
                            Catch ex As Exception
                                'do nothing - ok
                            End Try
                            OnAfterDeleteRecord(TransactionID)
                            FireEvent(StringDecoder.Decode("ᒪᓏᓝᓎᓛᒻᓎᓌᓘᓛᓍᒭᓎᓕᓎᓝᓎᓍ"))
                            Return True
                        Else
                            FinishTransaction(False, TransactionID, False, False)
                            _deleteStarted = False
                            Return False
                        End If
                    End If
                Catch ex As Exception
                    FinishTransaction(False, TransactionID, False, False)
                    Zallevia.Framework.ExceptionManagement.ExceptionManager.Publish(ex)
                    SetLastError(ex.Message)
                    SetLastUserError("")
                    Return False
                End Try
            Else
                FinishTransaction(False, TransactionID, False, False)

                MyBase.SetLastError(GEConstants.DeleteFailureBeforeRecordDeletedMessage(EntityDisplayName, RecordID))
                MyBase.SetLastUserError("")
                Return False
            End If
        Else
            ' OnBeforeDeleteRecord refused the delete, so nothing has been touched and only a
            ' localised message is set.
            MyBase.SetLastError(CultureUtility.GetCultureLocal(StringDecoder.Decode("ᒪᓙᓝᓒᓏᓢᒰᓎᓗᓎᓛᓒᓌᒮᓗᓝᓒᓝᓢᒗᒪᓙᓝᓒᓏᓢᒰᓎᓗᓎᓛᓒᓌᒮᓗᓝᓒᓝᓢᒗᒭᓎᓕᓎᓝᓎᒗᒫᓎᓏᓘᓛᓎᒭᓎᓕᓎᓝᓎᒻᓎᓌᓘᓛᓍᒮᓛᓛᓘᓛ"), StringDecoder.Decode("ᒸᓙᓎᓛᓊᓝᓒᓘᓗᒉᓌᓊᓗᓌᓎᓕᓕᓎᓍᒉᓋᓢᒉᓞᓜᓎᓛᒗ"), _userCredentials))
            MyBase.SetLastUserError("")
            Return False
        End If
    End Function


    ''' <summary>
    ''' Runs as a stored procedure in the base database of Topic Code Links, within the caller's
    ''' transaction. The IDs are passed as Int and BigInt parameters.
    ''' </summary>
    Protected Overridable Sub DeleteTopicCodeLinks(ByVal TransactionID As String)
        Dim strTopicCodeLinksSQL As String
        strTopicCodeLinksSQL = Me.Application.GetEntityBaseDatabase("Topic Code Links") & _
        StringDecoder.Decode("ᒗᒗᓜᓙᒭᓎᓕᓎᓝᓎᒮᓗᓝᓒᓝᓢᒻᓎᓌᓘᓛᓍᒽᓘᓙᓒᓌᒬᓘᓍᓎᒵᓒᓗᓔᓜ")
        Dim parameters(1) As IDataParameter
        With Me.DataAction
            parameters(0) = .GetDataParameter("@EntityID", SqlDbType.Int, Me.EntityID)
            parameters(1) = .GetDataParameter("@RecordID", SqlDbType.BigInt, Me.RecordID)

            .ExecuteNonQueryParametrized(strTopicCodeLinksSQL, CommandType.StoredProcedure, parameters, TransactionID)

        End With
    End Sub


#End Region


End Class
