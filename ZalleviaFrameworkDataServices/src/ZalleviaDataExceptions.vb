Imports System.Runtime.Serialization
Imports Zallevia.Framework.ExceptionManagement

''' <summary>
''' A data-layer failure, with the framework's error number and severity, the statement and the
''' connection it ran on.
''' </summary>
<Serializable()> _
Public Class ZalleviaDataException
    Inherits BaseApplicationException

    Private mSQL As String = ""
    Private mConnectionString As String = ""

    Public Sub New(ByVal Message As String)
        MyBase.New(Message)
    End Sub

    Public Sub New(ByVal ErrorNumber As Integer, ByVal Severity As Integer, ByVal Message As String, ByVal SQL As String, ByVal ConnectionString As String)
        Me.New(ErrorNumber, Severity, Message, SQL, ConnectionString, Nothing)
    End Sub

    Public Sub New(ByVal ErrorNumber As Integer, ByVal Severity As Integer, ByVal Message As String, ByVal SQL As String, ByVal ConnectionString As String, ByVal InnerException As Exception)
        MyBase.New(ErrorNumber, Severity, Message, InnerException)
        mSQL = SQL
        mConnectionString = ConnectionString
    End Sub

    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        MyBase.New(info, context)
    End Sub

    Public ReadOnly Property SQL() As String
        Get
            Return mSQL
        End Get
    End Property

    Public ReadOnly Property ConnectionString() As String
        Get
            Return mConnectionString
        End Get
    End Property
End Class

''' <summary>
''' The statement ran past its timeout.
''' </summary>
<Serializable()> _
Public Class ZalleviaDataTimeoutException
    Inherits ZalleviaDataException

    Public Sub New(ByVal Message As String, ByVal SQL As String)
        MyBase.New(-2, 210, Message, SQL, "")
    End Sub

    Public Sub New(ByVal ErrorNumber As Integer, ByVal Severity As Integer, ByVal Message As String, ByVal SQL As String, ByVal ConnectionString As String, ByVal InnerException As Exception)
        MyBase.New(ErrorNumber, Severity, Message, SQL, ConnectionString, InnerException)
    End Sub
End Class

''' <summary>
''' The server refused the login or the database.
''' </summary>
<Serializable()> _
Public Class ZalleviaDataLoginException
    Inherits ZalleviaDataException

    Public Sub New(ByVal ErrorNumber As Integer, ByVal Severity As Integer, ByVal Message As String, ByVal SQL As String, ByVal ConnectionString As String, ByVal InnerException As Exception)
        MyBase.New(ErrorNumber, Severity, Message, SQL, ConnectionString, InnerException)
    End Sub
End Class

''' <summary>
''' The server could not be reached.
''' </summary>
<Serializable()> _
Public Class ZalleviaDataNoServerException
    Inherits ZalleviaDataException

    Public Sub New(ByVal ErrorNumber As Integer, ByVal Severity As Integer, ByVal Message As String, ByVal SQL As String, ByVal ConnectionString As String, ByVal InnerException As Exception)
        MyBase.New(ErrorNumber, Severity, Message, SQL, ConnectionString, InnerException)
    End Sub
End Class

''' <summary>
''' A background query was started while the previous one is still running.
''' </summary>
<Serializable()> _
Public Class ZalleviaDataAsyncOperationInProgressException
    Inherits ZalleviaDataException

    Public Sub New(ByVal SQL As String)
        MyBase.New(-1, 250, "An asynchronous operation is already in progress.", SQL, "")
    End Sub
End Class

''' <summary>
''' A transaction ID was named that has no open transaction.
''' </summary>
<Serializable()> _
Public Class ZalleviaDataNoTransactionException
    Inherits ZalleviaDataException

    Private mTransactionID As String

    Public Sub New(ByVal Message As String, ByVal TransactionID As String, ByVal ConnectionString As String)
        MyBase.New(-1, 250, Message, "", ConnectionString)
        mTransactionID = TransactionID
    End Sub

    Public ReadOnly Property TransactionID() As String
        Get
            Return mTransactionID
        End Get
    End Property
End Class

''' <summary>
''' The statement conflicted with a check, foreign key or other constraint (SQL Server error 547).
''' AdditionalInformation carries what the caller learns about the constraint.
''' </summary>
<Serializable()> _
Public Class CheckConstraintViolation
    Inherits ZalleviaDataException

    Private mAdditionalInformation As New System.Collections.Specialized.NameValueCollection

    Public Sub New(ByVal ErrorNumber As Integer, ByVal Severity As Integer, ByVal Message As String, ByVal SQL As String, ByVal ConnectionString As String, ByVal InnerException As Exception)
        MyBase.New(ErrorNumber, Severity, Message, SQL, ConnectionString, InnerException)
    End Sub

    Public ReadOnly Property AdditionalInformation() As System.Collections.Specialized.NameValueCollection
        Get
            Return mAdditionalInformation
        End Get
    End Property
End Class

''' <summary>
''' The statement would have written a duplicate key into a unique index or constraint (SQL Server
''' errors 2627 and 2601).
''' </summary>
<Serializable()> _
Public Class ZalleviaDataUniqueKeyConstraintViolation
    Inherits ZalleviaDataException

    Public Sub New(ByVal ErrorNumber As Integer, ByVal Severity As Integer, ByVal Message As String, ByVal SQL As String, ByVal ConnectionString As String, ByVal InnerException As Exception)
        MyBase.New(ErrorNumber, Severity, Message, SQL, ConnectionString, InnerException)
    End Sub
End Class
