Imports System.Runtime.Serialization
Imports System.Security

''' <summary>
''' The base of every entity object: one record of an entity, its fields and sub-types, and the
''' state the entity classes share (record ID, errors, transaction counters, sub-type level). The
''' base knows no application or data layer: it holds Application and DataAction untyped, the
''' overloads that forward to the full forms, and plain defaults; a subclass (MitaNex) loads,
''' saves and deletes the record.
''' </summary>
Partial Public MustInherit Class MitaNexBase

    ''' <summary>Record events to raise. The base raises none.</summary>
    Public Enum MitaNexEvents
        None = 0
    End Enum

    ''' <summary>How a pending change treats a conflicting record.</summary>
    Public Enum PendingChangeUpdateType
        DoNotUpdate = 0
    End Enum

    Protected Const INTEGRATION_ATTRIBUTE_TEMPRECORDID As String = "TempRecordID"
    Protected Const INTEGRATION_ATTRIBUTE_PRIMARYKEYID As String = "PrimaryKeyID"
    Protected Const NULL_STRING As String = "NULL"

    ''' <summary>0 until set; then 1 when the local record cache is off and 2 when it is on.</summary>
    Protected m_UseCache As Integer

    Private m_UserCredentials As UserCredentials
    Private m_EntityName As String = ""
    Private m_EntityMetaData As EntityLevelMetaData
    Private m_ParentSubType As ZalleviaSubTypeBase
    Private m_RecordID As Long = -1
    Private m_IsNewRecord As Boolean = True
    Private m_LastError As String = ""
    Private m_LastUserError As String = ""
    Private m_Fields As ZalleviaDataFieldsBase
    Private m_SubTypes As ZalleviaSubTypes
    Private m_TransactionID As String = ""
    Private m_TransactionCount As Integer
    Private m_LastTempID As Integer
    Private m_TempTableName As String = ""
    Private m_ContainerLinkedDataField As ZalleviaDataFieldBase

    Protected Sub New()
    End Sub

    ''' <summary>Deserialization: the subclass reads the record back.</summary>
    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
    End Sub

#Region "Identity and metadata"

    Public ReadOnly Property UserCredentials() As UserCredentials
        Get
            Return m_UserCredentials
        End Get
    End Property

    Public ReadOnly Property EntityName() As String
        Get
            Return m_EntityName
        End Get
    End Property

    ''' <summary>The entity's metadata, read once per configuration.</summary>
    Friend ReadOnly Property EntityMetaData() As EntityLevelMetaData
        Get
            If m_EntityMetaData Is Nothing Then m_EntityMetaData = MetadataSingleton.Instance().EntityMetaData(m_EntityName, m_UserCredentials)
            Return m_EntityMetaData
        End Get
    End Property

    Public ReadOnly Property EntityID() As Long
        Get
            Return EntityMetaData.ID
        End Get
    End Property

    Public ReadOnly Property EntityDisplayName() As String
        Get
            Return EntityMetaData.DisplayName
        End Get
    End Property

    Public ReadOnly Property EntityDisplayNameWCulture() As String
        Get
            Return EntityMetaData.DisplayNameWithCulture(m_UserCredentials.CultureID, m_UserCredentials)
        End Get
    End Property

    Public ReadOnly Property FieldLevelSecurity() As Boolean
        Get
            Return EntityMetaData.FieldLevelSecurity
        End Get
    End Property

    Public ReadOnly Property TrackRecordHistory() As Boolean
        Get
            Return EntityMetaData.TrackVersions
        End Get
    End Property

    Public ReadOnly Property RequireVersionComment() As Boolean
        Get
            Return EntityMetaData.RequireVersionComment
        End Get
    End Property

    Public ReadOnly Property SupportsDynamicSharing() As Boolean
        Get
            Return EntityMetaData.SupportsDynamicSharing
        End Get
    End Property

    ''' <summary>The entity's create procedure, as its metadata names it.</summary>
    Protected ReadOnly Property CreateSQL() As String
        Get
            Return EntityMetaData.spCreateRecord
        End Get
    End Property

    ''' <summary>The entity's update procedure, as its metadata names it.</summary>
    Protected ReadOnly Property UpdateSQL() As String
        Get
            Return EntityMetaData.spUpdateRecord
        End Get
    End Property

    ''' <summary>The key field: ID, or the integration key field when the entity has no ID field.</summary>
    Public ReadOnly Property PrimaryKey() As FieldAndParamName
        Get
            Dim key As FieldAndParamName = FieldAndParam("ID")
            If key.Field = "" Then key = FieldAndParam(INTEGRATION_ATTRIBUTE_PRIMARYKEYID)
            Return key
        End Get
    End Property

    ''' <summary>The field that numbers the records of a sub-type; empty names when there is none.</summary>
    Public ReadOnly Property SequenceField() As FieldAndParamName
        Get
            Dim name As String = ""
            For Each md As EntityFieldMetaData In EntityMetaData.Fields
                If md.IsSequence Then
                    name = md.Name
                    Exit For
                End If
            Next
            Return FieldAndParam(name)
        End Get
    End Property

    Private Function FieldAndParam(ByVal FieldName As String) As FieldAndParamName
        Dim result As New FieldAndParamName With {.Field = "", .ParamName = "", .SQLDataType = ""}
        Dim md As EntityFieldMetaData = If(FieldName = "", Nothing, EntityMetaData.Fields(FieldName))
        If md IsNot Nothing Then
            result.Field = md.Name
            result.ParamName = md.ParamName
            result.SQLDataType = md.SQLDataType
            result.SQLFieldSize = md.SQLFieldSize
        End If
        Return result
    End Function

#End Region

#Region "Record state"

    ''' <summary>The record's ID: -1 for a new record, 0 after a refused load.</summary>
    Public ReadOnly Property RecordID() As Long
        Get
            Return m_RecordID
        End Get
    End Property

    Protected Sub SetRecordID(ByVal ID As Long)
        m_RecordID = ID
    End Sub

    Public Property IsNewRecord() As Boolean
        Get
            Return m_IsNewRecord
        End Get
        Protected Set(ByVal value As Boolean)
            m_IsNewRecord = value
        End Set
    End Property

    ''' <summary>The value of the entity's name field, or "" when it has none.</summary>
    Public ReadOnly Property RecordName() As String
        Get
            For Each field As ZalleviaDataFieldBase In Fields
                If field.IsNameField Then Return Convert.ToString(field.Value)
            Next
            Return ""
        End Get
    End Property

    ''' <summary>A new record, a changed field or a changed sub-type makes the record dirty.</summary>
    Public ReadOnly Property IsDirty() As Boolean
        Get
            If m_IsNewRecord Then Return True
            For Each field As ZalleviaDataFieldBase In Fields
                If field.IsDirty Then Return True
            Next
            For Each subType As ZalleviaSubTypeBase In SubTypes
                If subType.IsDirty Then Return True
            Next
            Return False
        End Get
    End Property

    Public ReadOnly Property LastError() As String
        Get
            Return m_LastError
        End Get
    End Property

    ''' <summary>The message for the user about the last error.</summary>
    Public ReadOnly Property LastUserError() As String
        Get
            Return m_LastUserError
        End Get
    End Property

    Protected Sub SetLastError(ByVal Message As String)
        m_LastError = Message
    End Sub

    Protected Sub SetLastUserError(ByVal Message As String)
        m_LastUserError = Message
    End Sub

    Public Property EventsToFire() As MitaNexEvents

#End Region

#Region "Field values"

    ''' <summary>
    ''' The field's value; Nothing when the record has no such field. "ID", not a field itself,
    ''' gives the record ID, which is what sub-type links to the parent's ID read.
    ''' </summary>
    Public Function GetValue(ByVal FieldName As String) As Object
        Dim field As ZalleviaDataFieldBase = GetField(FieldName)
        If field IsNot Nothing Then Return field.Value
        If String.Compare(FieldName, "ID", True) = 0 Then Return m_RecordID
        Return Nothing
    End Function

    Public Sub SetValue(ByVal FieldName As String, ByVal Value As Object)
        Dim field As ZalleviaDataFieldBase = GetField(FieldName)
        If field Is Nothing Then Throw New ZalleviaDataFieldDoesNotExistException(m_EntityName, FieldName)
        field.SetValue(Value)
    End Sub

    ''' <summary>The named field, or Nothing.</summary>
    Public Function GetField(ByVal FieldName As String) As ZalleviaDataFieldBase
        Return Fields(FieldName)
    End Function

    ''' <summary>Sets a field's value, adding the field (without a SQL type) when the record lacks it.</summary>
    Public Sub SetAddValue(ByVal FieldName As String, ByVal Value As Object)
        SetAddValue(FieldName, "", Value)
    End Sub

    ''' <summary>
    ''' The XML of the record's changes: one element per changed field (its type, name, old and
    ''' new value), then the changes of the changed sub-types.
    ''' </summary>
    Public ReadOnly Property RecordChangeXML() As String
        Get
            Dim xml As New Text.StringBuilder
            For Each field As ZalleviaDataFieldBase In Fields
                If field.IsDirty Then
                    xml.AppendFormat("<Field Type=""{0}"" Name=""{1}""><Old>{2}</Old><New>{3}</New></Field>", SecurityElement.Escape(field.SQLDataType), SecurityElement.Escape(field.Name), SecurityElement.Escape(Convert.ToString(field.GetOldValue())), SecurityElement.Escape(Convert.ToString(field.Value)))
                End If
            Next
            For Each subType As ZalleviaSubTypeBase In SubTypes
                If subType.IsDirty Then xml.Append(subType.RecordChangeXML)
            Next
            Return xml.ToString()
        End Get
    End Property

#End Region

#Region "Sub-type structure"

    ''' <summary>0 for a top-level record, one more per sub-type below it.</summary>
    Public ReadOnly Property SubTypeLevel() As Integer
        Get
            Return If(m_ParentSubType Is Nothing, 0, m_ParentSubType.SubTypeLevel)
        End Get
    End Property

    ''' <summary>The sub-type the record belongs to, or Nothing for a top-level record.</summary>
    Public ReadOnly Property ParentSubType() As ZalleviaSubTypeBase
        Get
            Return m_ParentSubType
        End Get
    End Property

    ''' <summary>The record whose sub-type holds this one, or Nothing.</summary>
    Public ReadOnly Property ParentGE() As MitaNexBase
        Get
            Return If(m_ParentSubType Is Nothing, Nothing, m_ParentSubType.ParentGE)
        End Get
    End Property

    ''' <summary>
    ''' A new temporary ID for a sub-type record to create. The top-level record hands them out,
    ''' ascending, so they are unique in its whole save.
    ''' </summary>
    Protected ReadOnly Property NewSubTypeRecordTempID() As Integer
        Get
            If ParentGE IsNot Nothing Then Return ParentGE.NewSubTypeRecordTempID
            m_LastTempID += 1
            Return m_LastTempID
        End Get
    End Property

    ''' <summary>
    ''' The name of the temporary table that collects the IDs of the sub-type records a save
    ''' creates; the top-level record holds it. "" until Create asks for one.
    ''' </summary>
    Protected Friend Function SubTypeAddTempTableName(ByVal Create As Boolean) As String
        If ParentGE IsNot Nothing Then Return ParentGE.SubTypeAddTempTableName(Create)
        If Create AndAlso m_TempTableName = "" Then m_TempTableName = "#SubTypeAdd" & Guid.NewGuid().ToString("N")
        Return m_TempTableName
    End Function

#End Region

#Region "Embedded objects and dynamic sharing"

    ''' <summary>The field of the container record that links to this record, when it is embedded.</summary>
    Public ReadOnly Property ContainerLinkedDataField() As ZalleviaDataFieldBase
        Get
            Return m_ContainerLinkedDataField
        End Get
    End Property

    Protected Friend Sub SetContainerLinkedDataField(ByVal Field As ZalleviaDataFieldBase)
        m_ContainerLinkedDataField = Field
    End Sub

    ''' <summary>Whether the record belongs to a container record; by default, when it is embedded in one.</summary>
    Public Overridable ReadOnly Property ContainerOwnsRecord() As Boolean
        Get
            Return m_ContainerLinkedDataField IsNot Nothing
        End Get
    End Property

    ''' <summary>Whether a shared record names no owner. The base knows no owner fields.</summary>
    Public Overridable ReadOnly Property SharedRecordHasNoOwner() As Boolean
        Get
            Return False
        End Get
    End Property

    ''' <summary>Whether the shared data changed; by default, whether the record is dirty.</summary>
    Public Overridable ReadOnly Property SharedObjectDataIsDirty() As Boolean
        Get
            Return IsDirty
        End Get
    End Property

#End Region

#Region "Transaction bookkeeping"

    ''' <summary>The transaction the record takes part in, or "".</summary>
    Public ReadOnly Property CurrentTransactionID() As String
        Get
            Return m_TransactionID
        End Get
    End Property

    Protected Sub SetCurrentTransactionID(ByVal TransactionID As String)
        m_TransactionID = If(TransactionID, "")
    End Sub

    ''' <summary>How many transactions the record began and has not finished.</summary>
    Public ReadOnly Property CurrentTransactionCount() As Integer
        Get
            Return m_TransactionCount
        End Get
    End Property

    Protected Sub IncrementCurrentTransactionCount()
        m_TransactionCount += 1
    End Sub

    ''' <summary>Counts one transaction finished; the count does not go below 0.</summary>
    Protected Sub DecrementCurrentTransactionCount()
        If m_TransactionCount > 0 Then m_TransactionCount -= 1
    End Sub

    Protected Sub ResetCurrentTransactionCount()
        m_TransactionCount = 0
    End Sub

#End Region

#Region "Overloads of the full forms"

    ''' <summary>Configures the object for a new record of the entity.</summary>
    Public Sub Config(ByVal UserCredentials As UserCredentials, ByVal EntityName As String)
        Config(UserCredentials, EntityName, -1)
    End Sub

    ''' <summary>Configures the object as a new record of the sub-type.</summary>
    Public Sub Config(ByVal SubType As ZalleviaSubTypeBase)
        Config(SubType, -1)
    End Sub

    ''' <summary>Loads the record from an XML file, or XML text after its prefix character, replacing the sub-types.</summary>
    Public Sub Load(ByVal FileName As String)
        Load(FileName, False)
    End Sub

    ''' <summary>Saves in the current transaction, showing messages when the credentials allow it.</summary>
    Public Function Save() As Boolean
        Return Save(m_UserCredentials IsNot Nothing AndAlso m_UserCredentials.AllowGUI)
    End Function

    Public Function Save(ByVal AllowGUI As Boolean) As Boolean
        Dim errorString As String = ""
        Return Save(AllowGUI, errorString, m_TransactionID)
    End Function

    Public Function Save(ByVal AllowGUI As Boolean, ByRef ErrorString As String) As Boolean
        Return Save(AllowGUI, ErrorString, m_TransactionID)
    End Function

    ''' <summary>Deletes the record in the current transaction.</summary>
    Public Function Delete() As Boolean
        Return Delete(m_TransactionID)
    End Function

    ''' <summary>Begins a transaction, nested in the current one if there is one; returns its ID.</summary>
    Public Function BeginTransaction() As String
        Return BeginTransaction(m_TransactionID)
    End Function

    Public Function Validate() As Boolean
        Dim errorString As String = ""
        Return Validate(errorString)
    End Function

    ''' <summary>Validates the record; the messages are left in ErrorString and LastError.</summary>
    Public Function Validate(ByRef ErrorString As String) As Boolean
        Return InnerValidate(ErrorString)
    End Function

    ''' <summary>The readable form of the record's changes.</summary>
    Public ReadOnly Property RecordChangeString() As String
        Get
            Return RecordChangeString("")
        End Get
    End Property

    Public Sub Clone(ByVal Source As MitaNexBase)
        Clone(Source, False)
    End Sub

    ''' <summary>
    ''' Copies the source's fields and sub-type records into this record, keeping its record ID.
    ''' A clone makes the fields copies of the source's; a merge only sets the source's values,
    ''' keeping the other fields. Sub-types are copied the same way.
    ''' </summary>
    Public Sub Clone(ByVal Source As MitaNexBase, ByVal Merge As Boolean)
        If Merge Then
            For Each field As ZalleviaDataFieldBase In Source.Fields
                SetAddValue(field.Name, field.SQLDataType, field.Value)
            Next
        Else
            Fields.Clone(Source.Fields)
        End If
        For Each subType As ZalleviaSubTypeBase In Source.SubTypes
            CloneSubType(subType, Merge)
        Next
    End Sub

    Public Sub Merge(ByVal Source As MitaNexBase)
        Clone(Source, True)
    End Sub

#End Region

#Region "Lifecycle hooks: a subclass may refuse (Before...) or follow up (After...)"

    Protected Overridable Function OnBeforeLoadRecord(ByVal ID As Long) As Boolean
        Return True
    End Function

    Protected Overridable Function OnBeforeLoadRecord(ByVal DataRow As DataRow) As Boolean
        Return True
    End Function

    Protected Overridable Function OnBeforeLoadRecord(ByVal DataReader As IDataReader) As Boolean
        Return True
    End Function

    Protected Overridable Function OnBeforeLoadRecord(ByVal FileName As String) As Boolean
        Return True
    End Function

    Protected Overridable Sub OnAfterLoadRecord()
    End Sub

    Protected Overridable Function OnBeforeNewRecord() As Boolean
        Return True
    End Function

    Protected Overridable Sub OnAfterNewRecord()
    End Sub

    Protected Overridable Function OnBeforeSaveRecord(ByVal AllowGUI As Boolean, ByRef ErrorString As String, ByVal TransactionID As String) As Boolean
        Return True
    End Function

    Protected Overridable Sub OnAfterSaveRecord(ByVal AllowGUI As Boolean, ByVal TransactionID As String)
    End Sub

    Protected Overridable Function OnBeforeDeleteRecord(ByVal TransactionID As String) As Boolean
        Return True
    End Function

    Protected Overridable Sub OnAfterDeleteRecord(ByVal TransactionID As String)
    End Sub

    Protected Overridable Function OnBeforeValidateRecord(ByRef ErrorString As String) As Boolean
        Return True
    End Function

    Protected Overridable Sub OnAfterValidateRecord(ByRef ErrorString As String)
    End Sub

    ''' <summary>Validates every sub-type; their messages are added to ErrorString.</summary>
    Protected Overridable Function ValidateSubTypes(ByRef ErrorString As String) As Boolean
        Dim valid As Boolean = True
        For Each subType As ZalleviaSubTypeBase In SubTypes
            If Not subType.Validate(ErrorString) Then valid = False
        Next
        Return valid
    End Function

#End Region

End Class
