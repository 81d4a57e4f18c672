' Wraps one row of entity-field metadata and exposes its columns as typed, read-only properties.
' Each property reads its column through the base class's Item accessor with a TypeCode, and
' StringDecoder decodes the column names at run time. Several properties turn stored text into
' enums, or map the stored SQL type name onto SqlDbType, DbType or a .NET Type. Lookups reach
' sibling tables of the same DataSet by index: Tables(0) for joined entities, Tables(2) for field
' values and Tables(3) for dynamic sharing relationships. The two child lists are built lazily
' from the current row's child rows and cached until ID no longer matches the ID they were built
' for.
Imports Microsoft.VisualBasic
Imports System.Data
Imports System.Xml
Imports Zallevia.Framework.DataServices

''' <summary>
''' MustInherit means only derived classes are ever created, and the Friend constructor limits
''' creation to this assembly.
''' </summary>
Public MustInherit Class EntityFieldMetaData
    Inherits ReadDataRow 'base class

    Private _Dt As DataTable
    ''' <summary>
    ''' The array has two slots, indexes 0 and 1. The constructor fills only slot 0, with the parent
    ''' key.
    ''' </summary>
    Private _Pkeys(1) As Object
    Private _Rows() As DataRow
    ''' <summary>
    ''' Starts at -1, one below the first row index of 0.
    ''' </summary>
    Private _Pos As Integer = -1
    ''' <summary>
    ''' Both this cache and _DynamicSharingRelationships start empty and are filled on first read of
    ''' their public properties. Each is discarded when the list's EntityFieldsID no longer equals
    ''' ID.
    ''' </summary>
    Private _FieldValues As EntityFieldValueMetaDataList
    Private _DynamicSharingRelationships As DynamicSharingRelationshipMetaDataList
    ' private member declarations
    Private _Entity As EntityLevelMetaData

    ''' <summary>
    ''' Stores the owning entity, the field table, the parent key and the row set. Nothing is read
    ''' from the rows here, so every column read happens later through the properties.
    ''' </summary>
    Friend Sub New(ByVal Entity As EntityLevelMetaData, ByVal Dt As DataTable, ByVal ParentPkey As Long, ByVal Rows() As System.Data.DataRow)
        MyBase.New()
        _Entity = Entity
        Me.Dt = Dt
        ' Writes into the existing two-slot array returned by the Pkeys getter instead of
        ' replacing the array.
        Pkeys(0) = ParentPkey
        Me.Rows = Rows
        ' The field-values cache starts empty, so the first read of FieldValues builds it.
        _FieldValues = Nothing
    End Sub

    ''' <summary>
    ''' Setting this to Nothing makes the next read of FieldValues rebuild the list from the current
    ''' row's child rows.
    ''' </summary>
    Protected Property FieldValuesPtr() As EntityFieldValueMetaDataList
        Get
            Return _FieldValues
        End Get
        Set(ByVal Value As EntityFieldValueMetaDataList)
            _FieldValues = Value
        End Set
    End Property

    ''' <summary>
    ''' Backing access for the DynamicSharingRelationships cache. Clearing it forces a rebuild from
    ''' Tables(3) on the next read.
    ''' </summary>
    Protected Property DynamicSharingRelationshipPtr() As DynamicSharingRelationshipMetaDataList
        Get
            Return _DynamicSharingRelationships
        End Get
        Set(ByVal Value As DynamicSharingRelationshipMetaDataList)
            _DynamicSharingRelationships = Value
        End Set
    End Property

    Protected Property Dt() As DataTable
        Get
            Return _Dt
        End Get
        Set(ByVal Value As DataTable)
            _Dt = Value
        End Set
    End Property

    Protected Property Pkeys() As Object()
        Get
            Return _Pkeys
        End Get
        Set(ByVal Value As Object())
            _Pkeys = Value
        End Set
    End Property

    Protected Property Rows() As DataRow()
        Get
            Return _Rows
        End Get
        Set(ByVal Value As DataRow())
            _Rows = Value
        End Set
    End Property

    Protected Property Pos() As Integer
        Get
            Return _Pos
        End Get
        Set(ByVal Value As Integer)
            _Pos = Value
        End Set
    End Property

    ''' <summary>
    ''' Both child-list getters compare this value with the cached list's EntityFieldsID to decide
    ''' whether the cache still belongs to the current row.
    ''' </summary>
    Public ReadOnly Property ID() As Long
        Get
            Return CLng(Me.Item(StringDecoder.Decode("ᒲᒭ"), TypeCode.Int64))
        End Get
    End Property


    Public ReadOnly Property Entity() As Zallevia.Framework.BusinessLogic.EntityLevelMetaData
        Get
            Return _Entity
        End Get
    End Property

    Public ReadOnly Property EntityID() As Long
        Get
            Return CLng(Me.Item(StringDecoder.Decode("ᒮᓗᓝᓒᓝᓢᒲᒭ"), TypeCode.Int64))
        End Get
    End Property

    Public ReadOnly Property Sequence() As Integer
        Get
            Return CInt(Me.Item(StringDecoder.Decode("ᒼᓎᓚᓞᓎᓗᓌᓎ"), TypeCode.Int32))
        End Get
    End Property


    Public ReadOnly Property Name() As String
        Get
            ' The value is trimmed. DynamicSharingRelationshipExists compares it, ignoring case,
            ' with the related-field column of sharing rows.
            Return Trim$(CStr(Me.Item(StringDecoder.Decode("ᒷᓊᓖᓎ"), TypeCode.String)))
        End Get
    End Property

    Public ReadOnly Property DisplayName() As String
        Get
            Return Trim$(CStr(Me.Item(StringDecoder.Decode("ᒭᓒᓜᓙᓕᓊᓢᒷᓊᓖᓎ"), TypeCode.String)))
        End Get
    End Property

    ''' <summary>
    ''' Default property, so callers can index the object directly. The text comes from
    ''' CultureUtility.GetDisplayNameWithCulture, which is given this field's DisplayCultureStringID
    ''' and its trimmed DisplayName.
    ''' </summary>
    Default Public ReadOnly Property DisplayNameWithCulture(ByVal CultureID As Long, ByVal UserCredentials As UserCredentials) As String
        Get
            Return CultureUtility.GetDisplayNameWithCulture(DisplayCultureStringID, CultureID, DisplayName, UserCredentials)
        End Get
    End Property

    ''' <summary>
    ''' Overload of the default property that also passes AutoMapDisplayName through to
    ''' CultureUtility, along with the same culture string ID and DisplayName.
    ''' </summary>
    Default Public ReadOnly Property DisplayNameWithCulture(ByVal CultureID As Long, ByVal AutoMapDisplayName As Boolean, ByVal UserCredentials As UserCredentials) As String
        Get
            Return CultureUtility.GetDisplayNameWithCulture(DisplayCultureStringID, CultureID, AutoMapDisplayName, DisplayName, UserCredentials)
        End Get
    End Property

    Public ReadOnly Property BaseTable() As String
        Get
            ' Uses Convert.ToString rather than CStr. Convert.ToString turns Nothing and
            ' DBNull.Value into an empty string, so Trim runs on a string either way.
            Return (Convert.ToString(Me.Item(StringDecoder.Decode("ᒫᓊᓜᓎᒽᓊᓋᓕᓎ"), TypeCode.String))).Trim
        End Get
    End Property

    Public ReadOnly Property Description() As String
        Get
            Return Trim$(CStr(Me.Item(StringDecoder.Decode("ᒭᓎᓜᓌᓛᓒᓙᓝᓒᓘᓗ"), TypeCode.String)))
        End Get
    End Property

    Public ReadOnly Property DefaultValue() As String
        Get
            Return Trim$(CStr(Me.Item(StringDecoder.Decode("ᒭᓎᓏᓊᓞᓕᓝᒿᓊᓕᓞᓎ"), TypeCode.String)))
        End Get
    End Property

    Public ReadOnly Property Category() As String
        Get
            Return Trim$(CStr(Me.Item(StringDecoder.Decode("ᒬᓊᓝᓎᓐᓘᓛᓢ"), TypeCode.String)))
        End Get
    End Property

    Public ReadOnly Property Width() As Integer
        Get
            Return CInt(Me.Item(StringDecoder.Decode("ᓀᓒᓍᓝᓑ"), TypeCode.Int32))
        End Get
    End Property

    Public ReadOnly Property Alignment() As FieldAlignment
        Get
            ' The column is read as Int16, widened with CInt, then cast to FieldAlignment. A
            ' stored number with no matching enum member still converts, but to an unnamed value.
            Return CType(CInt(Me.Item(StringDecoder.Decode("ᒪᓕᓒᓐᓗᓖᓎᓗᓝ"), TypeCode.Int16)), FieldAlignment)
        End Get
    End Property

    Public ReadOnly Property Type() As FieldGenericDataType
        Get
            ' Same Int16-to-enum chain as Alignment, giving the field's generic data type.
            Return CType(CInt(Me.Item(StringDecoder.Decode("ᒽᓢᓙᓎ"), TypeCode.Int16)), FieldGenericDataType)
        End Get
    End Property

    Public ReadOnly Property ParamName() As String
        Get
            Return Trim$(CStr(Me.Item(StringDecoder.Decode("ᒹᓊᓛᓊᓖᒷᓊᓖᓎ"), TypeCode.String)))
        End Get
    End Property

    Public ReadOnly Property ParentLinkedValue() As String
        Get
            Return Trim$(CStr(Me.Item(StringDecoder.Decode("ᒹᓊᓛᓎᓗᓝᒵᓒᓗᓔᓎᓍᒿᓊᓕᓞᓎ"), TypeCode.String)))
        End Get
    End Property

    Public ReadOnly Property ExtendedType() As String
        Get
            Return Trim$(CStr(Me.Item(StringDecoder.Decode("ᒮᓡᓝᓎᓗᓍᓎᓍᒽᓢᓙᓎ"), TypeCode.String)))
        End Get
    End Property

    Public ReadOnly Property LinkedEntity() As String
        Get
            Return Trim$(CStr(Me.Item(StringDecoder.Decode("ᒵᓒᓗᓔᓎᓍᒮᓗᓝᓒᓝᓢ"), TypeCode.String)))
        End Get
    End Property

    Public ReadOnly Property LinkedEntityField() As String
        Get
            Return Trim$(CStr(Me.Item(StringDecoder.Decode("ᒵᓒᓗᓔᓎᓍᒮᓗᓝᓒᓝᓢᒯᓒᓎᓕᓍ"), TypeCode.String)))
        End Get
    End Property

    Public ReadOnly Property LinkType() As FieldLinkType
        Get
            ' The comparison ignores case and trims the stored text first. Every value that does
            ' not match, including an empty string, gives Standard.
            If String.Compare(Me.Item(StringDecoder.Decode("ᒵᓒᓗᓔᒽᓢᓙᓎ"), TypeCode.String).ToString.Trim(), StringDecoder.Decode("ᒮᓖᓋᓎᓍᓍᓎᓍ"), True) = 0 Then
                Return FieldLinkType.Embedded
            Else
                'If we are not embedded, we are standard.
                Return FieldLinkType.Standard
            End If
        End Get
    End Property

    Public ReadOnly Property Updateable() As Boolean
        Get
            Return CBool(Me.Item(StringDecoder.Decode("ᒾᓙᓍᓊᓝᓎᓊᓋᓕᓎ"), TypeCode.Boolean))
        End Get
    End Property

    Public ReadOnly Property HelpTextCultureStringName() As String
        Get
            ' Unlike most string properties here, this value is returned untrimmed.
            Return CType(Me.Item(StringDecoder.Decode("ᒱᓎᓕᓙᒽᓎᓡᓝᒬᓞᓕᓝᓞᓛᓎᒼᓝᓛᓒᓗᓐᒷᓊᓖᓎ"), TypeCode.String), String)
        End Get
    End Property

    Public ReadOnly Property HelpTextCultureStringID() As Long
        Get
            Return CType(Me.Item(StringDecoder.Decode("ᒱᓎᓕᓙᒽᓎᓡᓝᒬᓞᓕᓝᓞᓛᓎᒼᓝᓛᓒᓗᓐᒲᒭ"), TypeCode.Int64), Long)
        End Get
    End Property


    Public ReadOnly Property HelpText() As String
        Get
            Return Trim$(CStr(Me.Item(StringDecoder.Decode("ᒱᓎᓕᓙᒽᓎᓡᓝ"), TypeCode.String)))
        End Get
    End Property

    Public ReadOnly Property HelpObject() As String
        Get
            Return Trim$(CStr(Me.Item(StringDecoder.Decode("ᒱᓎᓕᓙᒸᓋᓓᓎᓌᓝ"), TypeCode.String)))
        End Get
    End Property

    Public ReadOnly Property HelpURL() As String
        Get
            Return Trim$(CStr(Me.Item(StringDecoder.Decode("ᒱᓎᓕᓙᒾᒻᒵ"), TypeCode.String)))
        End Get
    End Property

    Public ReadOnly Property SQLDataType() As String
        Get
            Return Trim$(CStr(Me.Item(StringDecoder.Decode("ᒼᒺᒵᒭᓊᓝᓊᒽᓢᓙᓎ"), TypeCode.String)))
        End Get
    End Property

    Public ReadOnly Property ToSqlType() As SqlDbType
        Get
            ' Maps the trimmed SQLDataType text onto SqlDbType. A name that no case lists falls
            ' out of the Select, and the property returns SqlDbType's zero value, BigInt.
            Select Case SQLDataType
                ' Two stored spellings map to the same SqlDbType here, and the same pairing
                ' appears in the VarChar case below.
                Case StringDecoder.Decode("ᓗᓟᓊᓛᓌᓑᓊᓛ"), StringDecoder.Decode("ᓗᓟᓊᓛᓌᓑᓊᓛᒑᓖᓊᓡᒒ")
                    Return SqlDbType.NVarChar
                Case StringDecoder.Decode("ᓗᓝᓎᓡᓝ")
                    Return SqlDbType.NText
                Case StringDecoder.Decode("ᓗᓌᓑᓊᓛ")
                    Return SqlDbType.NChar
                Case StringDecoder.Decode("ᓟᓊᓛᓌᓑᓊᓛ"), StringDecoder.Decode("ᓟᓊᓛᓌᓑᓊᓛᒑᓖᓊᓡᒒ")
                    Return SqlDbType.VarChar
                Case StringDecoder.Decode("ᓝᓎᓡᓝ")
                    Return SqlDbType.Text
                Case StringDecoder.Decode("ᓌᓑᓊᓛ")
                    Return SqlDbType.Char
                Case StringDecoder.Decode("ᓍᓊᓝᓎᓝᓒᓖᓎ")
                    Return SqlDbType.DateTime
                Case StringDecoder.Decode("ᓝᓒᓖᓎ")
                    Return SqlDbType.Time
                Case StringDecoder.Decode("ᓋᓒᓝ")
                    Return SqlDbType.Bit
                Case StringDecoder.Decode("ᓋᓒᓗᓊᓛᓢ")
                    Return SqlDbType.Binary
                Case StringDecoder.Decode("ᓟᓊᓛᓋᓒᓗᓊᓛᓢ")
                    Return SqlDbType.VarBinary
                Case StringDecoder.Decode("ᓐᓞᓒᓍ")
                    Return SqlDbType.UniqueIdentifier
                Case StringDecoder.Decode("ᓖᓘᓗᓎᓢ")
                    Return SqlDbType.Money
                Case StringDecoder.Decode("ᓍᓎᓌᓒᓖᓊᓕ")
                    Return SqlDbType.Decimal
                Case StringDecoder.Decode("ᓝᓒᓗᓢᓒᓗᓝ")
                    Return SqlDbType.TinyInt
                Case StringDecoder.Decode("ᓜᓖᓊᓕᓕᓒᓗᓝ")
                    Return SqlDbType.SmallInt
                Case StringDecoder.Decode("ᓒᓗᓝ")
                    Return SqlDbType.Int
                Case StringDecoder.Decode("ᓋᓒᓐᓒᓗᓝ")
                    Return SqlDbType.BigInt
                Case StringDecoder.Decode("ᓝᓒᓖᓎᓜᓝᓊᓖᓙ")
                    Return SqlDbType.Timestamp
                Case StringDecoder.Decode("ᓒᓖᓊᓐᓎ")
                    Return SqlDbType.Image
                Case StringDecoder.Decode("ᓏᓕᓘᓊᓝ")
                    Return SqlDbType.Float
                Case StringDecoder.Decode("ᓛᓎᓊᓕ")
                    Return SqlDbType.Real
                Case StringDecoder.Decode("ᓜᓖᓊᓕᓕᓍᓊᓝᓎᓝᓒᓖᓎ")
                    Return SqlDbType.SmallDateTime
                Case StringDecoder.Decode("ᓍᓊᓝᓎ")
                    Return SqlDbType.Date
                Case StringDecoder.Decode("ᓜᓖᓊᓕᓕᓖᓘᓗᓎᓢ")
                    Return SqlDbType.SmallMoney

            End Select
        End Get
    End Property
    Public ReadOnly Property ToDbType() As DbType
        Get
            ' Covers fewer names than ToSqlType. An unmatched name returns DbType's zero value,
            ' AnsiString. Some pairs of names share one DbType, for example both binary names map
            ' to Binary.
            Select Case SQLDataType
                Case StringDecoder.Decode("ᓗᓟᓊᓛᓌᓑᓊᓛ"), StringDecoder.Decode("ᓗᓝᓎᓡᓝ"), StringDecoder.Decode("ᓗᓟᓊᓛᓌᓑᓊᓛᒑᓖᓊᓡᒒ")
                    Return DbType.String
                Case StringDecoder.Decode("ᓗᓌᓑᓊᓛ")
                    Return DbType.StringFixedLength
                Case StringDecoder.Decode("ᓟᓊᓛᓌᓑᓊᓛ"), StringDecoder.Decode("ᓝᓎᓡᓝ"), StringDecoder.Decode("ᓟᓊᓛᓌᓑᓊᓛᒑᓖᓊᓡᒒ")
                    Return DbType.AnsiString
                Case StringDecoder.Decode("ᓌᓑᓊᓛ")
                    Return DbType.AnsiStringFixedLength
                Case StringDecoder.Decode("ᓍᓊᓝᓎᓝᓒᓖᓎ")
                    Return DbType.DateTime
                Case StringDecoder.Decode("ᓝᓒᓖᓎ")
                    Return DbType.Time
                Case StringDecoder.Decode("ᓋᓒᓝ")
                    Return DbType.Boolean
                Case StringDecoder.Decode("ᓋᓒᓗᓊᓛᓢ"), StringDecoder.Decode("ᓟᓊᓛᓋᓒᓗᓊᓛᓢ")
                    Return DbType.Binary
                Case StringDecoder.Decode("ᓐᓞᓒᓍ")
                    Return DbType.Guid
                Case StringDecoder.Decode("ᓖᓘᓗᓎᓢ")
                    Return DbType.Currency
                Case StringDecoder.Decode("ᓍᓎᓌᓒᓖᓊᓕ")
                    Return DbType.Decimal
                Case StringDecoder.Decode("ᓝᓒᓗᓢᓒᓗᓝ")
                    Return DbType.Byte
                Case StringDecoder.Decode("ᓜᓖᓊᓕᓕᓒᓗᓝ")
                    Return DbType.Int16
                Case StringDecoder.Decode("ᓒᓗᓝ")
                    Return DbType.Int32
                ' Two different stored names both map to Int64 here.
                Case StringDecoder.Decode("ᓋᓒᓐᓒᓗᓝ"), StringDecoder.Decode("ᓝᓒᓖᓎᓜᓝᓊᓖᓙ")
                    Return DbType.Int64
            End Select
        End Get
    End Property
    Public ReadOnly Property ToType() As System.Type
        Get
            ' Maps SQLDataType onto the .NET Type used for values. All the character-type cases
            ' return String. An unmatched name returns Nothing, the default for a Type.
            Select Case SQLDataType
                Case StringDecoder.Decode("ᓗᓟᓊᓛᓌᓑᓊᓛ"), StringDecoder.Decode("ᓗᓝᓎᓡᓝ"), StringDecoder.Decode("ᓗᓟᓊᓛᓌᓑᓊᓛᒑᓖᓊᓡᒒ")
                    Return GetType(String)
                Case StringDecoder.Decode("ᓗᓌᓑᓊᓛ")
                    Return GetType(String)
                Case StringDecoder.Decode("ᓟᓊᓛᓌᓑᓊᓛ"), StringDecoder.Decode("ᓝᓎᓡᓝ"), StringDecoder.Decode("ᓟᓊᓛᓌᓑᓊᓛᒑᓖᓊᓡᒒ")
                    Return GetType(String)
                Case StringDecoder.Decode("ᓌᓑᓊᓛ")
                    Return GetType(String)
                Case StringDecoder.Decode("ᓍᓊᓝᓎᓝᓒᓖᓎ")
                    Return GetType(DateTime)
                Case StringDecoder.Decode("ᓋᓒᓝ")
                    Return GetType(Boolean)
                Case StringDecoder.Decode("ᓋᓒᓗᓊᓛᓢ"), StringDecoder.Decode("ᓟᓊᓛᓋᓒᓗᓊᓛᓢ")
                    Return GetType(Byte())
                Case StringDecoder.Decode("ᓐᓞᓒᓍ")
                    Return GetType(Guid)
                Case StringDecoder.Decode("ᓖᓘᓗᓎᓢ")
                    ' Two separate stored names, in this case and the next, both give Decimal.
                    Return GetType(System.Decimal)
                Case StringDecoder.Decode("ᓍᓎᓌᓒᓖᓊᓕ")
                    Return GetType(System.Decimal)
                Case StringDecoder.Decode("ᓝᓒᓗᓢᓒᓗᓝ")
                    Return GetType(Byte)
                Case StringDecoder.Decode("ᓜᓖᓊᓕᓕᓒᓗᓝ")
                    Return GetType(Int16)
                Case StringDecoder.Decode("ᓒᓗᓝ")
                    Return GetType(Integer)
                Case StringDecoder.Decode("ᓋᓒᓐᓒᓗᓝ"), StringDecoder.Decode("ᓝᓒᓖᓎᓜᓝᓊᓖᓙ")
                    Return GetType(Long)
            End Select

        End Get
    End Property

    Public ReadOnly Property SQLAllowNull() As Boolean
        Get
            Return CBool(Me.Item(StringDecoder.Decode("ᒼᒺᒵᒪᓕᓕᓘᓠᒷᓞᓕᓕ"), TypeCode.Boolean))
        End Get
    End Property

    Public ReadOnly Property IsValidated() As Boolean
        Get
            Return CBool(Me.Item(StringDecoder.Decode("ᒲᓜᒿᓊᓕᓒᓍᓊᓝᓎᓍ"), TypeCode.Boolean))
        End Get
    End Property

    Public ReadOnly Property IsRequired() As Boolean
        Get
            Return CBool(Me.Item(StringDecoder.Decode("ᒲᓜᒻᓎᓚᓞᓒᓛᓎᓍ"), TypeCode.Boolean))
        End Get
    End Property

    Public ReadOnly Property IsSystem() As Boolean
        Get
            Return CBool(Me.Item(StringDecoder.Decode("ᒲᓜᒼᓢᓜᓝᓎᓖ"), TypeCode.Boolean))
        End Get
    End Property

    Public ReadOnly Property IsInstalled() As Boolean
        Get
            Return CBool(Me.Item(StringDecoder.Decode("ᒲᓜᒲᓗᓜᓝᓊᓕᓕᓎᓍ"), TypeCode.Boolean))
        End Get
    End Property

    Public ReadOnly Property IsNameField() As Boolean
        Get
            Return CBool(Me.Item(StringDecoder.Decode("ᒲᓜᒷᓊᓖᓎᒯᓒᓎᓕᓍ"), TypeCode.Boolean))
        End Get
    End Property

    Public ReadOnly Property ShowInFind() As Boolean
        Get
            Return CBool(Me.Item(StringDecoder.Decode("ᒼᓑᓘᓠᒲᓗᒯᓒᓗᓍ"), TypeCode.Boolean))
        End Get
    End Property

    Public ReadOnly Property DefaultInView() As Boolean
        Get
            Return CBool(Me.Item(StringDecoder.Decode("ᒭᓎᓏᓊᓞᓕᓝᒲᓗᒿᓒᓎᓠ"), TypeCode.Boolean))
        End Get
    End Property

    Public ReadOnly Property CustomGUIProgID() As String
        Get
            Return Trim$(CStr(Me.Item(StringDecoder.Decode("ᒬᓞᓜᓝᓘᓖᒰᒾᒲᒹᓛᓘᓐᒲᒭ"), TypeCode.String)))
        End Get
    End Property

    Public ReadOnly Property CustomGUIObjRepLoc() As String
        Get
            Return Trim$(CStr(Me.Item(StringDecoder.Decode("ᒬᓞᓜᓝᓘᓖᒰᒾᒲᒸᓋᓓᒻᓎᓙᒵᓘᓌ"), TypeCode.String)))
        End Get
    End Property

    Public ReadOnly Property IsSequence() As Boolean
        Get
            Return CBool(Me.Item(StringDecoder.Decode("ᒲᓜᒼᓎᓚᓞᓎᓗᓌᓎ"), TypeCode.Boolean))
        End Get
    End Property

    Public ReadOnly Property SQLFieldSize() As Integer
        Get
            Return CInt(Me.Item(StringDecoder.Decode("ᒼᒺᒵᒯᓒᓎᓕᓍᒼᓒᓣᓎ"), TypeCode.Int32))
        End Get
    End Property

    Public ReadOnly Property InTable() As Boolean
        Get
            Return CBool(Me.Item(StringDecoder.Decode("ᒲᓗᒽᓊᓋᓕᓎ"), TypeCode.Boolean))
        End Get
    End Property

    Public ReadOnly Property GUITypeSingleSelect() As FieldGUITypeSingleSelect
        Get
            Return CType(CInt(Me.Item(StringDecoder.Decode("ᒰᒾᒲᒽᓢᓙᓎᒼᓒᓗᓐᓕᓎᒼᓎᓕᓎᓌᓝ"), TypeCode.Int16)), FieldGUITypeSingleSelect)
        End Get
    End Property

    Public ReadOnly Property GUITypeMultiSelect() As FieldGUITypeMultiSelect
        Get
            Return CType(CInt(Me.Item(StringDecoder.Decode("ᒰᒾᒲᒽᓢᓙᓎᒶᓞᓕᓝᓒᒼᓎᓕᓎᓌᓝ"), TypeCode.Int16)), FieldGUITypeMultiSelect)
        End Get
    End Property

    Public ReadOnly Property ValueListType() As FieldValueListType
        Get
            Return CType(CInt(Me.Item(StringDecoder.Decode("ᒿᓊᓕᓞᓎᒵᓒᓜᓝᒽᓢᓙᓎ"), TypeCode.Int16)), FieldValueListType)
        End Get
    End Property

    Public ReadOnly Property IsUnique() As Boolean
        Get
            Return CBool(Me.Item(StringDecoder.Decode("ᒲᓜᒾᓗᓒᓚᓞᓎ"), TypeCode.Boolean))
        End Get
    End Property

    Public ReadOnly Property IsIndexed() As Boolean
        Get
            Return CBool(Me.Item(StringDecoder.Decode("ᒲᓜᒲᓗᓍᓎᓡᓎᓍ"), TypeCode.Boolean))
        End Get
    End Property

    Public ReadOnly Property SQLFieldPrecision() As Integer
        Get
            Return CInt(Me.Item(StringDecoder.Decode("ᒼᒺᒵᒯᓒᓎᓕᓍᒹᓛᓎᓌᓒᓜᓒᓘᓗ"), TypeCode.Int32))
        End Get
    End Property

    Public ReadOnly Property SQLFieldScale() As Integer
        Get
            Return CInt(Me.Item(StringDecoder.Decode("ᒼᒺᒵᒯᓒᓎᓕᓍᒼᓌᓊᓕᓎ"), TypeCode.Int32))
        End Get
    End Property

    Public ReadOnly Property BaseField() As String
        Get
            Return Trim$(CStr(Me.Item(StringDecoder.Decode("ᒫᓊᓜᓎᒯᓒᓎᓕᓍ"), TypeCode.String)))
        End Get
    End Property

    Public ReadOnly Property VirtualFieldType() As String
        Get
            Return Trim$(CStr(Me.Item(StringDecoder.Decode("ᒿᓒᓛᓝᓞᓊᓕᒯᓒᓎᓕᓍᒽᓢᓙᓎ"), TypeCode.String)))
        End Get
    End Property

    Public ReadOnly Property JoinedEntity() As String
        Get
            Return Trim$(CStr(Me.Item(StringDecoder.Decode("ᒳᓘᓒᓗᓎᓍᒮᓗᓝᓒᓝᓢ"), TypeCode.String)))
        End Get
    End Property

    Public ReadOnly Property JoinedEntityBaseDatabase() As String
        Get
            ' This looks up the joined entity's row in Tables(0) by primary key, so that table
            ' needs a primary key that JoinedEntity values match. Find throws
            ' MissingPrimaryKeyException when no key is defined. The row is found once and
            ' used for both the test and the value.
            Dim Row As DataRow = Me.CurrentRow.Table.DataSet.Tables(0).Rows.Find(Me.JoinedEntity)
            ' The result is Nothing both when no row matches and when the column holds DBNull, so
            ' callers see the same value in either case.
            If Not Row Is Nothing AndAlso Not IsDBNull(Row.Item(StringDecoder.Decode("ᒫᓊᓜᓎᒭᓊᓝᓊᓋᓊᓜᓎ"))) Then
                Return Trim$(CStr(Row.Item(StringDecoder.Decode("ᒫᓊᓜᓎᒭᓊᓝᓊᓋᓊᓜᓎ"))))
            Else
                Return Nothing
            End If
        End Get
    End Property

    Public ReadOnly Property JoinedEntityBaseView() As String
        Get
            ' Uses the same primary-key lookup in Tables(0) as JoinedEntityBaseDatabase, with the
            ' same key requirement. It returns Nothing when no row matches or when the column is
            ' DBNull.
            Dim Row As DataRow = Me.CurrentRow.Table.DataSet.Tables(0).Rows.Find(Me.JoinedEntity)
            If Not Row Is Nothing AndAlso Not IsDBNull(Row.Item(StringDecoder.Decode("ᒫᓊᓜᓎᒿᓒᓎᓠ"))) Then
                Return Trim$(CStr(Row.Item(StringDecoder.Decode("ᒫᓊᓜᓎᒿᓒᓎᓠ"))))
            Else
                Return Nothing
            End If
        End Get
    End Property

    Public ReadOnly Property JoinedEntityBaseTable() As String
        Get
            ' Uses the same joined-entity lookup. The result is Nothing when Find returns no row.
            Dim Row As DataRow = Me.CurrentRow.Table.DataSet.Tables(0).Rows.Find(Me.JoinedEntity)
            If Not Row Is Nothing AndAlso Not Row.Item(StringDecoder.Decode("ᒫᓊᓜᓎᒽᓊᓋᓕᓎ")) Is Nothing Then
                Return Trim$(CStr(Row.Item(StringDecoder.Decode("ᒫᓊᓜᓎᒽᓊᓋᓕᓎ"))))
            Else
                Return Nothing
            End If
        End Get
    End Property

    Public ReadOnly Property JoinedField() As String
        Get
            Return Trim$(CStr(Me.Item(StringDecoder.Decode("ᒳᓘᓒᓗᓎᓍᒯᓒᓎᓕᓍ"), TypeCode.String)))
        End Get
    End Property

    Public ReadOnly Property JoinType() As String
        Get
            Return Trim$(CStr(Me.Item(StringDecoder.Decode("ᒳᓘᓒᓗᒽᓢᓙᓎ"), TypeCode.String)))
        End Get
    End Property

    Public ReadOnly Property JoinForeignKey() As String
        Get
            Return Trim$(CStr(Me.Item(StringDecoder.Decode("ᒳᓘᓒᓗᒯᓘᓛᓎᓒᓐᓗᒴᓎᓢ"), TypeCode.String)))
        End Get
    End Property

    Public ReadOnly Property VirtualFieldCalculation() As String
        Get
            Return Trim$(CStr(Me.Item(StringDecoder.Decode("ᒿᓒᓛᓝᓞᓊᓕᒯᓒᓎᓕᓍᒬᓊᓕᓌᓞᓕᓊᓝᓒᓘᓗ"), TypeCode.String)))
        End Get
    End Property

    Public ReadOnly Property ValidationType() As String
        Get
            Return Trim$(CStr(Me.Item(StringDecoder.Decode("ᒿᓊᓕᓒᓍᓊᓝᓒᓘᓗᒽᓢᓙᓎ"), TypeCode.String)))
        End Get
    End Property

    Public ReadOnly Property ValidationScript() As String
        Get
            Return Trim$(CStr(Me.Item(StringDecoder.Decode("ᒿᓊᓕᓒᓍᓊᓝᓒᓘᓗᒼᓌᓛᓒᓙᓝ"), TypeCode.String)))
        End Get
    End Property


    Public ReadOnly Property EncryptData() As Boolean
        Get
            Return CBool(Me.Item(StringDecoder.Decode("ᒮᓗᓌᓛᓢᓙᓝᒭᓊᓝᓊ"), TypeCode.Boolean))
        End Get
    End Property


    Public ReadOnly Property SecurityKeyID() As Long
        Get
            Return CLng(Me.Item(StringDecoder.Decode("ᒼᓎᓌᓞᓛᓒᓝᓢᒴᓎᓢᒲᒭ"), TypeCode.Int64))
        End Get
    End Property

    Public ReadOnly Property AllowInPlaceEditing() As Boolean
        Get
            Return CBool(Me.Item(StringDecoder.Decode("ᒪᓕᓕᓘᓠᒲᓗᒹᓕᓊᓌᓎᒮᓍᓒᓝᓒᓗᓐ"), TypeCode.Boolean))
        End Get
    End Property

    Public ReadOnly Property InPlaceEditSecurity() As InPlaceEditSecurity
        Get
            ' Passes False for ignoreCase, so this match is case-sensitive after trimming. Any
            ' other text, including a value differing only in case, gives SpecifiedUsersGroups.
            If String.Compare(CStr(Me.Item(StringDecoder.Decode("ᒲᓗᒹᓕᓊᓌᓎᒮᓍᓒᓝᒼᓎᓌᓞᓛᓒᓝᓢ"), TypeCode.String)).Trim(), StringDecoder.Decode("ᒪᒵᒵᒉᒾᒼᒮᒻᒼ"), False) = 0 Then
                Return InPlaceEditSecurity.AllUsers
            Else
                Return InPlaceEditSecurity.SpecifiedUsersGroups
            End If
        End Get
    End Property

    Public ReadOnly Property ValidationRangeUpperBound() As Double
        Get
            Return CDbl(Me.Item(StringDecoder.Decode("ᒿᓊᓕᓒᓍᓊᓝᓒᓘᓗᒻᓊᓗᓐᓎᒾᓙᓙᓎᓛᒫᓘᓞᓗᓍ"), TypeCode.Double))
        End Get
    End Property


    Public ReadOnly Property ValidationRangeLowerBound() As Double
        Get
            Return CDbl(Me.Item(StringDecoder.Decode("ᒿᓊᓕᓒᓍᓊᓝᓒᓘᓗᒻᓊᓗᓐᓎᒵᓘᓠᓎᓛᒫᓘᓞᓗᓍ"), TypeCode.Double))
        End Get
    End Property

    Public ReadOnly Property ValidationRangeDateUpperBound() As Date
        Get
            Return DirectCast(Me.Item(StringDecoder.Decode("ᒿᓊᓕᓒᓍᓊᓝᓒᓘᓗᒻᓊᓗᓐᓎᒭᓊᓝᓎᒾᓙᓙᓎᓛᒫᓘᓞᓗᓍ"), TypeCode.DateTime), Date)
        End Get
    End Property

    Public ReadOnly Property ValidationRangeDateLowerBound() As Date
        Get
            Return DirectCast(Me.Item(StringDecoder.Decode("ᒿᓊᓕᓒᓍᓊᓝᓒᓘᓗᒻᓊᓗᓐᓎᒭᓊᓝᓎᒵᓘᓠᓎᓛᒫᓘᓞᓗᓍ"), TypeCode.DateTime), Date)
        End Get
    End Property

    Public ReadOnly Property InputMaskType() As InputMaskType
        Get
            ' The match ignores case after trimming. Every non-matching value gives Manual.
            If String.Compare(CStr(Me.Item(StringDecoder.Decode("ᒲᓗᓙᓞᓝᒶᓊᓜᓔᒽᓢᓙᓎ"), TypeCode.String)).Trim(), StringDecoder.Decode("ᒪᒾᒽᒸᒶᒪᒽᒲᒬ"), True) = 0 Then
                Return InputMaskType.Automatic
            Else
                Return InputMaskType.Manual
            End If
        End Get
    End Property

    Public ReadOnly Property InputMask() As String
        Get
            ' Returned untrimmed, so leading or trailing spaces in the stored mask are kept.
            Return CStr(Me.Item(StringDecoder.Decode("ᒲᓗᓙᓞᓝᒶᓊᓜᓔ"), TypeCode.String))
        End Get
    End Property

    Public ReadOnly Property DisplayCultureStringID() As Long
        Get
            Return CType(Me.Item(StringDecoder.Decode("ᒭᓒᓜᓙᓕᓊᓢᒬᓞᓕᓝᓞᓛᓎᒼᓝᓛᓒᓗᓐᒲᒭ"), TypeCode.Int64), Long)
        End Get
    End Property

    Public ReadOnly Property DisplayCultureString() As String
        Get
            ' Returned as stored, with no trimming, unlike DisplayName.
            Return CType(Me.Item(StringDecoder.Decode("ᒭᓒᓜᓙᓕᓊᓢᒬᓞᓕᓝᓞᓛᓎᒼᓝᓛᓒᓗᓐ"), TypeCode.String), String)
        End Get
    End Property

    Public ReadOnly Property AllowedSearchMethods() As AllowedSearchMethod
        Get
            ' The stored text is trimmed and upper-cased before it is matched against the decoded
            ' choices. Text matching no case falls out of the Select, and the property returns
            ' AllowedSearchMethod's zero value.
            Select Case CStr(Me.Item(StringDecoder.Decode("ᒪᓕᓕᓘᓠᓎᓍᒼᓎᓊᓛᓌᓑᒶᓎᓝᓑᓘᓍᓜ"), TypeCode.String)).Trim.ToUpper()
                Case StringDecoder.Decode("ᒪᒵᒵ")
                    Return AllowedSearchMethod.All
                Case StringDecoder.Decode("ᒮᓁᒪᒬᒽᒉᒶᒪᒽᒬᒱᒉᒸᒷᒵᓂ")
                    Return AllowedSearchMethod.ExactMatchOnly
                Case StringDecoder.Decode("ᒮᓁᒪᒬᒽᒉᒶᒪᒽᒬᒱᒉᒔᒉᒫᒮᒰᒲᒷᒼᒉᓀᒲᒽᒱ")
                    Return AllowedSearchMethod.ExactMatchPlusBeginsWith
                Case StringDecoder.Decode("ᒷᒸᒷᒮ")
                    Return AllowedSearchMethod.None
            End Select
        End Get
    End Property

    Public ReadOnly Property AllowSorting() As Boolean
        Get
            Return CBool(Me.Item(StringDecoder.Decode("ᒪᓕᓕᓘᓠᒼᓘᓛᓝᓒᓗᓐ"), TypeCode.Boolean))
        End Get
    End Property

    Public ReadOnly Property EmbeddedLinkSharingMode() As EmbeddedLinkSharingMode
        Get
            ' Trimmed and upper-cased before matching. Unrecognised text takes the Case Else
            ' branch, so it gives None just as the explicit None case does.
            Select Case CStr(Me.Item(StringDecoder.Decode("ᒮᓖᓋᓎᓍᓍᓎᓍᒵᓒᓗᓔᒼᓑᓊᓛᓒᓗᓐᒶᓘᓍᓎ"), TypeCode.String)).Trim.ToUpper()
                Case StringDecoder.Decode("ᒷᒸᒷᒮ")
                    Return EmbeddedLinkSharingMode.None
                Case StringDecoder.Decode("ᒼᒽᒪᒽᒲᒬ")
                    Return EmbeddedLinkSharingMode.StaticShare
                Case StringDecoder.Decode("ᒭᓂᒷᒪᒶᒲᒬ")
                    Return EmbeddedLinkSharingMode.Dynamic
                Case Else
                    Return EmbeddedLinkSharingMode.None
            End Select
        End Get
    End Property

    Public ReadOnly Property spDynamicFlowdown() As String
        Get
            ' Read with Convert.ToString and not trimmed, so a null column gives an empty string.
            Return Convert.ToString(Me.Item(StringDecoder.Decode("ᓜᓙᒭᓢᓗᓊᓖᓒᓌᒯᓕᓘᓠᓍᓘᓠᓗ"), TypeCode.String))
        End Get
    End Property

    Public ReadOnly Property TextInterpretationMode() As TextInterpretationMode
        Get
            ' Trimmed and upper-cased before matching. Any value other than the two recognised
            ' ones gives None.
            Select Case CStr(Me.Item(StringDecoder.Decode("ᒽᓎᓡᓝᒲᓗᓝᓎᓛᓙᓛᓎᓝᓊᓝᓒᓘᓗᒶᓘᓍᓎ"), TypeCode.String)).Trim.ToUpper()
                Case StringDecoder.Decode("ᒻᒽᒯ")
                    Return TextInterpretationMode.RTF
                Case StringDecoder.Decode("ᒱᒽᒶᒵ")
                    Return TextInterpretationMode.HTML
                Case Else
                    Return TextInterpretationMode.None
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Answers whether Tables(3) holds a sharing row for the given owner entity that names this
    ''' field's entity and this field. It only looks when the field is an embedded link in Dynamic
    ''' sharing mode.
    ''' </summary>
    Public Function DynamicSharingRelationshipExists(ByVal OwnerEntityID As Long) As Boolean

        ' A Standard link returns False straight away, and Tables(3) is never queried.
        If LinkType <> FieldLinkType.Embedded Then
            Return False
        End If

        ' StaticShare and None modes also end here with False.
        If EmbeddedLinkSharingMode <> EmbeddedLinkSharingMode.Dynamic Then
            Return False
        End If

        ' Builds a DataTable.Select filter by appending the owner ID's text to a decoded prefix.
        ' For example, an owner ID of 42 adds "42" after the prefix. The filter picks candidate
        ' rows from Tables(3).
        Dim Rows() As DataRow = Dt.DataSet.Tables(3).Select(StringDecoder.Decode("ᒮᓗᓝᓒᓝᓢᒲᒭᒦ") + OwnerEntityID.ToString)

        For Each Row As DataRow In Rows
            ' Both columns must match, and both comparisons ignore case. The related-entity column
            ' is checked against the owning entity's Name, and the related-field column against
            ' this field's Name. The first row that matches ends the loop with True.
            If (String.Compare(Convert.ToString(Row.Item(StringDecoder.Decode("ᒻᓎᓕᓊᓝᓎᓍᒮᓗᓝᓒᓝᓢ"))), Me.Entity.Name, True) = 0 AndAlso _
                String.Compare(Convert.ToString(Row.Item(StringDecoder.Decode("ᒻᓎᓕᓊᓝᓎᓍᒮᓗᓝᓒᓝᓢᒯᓒᓎᓕᓍ"))), Me.Name, True) = 0) Then
                Return True
            End If

        Next

        ' Reached when Select returned no rows or when none of them matched both names.
        Return False

    End Function

    Public ReadOnly Property SupportsMultipleCurrencies() As Boolean
        Get
            Return CBool(Me.Item(StringDecoder.Decode("ᒼᓞᓙᓙᓘᓛᓝᓜᒶᓞᓕᓝᓒᓙᓕᓎᒬᓞᓛᓛᓎᓗᓌᓒᓎᓜ"), TypeCode.Boolean))
        End Get
    End Property

    Public ReadOnly Property CurrencyTypeField() As String
        Get
            Return Convert.ToString(Me.Item(StringDecoder.Decode("ᒬᓞᓛᓛᓎᓗᓌᓢᒽᓢᓙᓎᒯᓒᓎᓕᓍ"), TypeCode.String))
        End Get
    End Property

    Public ReadOnly Property FieldValues() As EntityFieldValueMetaDataList
        Get
            ' Checks the cached list against the current ID. For example, a list built when ID was
            ' 10 is dropped once the current row's ID is 11.
            If Not FieldValuesPtr Is Nothing Then
                If FieldValuesPtr.EntityFieldsID <> Me.ID Then
                    FieldValuesPtr = Nothing
                End If
            End If
            'Child List
            If FieldValuesPtr Is Nothing Then
                ' The key array has one slot holding this field's ID. The constructor of the list
                ' receives it as the parent key.
                Dim Pkey(0) As Long, CR() As DataRow
                Pkey(0) = Me.ID
                ' The child rows come through a DataSet relation named by a decoded string, so
                ' that relation must exist on the current row's table.
                CR = Me.CurrentRow.GetChildRows(StringDecoder.Decode("ᒮᓗᓝᓒᓝᓢᒯᓒᓎᓕᓍᒿᓊᓕᓞᓎᓜ"))
                ' The list is given Tables(2) from the same DataSet as Dt, together with the key
                ' and the child rows found above.
                FieldValuesPtr = New EntityFieldValueMetaDataList(Me.Dt.DataSet.Tables(2), Pkey, CR)
            End If
            Return FieldValuesPtr
        End Get
    End Property

    Public ReadOnly Property DynamicSharingRelationships() As DynamicSharingRelationshipMetaDataList
        Get
            ' Uses the same cache check as FieldValues. A list whose EntityFieldsID differs from
            ' ID is discarded and rebuilt.
            If Not DynamicSharingRelationshipPtr Is Nothing Then
                If DynamicSharingRelationshipPtr.EntityFieldsID <> Me.ID Then
                    DynamicSharingRelationshipPtr = Nothing
                End If
            End If
            'Child List
            If DynamicSharingRelationshipPtr Is Nothing Then
                Dim Pkey(0) As Long, CR() As DataRow
                Pkey(0) = Me.ID
                ' Follows a second decoded relation from the current row to its dynamic sharing
                ' child rows.
                CR = Me.CurrentRow.GetChildRows(StringDecoder.Decode("ᒮᓗᓝᓒᓝᓢᒯᓒᓎᓕᓍᒭᓢᓗᓊᓖᓒᓌᒼᓑᓊᓛᓒᓗᓐᒻᓎᓕᓊᓝᓒᓘᓗᓜᓑᓒᓙᓜ"))
                ' Builds the list over Tables(3), the same table that
                ' DynamicSharingRelationshipExists filters.
                DynamicSharingRelationshipPtr = New DynamicSharingRelationshipMetaDataList(Me.Dt.DataSet.Tables(3), Pkey, CR)
            End If
            Return DynamicSharingRelationshipPtr
        End Get
    End Property

End Class
