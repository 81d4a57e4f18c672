Imports System.Globalization

''' <summary>
''' One field of an entity object: its value, the value it had before its first change, and the
''' field's metadata. An added field (one the entity's metadata does not have) carries its own SQL
''' type and is not written to the entity's table.
''' </summary>
Public MustInherit Class ZalleviaDataFieldBase

    ''' <summary>Field events to raise. The base raises none.</summary>
    Public Enum ZalleviaDataFieldEvents
        None = 0
    End Enum

    Private ReadOnly m_GE As MitaNexBase
    Private ReadOnly m_Name As String
    Private m_Added As Boolean
    Private m_SQLDataType As String
    Private m_Value, m_OldValue As Object
    Private m_Dirty As Boolean
    Private m_LastError As String
    Private m_EmbeddedObject As MitaNexBase
    Protected m_CanEdit As Boolean = True

    Protected Sub New(ByVal GE As MitaNexBase, ByVal Name As String, ByVal Added As Boolean, ByVal SQLDataType As String)
        m_GE = GE
        m_Name = Name
        m_Added = Added
        m_SQLDataType = If(SQLDataType, "")
    End Sub

    Public ReadOnly Property Name() As String
        Get
            Return m_Name
        End Get
    End Property

    ''' <summary>The entity object the field belongs to.</summary>
    Public ReadOnly Property ParentGE() As MitaNexBase
        Get
            Return m_GE
        End Get
    End Property

    Public Property EventsToFire() As ZalleviaDataFieldEvents

#Region "Value"

    Public Property Value() As Object
        Get
            Return m_Value
        End Get
        Set(ByVal NewValue As Object)
            SetValue(NewValue)
        End Set
    End Property

    ''' <summary>
    ''' Sets the value (DBNull is kept as Nothing). The field becomes dirty only when the value's
    ''' text changes, and keeps the value from before its first change as the old value.
    ''' </summary>
    Public Sub SetValue(ByVal NewValue As Object)
        If IsDBNull(NewValue) Then NewValue = Nothing
        If Not m_Dirty AndAlso Convert.ToString(NewValue) <> Convert.ToString(m_Value) Then
            m_OldValue = m_Value
            m_Dirty = True
        End If
        m_Value = NewValue
    End Sub

    ''' <summary>Sets the value as the stored one: the field is clean afterwards.</summary>
    Protected Sub SetStoredValue(ByVal NewValue As Object)
        If IsDBNull(NewValue) Then NewValue = Nothing
        m_Value = NewValue
        ClearDirty()
    End Sub

    Public ReadOnly Property IsDirty() As Boolean
        Get
            Return m_Dirty
        End Get
    End Property

    ''' <summary>Makes the current value the stored one.</summary>
    Public Sub ClearDirty()
        m_Dirty = False
        m_OldValue = m_Value
    End Sub

    ''' <summary>The value before the first change since the field was last clean.</summary>
    Public Function GetOldValue() As Object
        Return m_OldValue
    End Function

    ''' <summary>
    ''' The value handed to the stored procedures. Encryption is the database's: the client holds
    ''' no key, so this is the value.
    ''' </summary>
    Public ReadOnly Property EncryptedData() As Object
        Get
            Return m_Value
        End Get
    End Property

    ''' <summary>
    ''' Copies the value state, SQL type and edit permission of another field (not its name or
    ''' linked entity object).
    ''' </summary>
    Public Sub Clone(ByVal Source As ZalleviaDataFieldBase)
        m_Added = Source.m_Added
        m_SQLDataType = Source.m_SQLDataType
        m_Value = Source.m_Value
        m_OldValue = Source.m_OldValue
        m_Dirty = Source.m_Dirty
        m_CanEdit = Source.m_CanEdit
        EventsToFire = Source.EventsToFire
    End Sub

    ''' <summary>
    ''' A changed field the user may not edit, and a required field left empty, fail; the message
    ''' is then in GetLastError.
    ''' </summary>
    Public Function Validate() As Boolean
        m_LastError = Nothing
        If m_Dirty AndAlso Not m_CanEdit Then
            m_LastError = String.Format("You do not have permission to change {0}.", DisplayNameWCulture)
        ElseIf IsRequired AndAlso Convert.ToString(m_Value).Trim.Length = 0 Then
            m_LastError = String.Format("{0} is required.", DisplayNameWCulture)
        End If
        Return m_LastError Is Nothing
    End Function

    Public Function GetLastError() As String
        Return m_LastError
    End Function

    ''' <summary>
    ''' The field as a stored procedure argument, ParamName=value. Text types give a Unicode literal
    ''' with its quotes doubled, numbers and bits their invariant digits, dates an ISO literal; an
    ''' empty value of any type but text gives NULL.
    ''' </summary>
    Public Function GetProcFormat() As String
        Dim text As String = Convert.ToString(m_Value, CultureInfo.InvariantCulture)
        Dim number As Double
        Dim literal As String
        If TypeOf m_Value Is Date Then text = CDate(m_Value).ToString("yyyy-MM-ddTHH:mm:ss.fff", CultureInfo.InvariantCulture)
        Select Case LCase(SQLDataType)
            Case "char", "nchar", "varchar", "nvarchar", "text", "ntext", "varchar(max)", "nvarchar(max)"
                literal = "N'" & text.Replace("'", "''") & "'"
            Case "bit"
                literal = If(text.Length = 0, "NULL", If(text = "1" OrElse String.Equals(text, "True", StringComparison.OrdinalIgnoreCase), "1", "0"))
            Case "bigint", "int", "integer", "smallint", "tinyint", "decimal", "numeric", "money", "smallmoney", "float", "real"
                literal = If(Double.TryParse(text, NumberStyles.Float, CultureInfo.InvariantCulture, number), text, "NULL")
            Case Else
                literal = If(text.Length = 0, "NULL", "N'" & text.Replace("'", "''") & "'")
        End Select
        Return ParamName & "=" & literal
    End Function

#End Region

#Region "Metadata"

    ''' <summary>
    ''' Reads the field's metadata, or gives Fallback for an added field or an entity object
    ''' without credentials. The metadata list hands out one shared object positioned on the last
    ''' field asked for, so every read looks the field up again.
    ''' </summary>
    Protected Function FromMetaData(Of T)(ByVal Read As Func(Of EntityFieldMetaData, T), ByVal Fallback As T) As T
        If m_Added OrElse m_GE.UserCredentials Is Nothing Then Return Fallback
        Dim md As EntityFieldMetaData = m_GE.EntityMetaData.Fields(m_Name)
        If md Is Nothing Then Return Fallback
        Return Read(md)
    End Function

    Public ReadOnly Property ParamName() As String
        Get
            Return FromMetaData(Function(md) md.ParamName, "@" & m_Name)
        End Get
    End Property

    Public ReadOnly Property DisplayNameWCulture() As String
        Get
            Return FromMetaData(Function(md) md.DisplayNameWithCulture(m_GE.UserCredentials.CultureID, m_GE.UserCredentials), m_Name)
        End Get
    End Property

    Public ReadOnly Property SQLDataType() As String
        Get
            Return If(FromMetaData(Function(md) md.SQLDataType, m_SQLDataType), "")
        End Get
    End Property

    Public ReadOnly Property SQLFieldSize() As Integer
        Get
            Return FromMetaData(Function(md) md.SQLFieldSize, 0)
        End Get
    End Property

    Public ReadOnly Property SQLAllowNull() As Boolean
        Get
            Return FromMetaData(Function(md) md.SQLAllowNull, True)
        End Get
    End Property

    ''' <summary>Whether the field is written by the entity's stored procedures; added fields are not.</summary>
    Public ReadOnly Property Updateable() As Boolean
        Get
            Return FromMetaData(Function(md) md.Updateable, False)
        End Get
    End Property

    Public ReadOnly Property InTable() As Boolean
        Get
            Return FromMetaData(Function(md) md.InTable, True)
        End Get
    End Property

    Public ReadOnly Property IsNameField() As Boolean
        Get
            Return FromMetaData(Function(md) md.IsNameField, False)
        End Get
    End Property

    Public ReadOnly Property IsRequired() As Boolean
        Get
            Return FromMetaData(Function(md) md.IsRequired, False)
        End Get
    End Property

    Public ReadOnly Property LinkType() As FieldLinkType
        Get
            Return FromMetaData(Function(md) md.LinkType, FieldLinkType.Standard)
        End Get
    End Property

    Public ReadOnly Property LinkedEntity() As String
        Get
            Return If(FromMetaData(Function(md) md.LinkedEntity, ""), "")
        End Get
    End Property

    Public ReadOnly Property LinkedEntityField() As String
        Get
            Return If(FromMetaData(Function(md) md.LinkedEntityField, ""), "")
        End Get
    End Property

    ''' <summary>For a sub-type record's field: the parent field it takes its value from.</summary>
    Public ReadOnly Property ParentLinkedValue() As String
        Get
            Return If(FromMetaData(Function(md) md.ParentLinkedValue, ""), "")
        End Get
    End Property

    Public ReadOnly Property spDynamicFlowdown() As String
        Get
            Return If(FromMetaData(Function(md) md.spDynamicFlowdown, ""), "")
        End Get
    End Property

    Public ReadOnly Property TextInterpretationMode() As TextInterpretationMode
        Get
            Return FromMetaData(Function(md) md.TextInterpretationMode, TextInterpretationMode.None)
        End Get
    End Property

    Public ReadOnly Property VirtualFieldType() As String
        Get
            Return If(FromMetaData(Function(md) md.VirtualFieldType, ""), "")
        End Get
    End Property

    Public ReadOnly Property JoinForeignKey() As String
        Get
            Return If(FromMetaData(Function(md) md.JoinForeignKey, ""), "")
        End Get
    End Property

    Public ReadOnly Property JoinedField() As String
        Get
            Return If(FromMetaData(Function(md) md.JoinedField, ""), "")
        End Get
    End Property

#End Region

#Region "Linked entity object"

    ''' <summary>
    ''' The entity object of the record the field links to, made on first use by the application
    ''' of the field's entity object (late bound: the base knows no application type); a value
    ''' that is not a positive record ID gives a new record. Nothing when the field links to no
    ''' entity or the entity object has no application.
    ''' </summary>
    Public ReadOnly Property EmbeddedObject() As MitaNexBase
        Get
            If m_EmbeddedObject Is Nothing AndAlso LinkedEntity <> "" Then
                Dim app As Object = CObj(m_GE).Application
                If app IsNot Nothing Then
                    Dim id As Long = -1
                    If IsNumeric(m_Value) AndAlso CLng(m_Value) > 0 Then id = CLng(m_Value)
                    m_EmbeddedObject = CType(app.GetEntityObject(LinkedEntity, id), MitaNexBase)
                    If m_EmbeddedObject IsNot Nothing Then m_EmbeddedObject.SetContainerLinkedDataField(Me)
                End If
            End If
            Return m_EmbeddedObject
        End Get
    End Property

    ''' <summary>Whether the linked entity object has been made.</summary>
    Public ReadOnly Property EmbeddedObjectExists() As Boolean
        Get
            Return m_EmbeddedObject IsNot Nothing
        End Get
    End Property

    ''' <summary>
    ''' Saves the linked entity object, in the given transaction when UseTransaction is True and in
    ''' its own otherwise, then points the field at its record. False when it has not been made or
    ''' its save failed.
    ''' </summary>
    Public Function SaveEmbeddedObject(ByVal UseTransaction As Boolean, ByRef ErrorString As String, ByVal TransactionID As String) As Boolean
        If m_EmbeddedObject Is Nothing Then Return False
        If Not m_EmbeddedObject.Save(False, ErrorString, If(UseTransaction, TransactionID, m_EmbeddedObject.CurrentTransactionID)) Then Return False
        If m_EmbeddedObject.RecordID > 0 Then SetValue(m_EmbeddedObject.RecordID)
        Return True
    End Function

#End Region

End Class

''' <summary>
''' The field class of the generic entity.
''' </summary>
Public Class ZalleviaDataField
    Inherits ZalleviaDataFieldBase

    ''' <summary>A field of the entity's metadata.</summary>
    Public Sub New(ByVal GE As MitaNexBase, ByVal Name As String)
        MyBase.New(GE, Name, False, "")
    End Sub

    ''' <summary>A field with a value; Added marks it as not in the entity's metadata.</summary>
    Public Sub New(ByVal GE As MitaNexBase, ByVal Name As String, ByVal Added As Boolean, ByVal SQLDataType As String, ByVal Value As Object)
        MyBase.New(GE, Name, Added, SQLDataType)
        SetStoredValue(Value)
    End Sub

    ''' <summary>The metadata's default value, "" when there is none.</summary>
    Public ReadOnly Property DefaultValue() As String
        Get
            Return If(FromMetaData(Function(md) md.DefaultValue, ""), "")
        End Get
    End Property

    ''' <summary>Whether the user may change the field; a changed field he may not edit fails Validate. Reading is not restricted here.</summary>
    Public Sub SetUserPermissions(ByVal CanRead As Boolean, ByVal CanEdit As Boolean)
        m_CanEdit = CanEdit
    End Sub

    ''' <summary>Sets the value; Stored applies it as the stored value, leaving the field clean.</summary>
    Public Sub ApplyValue(ByVal Value As Object, ByVal Stored As Boolean)
        If Stored Then
            SetStoredValue(Value)
        Else
            SetValue(Value)
        End If
    End Sub

    Public Sub ApplyDefaultValue()
        ApplyValue(DefaultValue, True)
    End Sub
End Class
