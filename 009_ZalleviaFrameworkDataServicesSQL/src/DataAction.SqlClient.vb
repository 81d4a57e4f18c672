Imports System.Data.SqlClient
Imports System.Xml
Imports Zallevia.Framework.DataServices.SQLDataServices

Namespace Global.Zallevia.Framework.DataServices

    ''' <summary>
    ''' The inner forms that every public overload of DataAction forwards to. Each runs one command on
    ''' the connection of its transaction, or on a connection of its own that it closes again.
    ''' </summary>
    Partial Public Class DataAction

        ''' <summary>
        ''' The command's result sets are read into a ZalleviaDataSet, and the first table is handed
        ''' back. The DATATABLE failure key makes a server error name the table operation, not the
        ''' data set operation.
        ''' </summary>
        Public Function GetDataTable(ByVal SQL As String, ByVal QueryTimeout As Integer, ByVal CacheSetting As IZalleviaDataAction.DSLCacheSetting, ByVal TransactionID As String) As System.Data.DataTable
            Return FirstTable(GetDataSet(SQL, CommandType.Text, Nothing, QueryTimeout, CacheSetting, TransactionID, Constants.DATATABLE_OPERATION_EXCEPTION))
        End Function

        Public Function GetDataTableParametrized(ByVal SQL As String, ByVal CommandType As System.Data.CommandType, ByVal Parameters() As System.Data.IDataParameter, ByVal QueryTimeout As Integer, ByVal TransactionID As String) As System.Data.DataTable
            ' Uses the same path as GetDataTable but takes a chosen command type and parameters.
            ' The cache setting is fixed to BaseOnTableAttributes.
            Return FirstTable(GetDataSet(SQL, CommandType, Parameters, QueryTimeout, IZalleviaDataAction.DSLCacheSetting.BaseOnTableAttributes, TransactionID, Constants.DATATABLE_OPERATION_EXCEPTION))
        End Function

        Public Function GetDataTableParameterized(ByVal SQL As String, ByVal Parameters() As System.Data.IDataParameter, ByVal CacheSetting As IZalleviaDataAction.DSLCacheSetting) As System.Data.DataTable Implements IZalleviaDataAction.GetDataTableParameterized
            Return GetDataTableParametrized(SQL, CommandType.Text, Parameters)
        End Function

        ''' <summary>
        ''' Builds the parameter with the four-argument overload, then sets its direction. This lets
        ''' output and return-value parameters be made through the interface.
        ''' </summary>
        Public Function GetDataParameter(ByVal Name As String, ByVal DataType As System.Data.SqlDbType, ByVal Size As Integer, ByVal Value As Object, ByVal Direction As System.Data.ParameterDirection) As System.Data.IDataParameter Implements IZalleviaDataAction.GetDataParameter
            Dim Parameter As IDataParameter = GetDataParameter(Name, DataType, Size, Value)
            Parameter.Direction = Direction
            Return Parameter
        End Function

        ''' <summary>
        ''' VB array bounds are upper indices, so Count 3 gives slots 0 to 2, all Nothing until
        ''' filled. RunCommand skips Nothing entries, so unfilled slots are harmless.
        ''' </summary>
        Public Function CreateParams(ByVal Count As Integer) As System.Data.IDataParameter() Implements IZalleviaDataAction.CreateParams
            Return New IDataParameter(Count - 1) {}
        End Function

        Public ReadOnly Property tsParameterPrefix() As String Implements IZalleviaDataAction.tsParameterPrefix
            Get
                Return "@"
            End Get
        End Property

        ''' <summary>
        ''' Every result set of the command, as the tables of a ZalleviaDataSet. The data layer keeps
        ''' no cache, so the cache setting does not change what is read.
        ''' </summary>
        Public Function GetDataSet(ByVal SQL As String, ByVal CommandType As System.Data.CommandType, ByVal Parameters() As System.Data.IDataParameter, ByVal QueryTimeout As Integer, ByVal CacheSetting As IZalleviaDataAction.DSLCacheSetting, ByVal TransactionID As String) As System.Data.DataSet
            ' Forwards to the private overload with the DATASET failure key. The object returned
            ' is a ZalleviaDataSet.
            Return GetDataSet(SQL, CommandType, Parameters, QueryTimeout, CacheSetting, TransactionID, Constants.DATASET_OPERATION_EXCEPTION)
        End Function

        Public Function ExecuteDataReader(ByVal SQL As String, ByVal CommandBehavior As System.Data.CommandBehavior, ByVal CommandType As System.Data.CommandType, ByVal Parameters() As System.Data.IDataParameter, ByVal QueryTimeout As Integer, ByVal TransactionID As String) As System.Data.IDataReader
            ' Outside a transaction the reader owns its connection and closes it when it is closed.
            Return RunCommand(SQL, CommandType, Parameters, QueryTimeout, TransactionID, Constants.DATAREADER_OPERATION_EXCEPTION,
                Function(cmd As SqlCommand) cmd.ExecuteReader(If(cmd.Transaction Is Nothing, CommandBehavior Or System.Data.CommandBehavior.CloseConnection, CommandBehavior)), True)
        End Function

        ''' <summary>
        ''' ExecuteScalar yields the first column of the first row, or Nothing when no row comes
        ''' back. KeepOpen is False, so a connection opened for the call is closed before it
        ''' returns.
        ''' </summary>
        Private Function InnerExecuteScalar(ByVal SQL As String, ByVal CommandType As System.Data.CommandType, ByVal Parameters() As System.Data.IDataParameter, ByVal QueryTimeout As Integer, ByVal CacheSetting As IZalleviaDataAction.DSLCacheSetting, ByVal TransactionID As String) As Object
            Return RunCommand(SQL, CommandType, Parameters, QueryTimeout, TransactionID, Constants.SCALAR_OPERATION_EXCEPTION,
                Function(cmd As SqlCommand) cmd.ExecuteScalar(), False)
        End Function

        ''' <summary>
        ''' ExecuteNonQuery's count of affected rows passes through RunCommand as Object and is
        ''' unboxed here. Statements that touch no rows give -1.
        ''' </summary>
        Private Function InnerExecuteNonQuery(ByVal SQL As String, ByVal CommandType As System.Data.CommandType, ByVal Parameters() As System.Data.IDataParameter, ByVal QueryTimeout As Integer, ByVal TransactionID As String) As Integer
            Return CInt(RunCommand(SQL, CommandType, Parameters, QueryTimeout, TransactionID, Constants.NON_QUERY_OPERATION_EXCEPTION,
                Function(cmd As SqlCommand) cmd.ExecuteNonQuery(), False))
        End Function

        Private Function InnerGetXMLReader(ByVal SQL As String, ByVal QueryTimeout As Integer, ByVal TransactionID As String) As XmlReader
            ' The XML is read whole before the connection closes, so the reader works on its own.
            Return DirectCast(RunCommand(SQL, CommandType.Text, Nothing, QueryTimeout, TransactionID, Constants.XMLREADER_OPERATION_EXCEPTION,
                Function(cmd As SqlCommand)
                    ' Disposing the source reader here is possible only because the document
                    ' already holds all the XML. The returned XmlNodeReader reads that in-memory
                    ' document.
                    Using source As XmlReader = cmd.ExecuteXmlReader()
                        Dim document As New XmlDocument()
                        document.Load(source)
                        Return New XmlNodeReader(document)
                    End Using
                End Function, False), XmlReader)
        End Function

        ''' <summary>
        ''' The public table and data set overloads differ only in the FailureKey they pass. That
        ''' key picks the resource text put before the server message when a failure has no more
        ''' specific exception.
        ''' </summary>
        Private Function GetDataSet(ByVal SQL As String, ByVal CommandType As System.Data.CommandType, ByVal Parameters() As System.Data.IDataParameter, ByVal QueryTimeout As Integer, ByVal CacheSetting As IZalleviaDataAction.DSLCacheSetting, ByVal TransactionID As String, ByVal FailureKey As String) As ZalleviaDataSet
            Return DirectCast(RunCommand(SQL, CommandType, Parameters, QueryTimeout, TransactionID, FailureKey,
                Function(cmd As SqlCommand)
                    ' Fill adds one table for each result set the command returns. A command that
                    ' returns no rows, such as an UPDATE, leaves Tables empty.
                    Dim result As New ZalleviaDataSet()
                    Using adapter As New SqlDataAdapter(cmd)
                        adapter.Fill(result)
                    End Using
                    Return result
                End Function, False), ZalleviaDataSet)
        End Function

        Private Shared Function FirstTable(ByVal result As DataSet) As DataTable
            ' Adding an empty table here means callers always get a DataTable, even when the
            ' command returned no result set.
            If result.Tables.Count = 0 Then result.Tables.Add()
            Return result.Tables(0)
        End Function

        ''' <summary>
        ''' Runs Work on a command for SQL. An empty TransactionID means the default transaction when
        ''' this type may use it, as in TranCount, and no transaction otherwise. A connection opened
        ''' here is closed afterwards, unless KeepOpen hands it on to a reader. Server errors become
        ''' the data layer's exceptions.
        ''' </summary>
        Private Function RunCommand(ByVal SQL As String, ByVal CommandType As System.Data.CommandType, ByVal Parameters() As System.Data.IDataParameter, ByVal QueryTimeout As Integer, ByVal TransactionID As String, ByVal FailureKey As String, ByVal Work As Func(Of SqlCommand, Object), ByVal KeepOpen As Boolean) As Object
            ' Example: TransactionID "" with a default transaction "T1" and
            ' CanUseDefaultTransaction True makes the command join "T1". An explicit TransactionID
            ' is never replaced.
            If TransactionID = "" AndAlso mUserCredentials.DefaultTransactionID <> "" AndAlso Me.CanUseDefaultTransaction Then
                TransactionID = mUserCredentials.DefaultTransactionID
            End If
            Dim transaction As SqlTransaction = Nothing
            Dim connection As SqlConnection = Nothing
            Dim handedOn As Boolean = False
            Try
                ' From here on, a transaction that is not Nothing marks the connection as
                ' belonging to that transaction. The Finally block then leaves it open.
                connection = SqlConnectionManager.OpenConnection(mUserCredentials.SQLLogin, mConnectionString, TransactionID, transaction)
                ' Disposing the command releases only the command; what happens to the connection
                ' is decided in Finally.
                Using cmd As New SqlCommand(SQL, connection, transaction)
                    cmd.CommandType = CommandType
                    ' -1 keeps the command's default timeout.
                    If QueryTimeout <> -1 Then cmd.CommandTimeout = QueryTimeout
                    If Parameters IsNot Nothing Then
                        For Each p As IDataParameter In Parameters
                            ' Nothing entries, such as unfilled CreateParams slots, are skipped
                            ' rather than added.
                            If p IsNot Nothing Then cmd.Parameters.Add(p)
                        Next
                    End If
                    Dim result As Object = Work(cmd)
                    ' An ADO.NET parameter can sit in only one command's collection at a time.
                    ' Clearing frees the caller's parameter objects for reuse, and output values
                    ' remain readable on them.
                    cmd.Parameters.Clear()
                    ' Only a reader outside a transaction takes over the connection. It was opened
                    ' with CloseConnection, so closing the reader closes the connection.
                    handedOn = KeepOpen AndAlso transaction Is Nothing
                    Return result
                End Using
            Catch ex As SqlException
                ' The checks run in order and the first match wins. Each named number is turned
                ' into its own exception type, carrying the SQL and connection string.
                If ex.Number = -2 Then Throw Constants.GetSQLTimedOutException(ex, SQL, mConnectionString)
                If ex.Number = 18456 OrElse ex.Number = 4060 Then
                    Throw New ZalleviaDataLoginException(ex.Number, 260, ex.Message, SQL, mConnectionString, ex)
                ElseIf ex.Number = 17 Then
                    Throw New ZalleviaDataNoServerException(ex.Number, 260, ex.Message, SQL, mConnectionString, ex)
                ElseIf ex.Number = 547 Then
                    Throw New CheckConstraintViolation(ex.Number, 280, ex.Message, SQL, mConnectionString, ex)
                ElseIf ex.Number = 2627 OrElse ex.Number = 2601 Then
                    Throw New ZalleviaDataUniqueKeyConstraintViolation(ex.Number, 280, ex.Message, SQL, mConnectionString, ex)
                End If
                ' Example: FailureKey SCALAR_OPERATION_EXCEPTION and server message "X" give the
                ' resource text, a space, then "X". Exceptions other than SqlException are not
                ' caught and reach the caller unwrapped.
                Throw New ZalleviaDataException(ex.Number, 280, Constants.GetResourceString(FailureKey) & " " & ex.Message, SQL, mConnectionString, ex)
            Finally
                ' This runs on every exit, including the Return inside Using and every Throw
                ' above. A connection is closed here only when this call owns it and has not
                ' handed it to a reader.
                If transaction Is Nothing AndAlso Not handedOn Then SqlConnectionManager.CloseConnection(connection)
            End Try
        End Function

    End Class

End Namespace
