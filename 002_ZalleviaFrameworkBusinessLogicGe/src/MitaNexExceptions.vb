Imports System.Runtime.Serialization
Imports System.Security.Permissions
Imports System.Text
Imports Zallevia.Framework.ExceptionManagement

''' <summary>
''' An exception type that is thrown when a user does not have permission to perform an operation on an entity and ErrorsAsExceptions is True.
''' </summary>
<SerializableAttribute()> _
Public Class ZalleviaEntityPermissionDeniedException
    Inherits MitaNexException

    ''' <summary>
    ''' Entity and Operation are kept so they survive serialization along with the message.
    ''' </summary>
    Private _Entity As String
    Private _Operation As String

    Public Sub New(ByVal Entity As String, ByVal Operation As String)
        ' The message helper takes the operation before the entity. The SQL exception below
        ' passes them in the opposite order.
        MyBase.New(GEConstants.PermissionDeniedRecordMessage(Operation, Entity))
        _Entity = Entity
        _Operation = Operation
    End Sub

    Public Sub New(ByVal Entity As String, ByVal Operation As String, ByVal inner As Exception)
        MyBase.New(GEConstants.PermissionDeniedRecordMessage(Operation, Entity), inner)
        _Entity = Entity
        _Operation = Operation
    End Sub

    ''' <summary>
    ''' The keys read here must match the names written in GetObjectData. Renaming one on either
    ''' side breaks deserialization of data that was already serialized.
    ''' </summary>
    Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As StreamingContext)
        MyBase.New(info, context)
        _Entity = info.GetString("Entity")
        _Operation = info.GetString("Operation")
    End Sub

    ''' <summary>
    ''' The demand limits serialization to callers granted the SerializationFormatter
    ''' permission. This class's fields are written first, then the base data.
    ''' </summary>
    <SecurityPermission(SecurityAction.Demand, SerializationFormatter:=True)> _
    Public Overrides Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As StreamingContext)
        info.AddValue("Entity", _Entity, GetType(String))
        info.AddValue("Operation", _Operation, GetType(String))
        MyBase.GetObjectData(info, context)
    End Sub

End Class

''' <summary>
''' An exception type that is thrown when a user attempts to save a duplicate record to the database and ErrorsAsExceptions is True.
''' </summary>
<Serializable()> _
Public Class MitaNexDuplicateCheckFailureException
    Inherits MitaNexException

    Private _Entity As String
    ''' <summary>
    ''' The IDs are held as one delimited string, so the exception serializes a single string
    ''' value rather than an array.
    ''' </summary>
    Private _DuplicateIDString As String

    Public Sub New(ByVal Entity As String, ByVal DuplicateIDs() As Long)
        Me.New(Entity, DuplicateIDs, Nothing)
    End Sub


    ''' <summary>
    ''' DuplicateIDs must not be Nothing, because its Length is read without a check.
    ''' </summary>
    Public Sub New(ByVal Entity As String, ByVal DuplicateIDs() As Long, ByVal inner As Exception)
        MyBase.New(GEConstants.DuplicateCheckFailureMessage(Entity), inner)
        _Entity = Entity
        ' iterate through the passed in array and build up a delimited string out of it.
        For i As Integer = 1 To DuplicateIDs.Length
            ' Each ID is followed by the delimiter, including the last one. For example, {5,
            ' 9} gives "5", delimiter, "9", delimiter. An empty array leaves
            ' _DuplicateIDString as Nothing rather than an empty string.
            _DuplicateIDString = _DuplicateIDString & DuplicateIDs(i - 1).ToString & StringDecoder.Decode("ᓥ")
        Next
    End Sub

    Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As StreamingContext)
        MyBase.New(info, context)
        _Entity = info.GetString("Entity")
        _DuplicateIDString = info.GetString("DuplicateIDString")
    End Sub

    Public ReadOnly Property Entity() As String
        Get
            Return _Entity
        End Get
    End Property

    Public ReadOnly Property DuplicateIDString() As String
        Get
            Return _DuplicateIDString
        End Get
    End Property

    <SecurityPermission(SecurityAction.Demand, SerializationFormatter:=True)> _
    Public Overrides Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As StreamingContext)
        info.AddValue("Entity", _Entity, GetType(String))
        info.AddValue("DuplicateIDString", _DuplicateIDString, GetType(String))
        MyBase.GetObjectData(info, context)
    End Sub

End Class

''' <summary>
''' An exception type that is thrown when an internal SQL failure occurs and ErrorsAsExceptions is True, but no other, more specific exception
''' type is applicable.
''' </summary>
<Serializable()> _
Public Class MitaNexSQLException
    Inherits MitaNexException

    Private _Entity As String
    Private _Operation As String

    Public Sub New(ByVal Entity As String, ByVal Operation As String)
        ' Here the entity comes before the operation in the call to the message helper.
        MyBase.New(GEConstants.GenericEntitySQLExceptionMessage(Entity, Operation))
        _Entity = Entity
        _Operation = Operation
    End Sub

    Public Sub New(ByVal Entity As String, ByVal Operation As String, ByVal inner As Exception)
        MyBase.New(GEConstants.GenericEntitySQLExceptionMessage(Entity, Operation), inner)
        _Entity = Entity
        _Operation = Operation
    End Sub

    ''' <summary>
    ''' The keys must stay identical to those written in GetObjectData below.
    ''' </summary>
    Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As StreamingContext)
        MyBase.New(info, context)
        _Entity = info.GetString("Entity")
        _Operation = info.GetString("Operation")
    End Sub

    Public ReadOnly Property Entity() As String
        Get
            Return _Entity
        End Get
    End Property

    Public ReadOnly Property Operation() As String
        Get
            Return _Operation
        End Get
    End Property

    <SecurityPermission(SecurityAction.Demand, SerializationFormatter:=True)> _
    Public Overrides Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As StreamingContext)
        info.AddValue("Entity", _Entity, GetType(String))
        info.AddValue("Operation", _Operation, GetType(String))
        MyBase.GetObjectData(info, context)
    End Sub

End Class

''' <summary>
''' An exception type that is thrown when a general database failure occurs and ErrorsAsExceptions is True.
''' The SQL property provides the SQL string which led to the failure.
''' </summary>
<Serializable()> _
Public Class MitaNexDatabaseOperationException
    Inherits MitaNexException

    Private _Entity As String
    Private _Operation As String
    Private _SQL As String

    Public Sub New(ByVal Entity As String, ByVal Operation As String, ByVal SQL As String)
        Me.New(Entity, Operation, SQL, Nothing)
    End Sub

    Public Sub New(ByVal Entity As String, ByVal Operation As String, ByVal SQL As String, ByVal inner As Exception)
        ' The SQL text goes into the message and is also stored and serialized on its own, so
        ' it is available through the SQL property after a round trip.
        MyBase.New(GEConstants.GEDatabaseOperationExceptionMessage(Entity, Operation, SQL), inner)
        _Entity = Entity
        _Operation = Operation
        _SQL = SQL
    End Sub

    Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As StreamingContext)
        MyBase.New(info, context)
        _Entity = info.GetString("Entity")
        _Operation = info.GetString("Operation")
        _SQL = info.GetString("SQL")
    End Sub

    Public ReadOnly Property Entity() As String
        Get
            Return _Entity
        End Get
    End Property

    Public ReadOnly Property Operation() As String
        Get
            Return _Operation
        End Get
    End Property

    Public ReadOnly Property SQL() As String
        Get
            Return _SQL
        End Get
    End Property

    <SecurityPermission(SecurityAction.Demand, SerializationFormatter:=True)> _
    Public Overrides Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As StreamingContext)
        info.AddValue("Entity", _Entity, GetType(String))
        info.AddValue("Operation", _Operation, GetType(String))
        info.AddValue("SQL", _SQL, GetType(String))
        MyBase.GetObjectData(info, context)
    End Sub

End Class

''' <summary>
''' An exception type that is thrown when a record conflict is detected and ErrorsAsExceptions is True.
''' </summary>
<Serializable()> _
Public Class MitaNexConflictException
    Inherits MitaNexException

    Private _Entity As String
    Private _ErrorString As String

    Public Sub New(ByVal Entity As String, ByVal ErrorString As String)
        Me.New(Entity, ErrorString, Nothing)
    End Sub

    Public Sub New(ByVal Entity As String, ByVal ErrorString As String, ByVal inner As Exception)
        ' The caller's ErrorString becomes the exception message unchanged. It is also kept in
        ' its own field so the ErrorString property survives serialization.
        MyBase.New(ErrorString, inner)
        _Entity = Entity
        _ErrorString = ErrorString
    End Sub

    Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As StreamingContext)
        MyBase.New(info, context)
        _Entity = info.GetString("Entity")
        _ErrorString = info.GetString("ErrorString")
    End Sub

    Public ReadOnly Property Entity() As String
        Get
            Return _Entity
        End Get
    End Property

    Public ReadOnly Property ErrorString() As String
        Get
            Return _ErrorString
        End Get
    End Property

    <SecurityPermission(SecurityAction.Demand, SerializationFormatter:=True)> _
    Public Overrides Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As StreamingContext)
        info.AddValue("Entity", _Entity, GetType(String))
        info.AddValue("ErrorString", _ErrorString, GetType(String))
        MyBase.GetObjectData(info, context)
    End Sub

End Class

''' <summary>
''' An exception type that is thrown when a record-level validation error occurs and ErrorsAsExceptions is True.
''' </summary>
<Serializable()> _
Public Class MitaNexValidationException
    Inherits MitaNexException

    Private _Entity As String
    Private _ErrorString As String

    Public Sub New(ByVal Entity As String, ByVal ErrorString As String)
        Me.New(Entity, ErrorString, Nothing)
    End Sub

    Public Sub New(ByVal Entity As String, ByVal ErrorString As String, ByVal inner As Exception)
        ' As in the conflict exception, ErrorString is both the message and a separately
        ' serialized field.
        MyBase.New(ErrorString, inner)
        _Entity = Entity
        _ErrorString = ErrorString
    End Sub

    Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As StreamingContext)
        MyBase.New(info, context)
        _Entity = info.GetString("Entity")
        _ErrorString = info.GetString("ErrorString")
    End Sub

    Public ReadOnly Property Entity() As String
        Get
            Return _Entity
        End Get
    End Property

    Public ReadOnly Property ErrorString() As String
        Get
            Return _ErrorString
        End Get
    End Property

    <SecurityPermission(SecurityAction.Demand, SerializationFormatter:=True)> _
    Public Overrides Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As StreamingContext)
        info.AddValue("Entity", _Entity, GetType(String))
        info.AddValue("ErrorString", _ErrorString, GetType(String))
        MyBase.GetObjectData(info, context)
    End Sub

End Class

''' <summary>
''' An exception type that is thrown when an Zallevia entity operation is attempted that requires an existing record and no record matching the method invocation parameters exists in the database and ErrorsAsExceptions is True.
''' </summary>
<Serializable()> _
Public Class MitaNexRecordNotFoundException
    Inherits MitaNexException

    Private _Entity As String
    Private _RecordID As Long

    Public Sub New(ByVal Entity As String, ByVal RecordID As Long)
        Me.New(Entity, RecordID, Nothing)
    End Sub

    Public Sub New(ByVal Entity As String, ByVal RecordID As Long, ByVal inner As Exception)
        ' Any RecordID value, including 0 or -1, is accepted and passed to the message helper.
        MyBase.New(GEConstants.RecordNotFoundMessage(Entity, RecordID), inner)
        _Entity = Entity
        _RecordID = RecordID
    End Sub

    Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As StreamingContext)
        MyBase.New(info, context)
        _Entity = info.GetString("Entity")
        ' GetInt64 matches the Long type written in GetObjectData. Reading the value back as a
        ' different type would not match what was stored.
        _RecordID = info.GetInt64("RecordID")
    End Sub

    Public ReadOnly Property Entity() As String
        Get
            Return _Entity
        End Get
    End Property

    Public ReadOnly Property RecordID() As Long
        Get
            Return _RecordID
        End Get
    End Property

    <SecurityPermission(SecurityAction.Demand, SerializationFormatter:=True)> _
    Public Overrides Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As StreamingContext)
        info.AddValue("Entity", _Entity, GetType(String))
        ' The RecordID is written with its Long type so the serialization constructor can read
        ' it back with GetInt64.
        info.AddValue("RecordID", _RecordID, GetType(Long))
        MyBase.GetObjectData(info, context)
    End Sub

End Class

''' <summary>
''' An exception type that is thrown when an attempt is made to use a transaction ID to initialize a transaction on an instance that is different
''' than the instance's current transaction ID.  This is thrown only if ErrorsAsExceptions is True.
''' </summary>
<Serializable()> _
Public Class MitaNexTransactionMismatchException
    Inherits MitaNexException

    Private _GETransactionID As String
    Private _NewTransactionID As String

    Public Sub New(ByVal GETransactionID As String, ByVal NewTransactionID As String)
        Me.New(GETransactionID, NewTransactionID, Nothing)
    End Sub

    Public Sub New(ByVal GETransactionID As String, ByVal NewTransactionID As String, ByVal inner As Exception)
        ' The message helper receives the instance's current transaction ID first, then the ID
        ' that was offered.
        MyBase.New(GEConstants.GETransactionMismatchExceptionMessage(GETransactionID, NewTransactionID), inner)
        _GETransactionID = GETransactionID
        _NewTransactionID = NewTransactionID
    End Sub

    Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As StreamingContext)
        MyBase.New(info, context)
        _GETransactionID = info.GetString("GETransactionID")
        _NewTransactionID = info.GetString("NewTransactionID")
    End Sub

    Public ReadOnly Property GETransactionID() As String
        Get
            Return _GETransactionID
        End Get
    End Property

    Public ReadOnly Property NewTransactionID() As String
        Get
            Return _NewTransactionID
        End Get
    End Property

    <SecurityPermission(SecurityAction.Demand, SerializationFormatter:=True)> _
    Public Overrides Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As StreamingContext)
        info.AddValue("GETransactionID", _GETransactionID, GetType(String))
        info.AddValue("NewTransactionID", _NewTransactionID, GetType(String))
        MyBase.GetObjectData(info, context)
    End Sub

End Class

''' <summary>
''' An exception type that is thrown when an event failure occurs and ErrorsAsExceptions is True.
''' </summary>
''' <remarks>Every necessary piece of data regarding the event that failed (such as its name and result) are
''' available via this object's members.</remarks>
<Serializable()> _
Public Class MitaNexEventFailureException
    Inherits MitaNexException

    Private _Entity As String
    Private _EventName As String
    Private _ResultCode As String
    Private _ErrorString As String

    Public Sub New(ByVal Entity As String, ByVal EventName As String, ByVal ResultCode As String, ByVal ErrorString As String)
        Me.New(Entity, EventName, ResultCode, ErrorString, Nothing)
    End Sub

    Public Sub New(ByVal Entity As String, ByVal EventName As String, ByVal ResultCode As String, ByVal ErrorString As String, ByVal inner As Exception)
        ' ErrorString is the message. ResultCode is kept as a string, so codes of any format
        ' pass through unchanged.
        MyBase.New(ErrorString, inner)
        _Entity = Entity
        _EventName = EventName
        _ResultCode = ResultCode
        _ErrorString = ErrorString
    End Sub

    Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As StreamingContext)
        MyBase.New(info, context)
        _Entity = info.GetString("Entity")
        _EventName = info.GetString("EventName")
        _ResultCode = info.GetString("ResultCode")
        _ErrorString = info.GetString("ErrorString")
    End Sub

    Public ReadOnly Property Entity() As String
        Get
            Return _Entity
        End Get
    End Property

    Public ReadOnly Property EventName() As String
        Get
            Return _EventName
        End Get
    End Property

    Public ReadOnly Property ResultCode() As String
        Get
            Return _ResultCode
        End Get
    End Property

    Public ReadOnly Property ErrorString() As String
        Get
            Return _ErrorString
        End Get
    End Property

    <SecurityPermission(SecurityAction.Demand, SerializationFormatter:=True)> _
    Public Overrides Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As StreamingContext)
        info.AddValue("Entity", _Entity, GetType(String))
        info.AddValue("EventName", _EventName, GetType(String))
        info.AddValue("ResultCode", _ResultCode, GetType(String))
        info.AddValue("ErrorString", _ErrorString, GetType(String))
        MyBase.GetObjectData(info, context)
    End Sub

End Class

''' <summary>
''' Exception thrown when a user attempts a GE operation and ErrorsAsExceptions is True, but does not have a security key
''' assigned to his role that gives permission to perform the operation.
''' </summary>
<Serializable()> _
Public Class SecurityKeyPermissionException
    Inherits ExceptionManagement.BaseApplicationException

    ''' <summary>
    ''' This type derives from BaseApplicationException, not MitaNexException, so a handler that
    ''' catches MitaNexException does not catch it. It carries only a message and an inner
    ''' exception.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal Message As String)
        MyBase.New(Message)
    End Sub

    Public Sub New(ByVal Message As String, ByVal InnerException As Exception)
        MyBase.New(Message, InnerException)
    End Sub

End Class
