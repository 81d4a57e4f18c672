''' <summary>
''' Looks up message text from the resources tied to this class and builds the data layer's messages
''' and exceptions from it. Each Public Const holds a lookup key. Each helper passes one key to
''' GetResourceString and then either formats caller values into the text or wraps an inner
''' exception with it. All lookups share one ResourceManager. GetResourceString falls back to the
''' key itself, so every helper gets non-null text even when an entry is missing.
''' </summary>
Public Class Constants
	''' <summary>
	''' Built from this class's type and shared by all helpers, so it is created once when the class
	''' is first used.
	''' </summary>
	Private Shared _ResourceManager As New System.Resources.ResourceManager(GetType(Constants))
    ''' <summary>
    ''' Each value is the key passed to GetResourceString; the resource entry must match the string
    ''' value, not the constant's name.
    ''' </summary>
    Public Const OPERATION_CANCELED_BY_USER As String = "OPERATION_CANCELED_BY_USER"
    Public Const CANNOT_GET_DATA_READER As String = "CANNOT_GET_DATA_READER"
    Public Const CANCEL_GET_DATA_READER_FAILED As String = "CANCELED_GET_DATA_READER"
    Public Const BEGIN_GET_DATA_READER_EXCEPTION_MESSAGE As String = "BEGIN_GET_DATA_READER_EXCEPTION_MESSAGE"
    Public Const CANCEL_GET_DATA_READER_EXCEPTION As String = "CANCEL_GET_DATA_READER_EXCEPTION"
    Public Const DATA_READER_STILL_EXECUTING As String = "DATA_READER_STILL_EXECUTING"
    Public Const DATA_READER_CANNOT_EXECUTE As String = "DATA_READER_CANNOT_EXECUTE"
    Public Const SQL_TIMEOUT_MESSAGE As String = "SQL_TIMEOUT_MESSAGE"
    Public Const ARGUMENT_OUT_OF_RANGE As String = "ARGUMENT_OUT_OF_RANGE"
    Public Const NON_QUERY_OPERATION_EXCEPTION As String = "NON_QUERY_OPERATION_EXCEPTION"
    Public Const DATASET_OPERATION_EXCEPTION As String = "DATASET_OPERATION_EXCEPTION"
    Public Const DATATABLE_OPERATION_EXCEPTION As String = "DATATABLE_OPERATION_EXCEPTION"
    Public Const DATAREADER_OPERATION_EXCEPTION As String = "DATAREADER_OPERATION_EXCEPTION"
    Public Const SCALAR_OPERATION_EXCEPTION As String = "SCALAR_OPERATION_EXCEPTION"
    Public Const XMLREADER_OPERATION_EXCEPTION As String = "XMLREADER_OPERATION_EXCEPTION"
    Public Const UNABLE_TO_BEGIN As String = "UNABLE_TO_BEGIN"
    Public Const UNABLE_TO_COMMIT As String = "UNABLE_TO_COMMIT"
    Public Const UNABLE_TO_ROLLBACK As String = "UNABLE_TO_ROLLBACK"
    Public Const TRANSACTION_NOT_ACTIVE As String = "TRANSACTION_NOT_ACTIVE"
    Public Const TRANSACTION_NOT_FOUND As String = "TRANSACTION_NOT_FOUND"
    Public Const ISOLATION_LEVEL_MISMATCH As String = "ISOLATION_LEVEL_MISMATCH"
    Public Const CANNOT_CREATE_SQLDATA_OBJECT As String = "CANNOT_CREATE_SQLDATA_OBJECT"
    Public Const NO_MATCHING_OPEN_TRANSACTION As String = "NO_MATCHING_OPEN_TRANSACTION"


    ''' <summary>
    ''' String.Format still parses braces even with no arguments, so this key's resource text must
    ''' not contain placeholders such as {0}.
    ''' </summary>
    Public Shared Function GetCannotCreateSQLDataObjectMessage() As String
        Return String.Format(GetResourceString(Constants.CANNOT_CREATE_SQLDATA_OBJECT))
    End Function

    ''' <summary>
    ''' In the resource text, {0} receives Current and {1} receives Expected.
    ''' </summary>
    Public Shared Function GetIsolationMismatchMessage(ByVal Current As String, _
                                                       ByVal Expected As String) As String
        Return String.Format(GetResourceString(Constants.ISOLATION_LEVEL_MISMATCH), Current, Expected)

    End Function

    Public Shared Function GetTransactionNotActiveMessage(ByVal TransactionID As String) As String
        Return String.Format(GetResourceString(Constants.TRANSACTION_NOT_ACTIVE), TransactionID)
    End Function

    Public Shared Function GetTransactionNotFoundMessage(ByVal TransactionID As String) As String
        Return String.Format(GetResourceString(Constants.TRANSACTION_NOT_FOUND), TransactionID)
    End Function

    ''' <summary>
    ''' Keeps the original failure as InnerException; AsyncRetrieveData throws this when starting a
    ''' reader fails.
    ''' </summary>
    Public Shared Function GetBeginDataReaderException(ByVal Ex As Exception) As ApplicationException
        Return New ApplicationException(GetResourceString(Constants.BEGIN_GET_DATA_READER_EXCEPTION_MESSAGE), Ex)
    End Function

    ''' <summary>
    ''' Passes the SqlException number, the SQL, the connection string and the original exception on
    ''' to the timeout exception; the timeout text is used unformatted here, unlike in the overload
    ''' below.
    ''' </summary>
    Public Shared Function GetSQLTimedOutException(ByVal ex As System.Data.SqlClient.SqlException, ByVal SQL As String, ByVal ConnectionString As String) As ZalleviaDataTimeoutException
        Return New ZalleviaDataTimeoutException(ex.Number, 210, _
                                             GetResourceString(Constants.SQL_TIMEOUT_MESSAGE), SQL, _
                                             ConnectionString, ex)
    End Function

    ''' <summary>
    ''' Formats the SQL into {0} of the timeout text and also passes it separately.
    ''' </summary>
    Public Shared Function GetSQLTimedOutException(ByVal SQL As String) As ZalleviaDataTimeoutException
        Return New ZalleviaDataTimeoutException(String.Format(GetResourceString(Constants.SQL_TIMEOUT_MESSAGE), SQL), SQL)
    End Function

    ''' <summary>
    ''' Builds a three-line message: resource text, SQL, inner message. For example, "Cannot
    ''' execute", "SELECT 1" and "Timeout" become one message on three lines. InnerException must
    ''' not be Nothing, since its Message is read.
    ''' </summary>
    Public Shared Function GetReaderException(ByVal SQL As String, ByVal InnerException As Exception) As ApplicationException
        Return New ApplicationException(GetResourceString(Constants.DATA_READER_CANNOT_EXECUTE) & System.Environment.NewLine & SQL & System.Environment.NewLine & InnerException.Message, InnerException)
    End Function

    ''' <summary>
    ''' In the resource text, {0} receives Operation and {1} receives TransactionID.
    ''' </summary>
    Public Shared Function NoMatchingOpenTransactionMessage(ByVal Operation As String, ByVal TransactionID As String) As String
        Return String.Format(GetResourceString(Constants.NO_MATCHING_OPEN_TRANSACTION), Operation, TransactionID)
    End Function

    Public Shared Function GetResourceString(ByVal ResourceKey As String) As String
        Dim result As String
        result = _ResourceManager.GetString(ResourceKey)
        ' Returning the key keeps messages non-null; a key with no entry, such as
        ' UNABLE_TO_COMMIT, comes back as "UNABLE_TO_COMMIT".
        If result Is Nothing Then
            Return ResourceKey
        Else
            Return result
        End If
    End Function    ' GetResourceString

End Class
