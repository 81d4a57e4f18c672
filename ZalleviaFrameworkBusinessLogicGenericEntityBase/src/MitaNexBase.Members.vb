Partial Public MustInherit Class MitaNexBase

    Private m_EmbeddedObjects As List(Of MitaNexBase)
    Private m_DisconnectedObjects As List(Of KeyValuePair(Of String, Long))
    Private m_CacheDirectory As String = ""
    Private m_BroadcastState As Boolean
    Private m_DataAction As IZalleviaDataAction
    Private m_ExtenderObjects As ExtenderObjectListBase

#Region "Persistence: the subclass's"

    ''' <summary>Loads the record with this ID; an ID of 0 or less makes a new record.</summary>
    Public MustOverride Sub Load(ByVal ID As Long)
    ''' <summary>Loads from an XML file, or from XML text after its prefix character.</summary>
    Public MustOverride Sub Load(ByVal FileName As String, ByVal MergeSubTypes As Boolean)
    Public MustOverride Sub Load(ByVal DataRow As DataRow)
    Public MustOverride Sub Load(ByVal DataReader As IDataReader)
    ''' <summary>Creates or updates the record in the transaction; failures leave their message in ErrorString and LastError.</summary>
    Public MustOverride Function Save(ByVal AllowGUI As Boolean, ByRef ErrorString As String, ByVal TransactionID As String) As Boolean
    Public MustOverride Function Delete(ByVal TransactionID As String) As Boolean
    ''' <summary>Begins a transaction, or joins the one named; returns its ID.</summary>
    Public MustOverride Function BeginTransaction(ByVal TransactionID As String) As String
    Public MustOverride Function CommitTransaction() As Boolean
    Public MustOverride Function RollbackTransaction() As Boolean
    ''' <summary>The record as XML; IncrementVersion writes the next version number.</summary>
    Public MustOverride Function GetObjectData(ByVal IncrementVersion As Boolean) As String

#End Region

#Region "Configuration, fields and sub-types"

    ''' <summary>Configures the object for a record of the entity; a RecordID of 0 or less means a new record.</summary>
    Public Overridable Sub Config(ByVal UserCredentials As UserCredentials, ByVal EntityName As String, ByVal RecordID As Long)
        m_UserCredentials = UserCredentials
        m_EntityName = EntityName
        m_EntityMetaData = Nothing
        m_ParentSubType = Nothing
        m_RecordID = RecordID
    End Sub

    ''' <summary>Configures the object for a record of the sub-type, on its parent's credentials.</summary>
    Public Overridable Sub Config(ByVal SubType As ZalleviaSubTypeBase, ByVal RecordID As Long)
        m_UserCredentials = SubType.ParentGE.UserCredentials
        m_EntityName = SubType.Name
        m_EntityMetaData = Nothing
        m_ParentSubType = SubType
        m_RecordID = RecordID
    End Sub

    Public Overridable ReadOnly Property Fields() As ZalleviaDataFieldsBase
        Get
            If m_Fields Is Nothing Then m_Fields = New ZalleviaDataFieldsBase(Me)
            Return m_Fields
        End Get
    End Property

    Public Overridable ReadOnly Property SubTypes() As ZalleviaSubTypes
        Get
            If m_SubTypes Is Nothing Then m_SubTypes = New ZalleviaSubTypes(Me)
            Return m_SubTypes
        End Get
    End Property

    ''' <summary>Sets a field's value, adding the field with this SQL type when the record lacks it.</summary>
    Public Overridable Sub SetAddValue(ByVal FieldName As String, ByVal SQLDataType As String, ByVal Value As Object)
        If Fields.IndexOf(FieldName) = -1 Then
            Fields.Add(New ZalleviaDataField(Me, FieldName, True, SQLDataType, Value), FieldName)
        Else
            SetValue(FieldName, Value)
        End If
    End Sub

    Public Overridable Sub ClearFields()
        Fields.Clear()
    End Sub

    ''' <summary>Makes the record as stored: fields and sub-types clean, not a new record.</summary>
    Public Overridable Sub ClearDirtyFlags()
        For Each field As ZalleviaDataFieldBase In Fields
            field.ClearDirty()
        Next
        For Each subType As ZalleviaSubTypeBase In SubTypes
            subType.ClearDirtyFlags()
        Next
        IsNewRecord = False
    End Sub

    ''' <summary>
    ''' Makes the object a new record: default values, record ID -1 and empty sub-types. False when
    ''' OnBeforeNewRecord refused it.
    ''' </summary>
    Public Overridable Function NewRecord() As Boolean
        If Not OnBeforeNewRecord() Then Return False
        For Each field As ZalleviaDataField In Fields
            field.ApplyDefaultValue()
        Next
        SetRecordID(-1)
        IsNewRecord = True
        For Each subType As ZalleviaSubTypeBase In SubTypes
            subType.NewRecord()
        Next
        OnAfterNewRecord()
        Return True
    End Function

    ''' <summary>
    ''' Replaces the records of this record's sub-type of the same name (if it has one) with
    ''' clones, or merges, of the given sub-type's records.
    ''' </summary>
    Protected Overridable Sub CloneSubType(ByVal SubTypeToClone As ZalleviaSubTypeBase, ByVal Merge As Boolean)
        Dim subType As ZalleviaSubTypeBase = SubTypes(SubTypeToClone.Name)
        If subType Is Nothing Then Return
        subType.Clear()
        For Each record As MitaNexBase In SubTypeToClone
            subType.Add().Clone(record, Merge)
        Next
    End Sub

    ''' <summary>Takes the record ID the database gave a new sub-type record.</summary>
    Public Overridable Sub SetNewSubTypeIDAndSequence(ByVal ID As Long, ByVal Sequence As Integer)
        SetRecordID(ID)
    End Sub

    ''' <summary>Undoes a record ID given by a create that was rolled back. The base gives none.</summary>
    Public Overridable Sub RollbackRecordID()
    End Sub

    ''' <summary>Reads the fields joined through a foreign key field again. The base reads nothing.</summary>
    Public Overridable Sub RefreshLinkedFields(ByVal oFKeyField As ZalleviaDataFieldBase)
    End Sub

#End Region

#Region "Validation and duplicates"

    ''' <summary>
    ''' Runs the validate hooks, the fields' checks and the sub-types' checks. The record is valid
    ''' when no message results; the messages are left in ErrorString and LastError.
    ''' </summary>
    Protected Overridable Function InnerValidate(ByRef ErrorString As String) As Boolean
        If ErrorString Is Nothing Then ErrorString = ""
        If OnBeforeValidateRecord(ErrorString) Then
            Dim messages As New List(Of String)
            If ErrorString <> "" Then messages.Add(ErrorString)
            For Each field As ZalleviaDataFieldBase In Fields
                If Not field.Validate() Then messages.Add(field.GetLastError())
            Next
            ErrorString = String.Join(Environment.NewLine, messages)
            ValidateSubTypes(ErrorString)
            OnAfterValidateRecord(ErrorString)
        ElseIf ErrorString = "" Then
            ErrorString = "Validation was cancelled."
        End If
        SetLastError(ErrorString)
        Return ErrorString = ""
    End Function

    ''' <summary>The entity's duplicate-check plug-in, or Nothing.</summary>
    Protected Overridable ReadOnly Property GetDupeObject() As IZalleviaDuplicateCheck
        Get
            Return Nothing
        End Get
    End Property

    ''' <summary>The entity's verification plug-in, or Nothing.</summary>
    Protected Overridable ReadOnly Property GetVerifyObject() As IZalleviaVerify
        Get
            Return Nothing
        End Get
    End Property

    ''' <summary>Asks the duplicate-check plug-in for duplicates; Success when there is none.</summary>
    Public Overridable Function GetDuplicateList(ByRef DuplicateIDs() As Long) As DuplicateCheckResult
        Dim checker As IZalleviaDuplicateCheck = GetDupeObject
        If checker Is Nothing Then Return DuplicateCheckResult.Success
        ReDim DuplicateIDs(0)
        Return checker.CheckForDuplicates(Me, DuplicateIDs)
    End Function

    ''' <summary>True when the record may be saved as far as duplicates go: none were found.</summary>
    Public Overridable Function CheckForDuplicates(ByVal AllowGUI As Boolean) As Boolean
        Dim duplicateIDs() As Long = Nothing
        Return GetDuplicateList(duplicateIDs) = DuplicateCheckResult.Success
    End Function

    ''' <summary>Asks the verification plug-in; True when there is none.</summary>
    Protected Overridable Function VerifyObject(ByVal AllowGUI As Boolean) As Boolean
        Dim verifier As IZalleviaVerify = GetVerifyObject
        If verifier Is Nothing Then Return True
        Dim errorString As String = ""
        Dim verified As Boolean = verifier.VerifyRecord(Me, errorString)
        If Not verified Then SetLastError(errorString)
        Return verified
    End Function

#End Region

#Region "Versions, history, XML and cache"

    ''' <summary>The record's version as loaded: 1 for a record the base has not versioned.</summary>
    Public Overridable Function GetRecordVersion() As Long
        Return 1
    End Function

    ''' <summary>The record's latest version in the database; by default the loaded one.</summary>
    Public Overridable Function GetLatestRecordVersion() As Long
        Return GetRecordVersion()
    End Function

    ''' <summary>The readable form of the record's changes, each line after the prefix. The base has no translation.</summary>
    Public Overridable ReadOnly Property RecordChangeString(ByVal sLinePrefix As String) As String
        Get
            Return ""
        End Get
    End Property

    ''' <summary>Records a change of the record in its history. The base keeps none.</summary>
    Public Overridable Sub LogRecordHistory(ByVal TransactionID As String, ByVal EntityID As Long, ByVal RecordID As Long, ByVal Changes As String, ByVal RecordData As String, _
    ByVal VersionComments As String, ByVal Person As String, ByVal Email As String, ByVal Title As String, ByVal Phone As String)
    End Sub

    Protected Overridable ReadOnly Property RecordHistoryOmitObjectData() As Boolean
        Get
            Return False
        End Get
    End Property

    ''' <summary>The record's values as XML, without the object tag.</summary>
    Public Overridable Function GetDataString() As String
        Return GetObjectData(False)
    End Function

    ''' <summary>Writes the record's XML to the file, replacing it.</summary>
    Public Overridable Sub SaveToFile(ByVal FileName As String)
        IO.File.WriteAllText(FileName, GetObjectData(False))
    End Sub

    Public Overridable Property CacheDirectory() As String
        Get
            Return m_CacheDirectory
        End Get
        Set(ByVal value As String)
            m_CacheDirectory = value
        End Set
    End Property

    ''' <summary>Whether the local cache holds the record's latest version. The base caches nothing.</summary>
    Public Overridable ReadOnly Property CacheUpToDate(ByVal RecordID As Long) As Boolean
        Get
            Return False
        End Get
    End Property

    ''' <summary>Turns the local record cache on or off (m_UseCache 2 or 1).</summary>
    Public Overridable WriteOnly Property UseCache() As Boolean
        Set(ByVal value As Boolean)
            m_UseCache = If(value, 2, 1)
        End Set
    End Property

#End Region

#Region "Transactions, pending changes, broadcast"

    ''' <summary>Ends the record's part in its transaction: no current transaction, no count.</summary>
    Public Overridable Sub FinalizeTransaction()
        SetCurrentTransactionID("")
        ResetCurrentTransactionCount()
    End Sub

    ''' <summary>Saves the record's changes as a pending change instead. The base has none: False.</summary>
    Public Overridable Function SaveAsPendingChange(ByVal PendingChangeTypeID As Long, Optional ByVal ScheduledDate As Date = #1/1/1900#, Optional ByVal ConflictReason As String = "", Optional ByVal ConflictType As PendingChangeUpdateType = MitaNexBase.PendingChangeUpdateType.DoNotUpdate, Optional ByVal SourceServerID As Long = -1) As Boolean
        Return False
    End Function

    ''' <summary>Tells other programs the record changed. The base tells no one.</summary>
    Protected Overridable Sub BroadcastChange()
    End Sub

    Public Overridable Property BroadcastState() As Boolean
        Get
            Return m_BroadcastState
        End Get
        Set(ByVal value As Boolean)
            m_BroadcastState = value
        End Set
    End Property

#End Region

#Region "Application, data action, dependencies, display"

    ''' <summary>
    ''' The application the record works in. The base knows no application type and has none; a
    ''' subclass supplies one (MitaNex shadows this with its typed ZalleviaApplication).
    ''' </summary>
    Public Overridable ReadOnly Property Application() As Object
        Get
            Return Nothing
        End Get
    End Property

    ''' <summary>A data action on the record's credentials, made on first use.</summary>
    Public Overridable ReadOnly Property DataAction() As IZalleviaDataAction
        Get
            If m_DataAction Is Nothing Then m_DataAction = New DataAction(m_UserCredentials)
            Return m_DataAction
        End Get
    End Property

    ''' <summary>Moves the dependants of an old record ID to a new one. The base cannot: False.</summary>
    Public Overridable Function GenericRelinkDependants(ByVal Entity As String, ByVal NewID As Long, ByVal OldID As Long) As Boolean
        Return False
    End Function

    ''' <summary>The records that depend on this one. The base finds none: Nothing.</summary>
    Public Overridable Function GetDependencies() As EntityDependenciesBase
        Return Nothing
    End Function

    ''' <summary>Shows the record to the user. The base has no user interface.</summary>
    Public Overridable Sub Display()
    End Sub

#End Region

#Region "Embedded objects and extenders"

    ''' <summary>
    ''' The embedded entity objects that wait for this record's ID, made on first use when
    ''' CreateIfNothing; Nothing otherwise.
    ''' </summary>
    Default Public Overridable ReadOnly Property EmbeddedObjectsNeedingRecordID(ByVal CreateIfNothing As Boolean) As List(Of MitaNexBase)
        Get
            If m_EmbeddedObjects Is Nothing AndAlso CreateIfNothing Then m_EmbeddedObjects = New List(Of MitaNexBase)
            Return m_EmbeddedObjects
        End Get
    End Property

    ''' <summary>
    ''' The entity name and record ID of embedded records no longer linked, to delete after the
    ''' save. A sub-type record uses its top-level record's list.
    ''' </summary>
    Public Overridable ReadOnly Property DisconnectedEmbeddedObjects() As List(Of KeyValuePair(Of String, Long))
        Get
            If ParentGE IsNot Nothing Then Return ParentGE.DisconnectedEmbeddedObjects
            If m_DisconnectedObjects Is Nothing Then m_DisconnectedObjects = New List(Of KeyValuePair(Of String, Long))
            Return m_DisconnectedObjects
        End Get
    End Property

    Protected Overridable Sub ResetEmbeddedObjectLists()
        m_EmbeddedObjects = Nothing
        m_DisconnectedObjects = Nothing
    End Sub

    ''' <summary>Gives the waiting embedded objects this record's ID and saves them. The base has nothing to give: True.</summary>
    Public Overridable Function UpdateEmbeddedObjectsNeedingRecordID(ByVal TransactionID As String) As Boolean
        Return True
    End Function

    ''' <summary>Whether the shared record is locked against changes by others. The base knows no lock: False.</summary>
    Protected Overridable ReadOnly Property IsSharedRecordLocked() As Boolean
        Get
            Return False
        End Get
    End Property

    ''' <summary>The record's extender objects, made empty on first use.</summary>
    Public Overridable ReadOnly Property ExtenderObjects() As ExtenderObjectListBase
        Get
            If m_ExtenderObjects Is Nothing Then m_ExtenderObjects = New ExtenderObjectListBase
            Return m_ExtenderObjects
        End Get
    End Property

    Protected Overridable Function SaveExtenderObjects(ByVal TransactionID As String) As Boolean
        Return SaveExtenderObjects(False, "", TransactionID)
    End Function

    Protected Overridable Function SaveExtenderObjects(ByVal AllowGUI As Boolean, ByVal TransactionID As String) As Boolean
        Return SaveExtenderObjects(AllowGUI, "", TransactionID)
    End Function

    ''' <summary>Saves the extender objects in order and stops at the first that fails.</summary>
    Protected Overridable Function SaveExtenderObjects(ByVal AllowGUI As Boolean, ByRef ErrorString As String, Optional ByVal TransactionID As String = "") As Boolean
        For i As Integer = 0 To ExtenderObjects.Count - 1
            If Not ExtenderObjects(i).SaveExtenderObject(AllowGUI, ErrorString, TransactionID) Then Return False
        Next
        Return True
    End Function

#End Region

End Class
