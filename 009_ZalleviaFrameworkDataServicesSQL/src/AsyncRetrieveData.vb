Imports System.Data.SqlClient

''' <summary>
''' Runs one query at a time in the background and hands the reader to the caller's delegate. The
''' state fields are reset on each call and written from the pool thread that finishes the query, so
''' only one call may be outstanding per instance.
''' </summary>
Public Class AsyncRetrieveData
    Implements IZalleviaAsyncRetrieveData

    Private _strConnection As String
    Private _strLastError As String = ""
    Private _bCancelRequested As Boolean = False
    Private _bCancelSuccess As Boolean = False
    Private _AsyncResult As IAsyncResult
    Private _oDR As SqlDataReader
    Private _dataReaderDel As IZalleviaAsyncRetrieveData.DataReaderDelegate
    Private _oDRLock As New Object
    Private _oUserCredentials As UserCredentials

    ''' <summary>
    ''' If the credentials carry no connection string, one is built and written back into the
    ''' credentials object. Other holders of the same credentials then see it too.
    ''' </summary>
    Public Sub New(ByVal UserCredentials As UserCredentials)
        MyBase.New()

        If UserCredentials Is Nothing Then
            Throw New ZalleviaDataException(Constants.GetCannotCreateSQLDataObjectMessage())
        Else
            '****************************************************************
            ' We are a friend of the UserCredentials object, we can access the
            ' properties set by the constructor, and we don't have to worry
            ' about changing property values, letting us peek at the internals

            'we want to make sure different threads are isolated - using _oUserCredentials with multiple
            'threads simultaneously can cause problems with connection closure (e.g. what happened in logging)
            _oUserCredentials = UserCredentials

            '**** use the connection string in the UserCredentials ****'
            If UserCredentials.ConnectionString.Length = 0 Then
                '*** generate connect string ***'
                UserCredentials.ConnectionString = SqlConnectionManager.BuildConnectionString(UserCredentials)
            End If
            _strConnection = UserCredentials.ConnectionString
        End If

    End Sub

    Public Sub New(ByVal UserCredentials As UserCredentials, ByVal ConnectionString As String)
        MyBase.New()

        If UserCredentials Is Nothing Then
            Throw New ZalleviaDataException(Constants.GetCannotCreateSQLDataObjectMessage())
        Else
            '****************************************************************
            ' We are a friend of the UserCredentials object, we can access the
            ' properties set by the constructor, and we don't have to worry
            ' about changing property values, letting us peek at the internals

            'we want to make sure different threads are isolated - using _oUserCredentials with multiple
            'threads simultaneously can cause problems with connection closure (e.g. what happened in logging)
            _oUserCredentials = UserCredentials

            ' ConnectionString must not be Nothing. An empty string falls back to the credentials,
            ' the same as the single-argument constructor.
            If ConnectionString.Length = 0 Then
                '**** use the connection string in the UserCredentials ****'
                If UserCredentials.ConnectionString.Length = 0 Then
                    '*** generate connect string ***'
                    UserCredentials.ConnectionString = SqlConnectionManager.BuildConnectionString(UserCredentials)
                End If
                _strConnection = UserCredentials.ConnectionString
            Else
                _strConnection = ConnectionString
            End If

        End If

    End Sub

   
    Public ReadOnly Property ConnectionString As String Implements IZalleviaAsyncRetrieveData.ConnectionString
        Get
            Return _strConnection
        End Get

    End Property

    Public ReadOnly Property UserCredentials() As UserCredentials
        Get
            Return _oUserCredentials
        End Get
    End Property

    Public Sub BeginGetDataReader(ByVal SQL As String) Implements IZalleviaAsyncRetrieveData.BeginGetDataReader
        BeginGetDataReader(SQL, System.Data.CommandBehavior.Default, -1, Nothing)
    End Sub

    Public Sub BeginGetDataReader(ByVal SQL As String, ByVal QueryTimeout As Integer) Implements IZalleviaAsyncRetrieveData.BeginGetDataReader
        BeginGetDataReader(SQL, System.Data.CommandBehavior.Default, QueryTimeout, Nothing)
    End Sub

    Public Sub BeginGetDataReader(ByVal SQL As String, ByVal CommandBehavior As System.Data.CommandBehavior) Implements IZalleviaAsyncRetrieveData.BeginGetDataReader
        BeginGetDataReader(SQL, CommandBehavior, -1, Nothing)
    End Sub

    Public Sub BeginGetDataReader(ByVal SQL As String, ByVal CommandBehavior As System.Data.CommandBehavior, ByVal QueryTimeout As Integer) Implements IZalleviaAsyncRetrieveData.BeginGetDataReader
        BeginGetDataReader(SQL, CommandBehavior, QueryTimeout, Nothing)
    End Sub

    Public Sub BeginGetDataReader(ByVal SQL As String, ByVal CommandBehavior As System.Data.CommandBehavior, ByVal drDelegate As IZalleviaAsyncRetrieveData.DataReaderDelegate) Implements IZalleviaAsyncRetrieveData.BeginGetDataReader
        BeginGetDataReader(SQL, CommandBehavior, -1, drDelegate)
    End Sub

    Public Sub BeginGetDataReader(ByVal SQL As String, ByVal CommandBehavior As System.Data.CommandBehavior, ByVal QueryTimeout As Integer, ByVal drDelegate As IZalleviaAsyncRetrieveData.DataReaderDelegate) Implements IZalleviaAsyncRetrieveData.BeginGetDataReader
        Dim conn As SqlConnection
        Dim cmd As SqlCommand


        '*** check async state ***'
        If _AsyncResult IsNot Nothing Then
            ' _AsyncResult is cleared by the callback, by CancelGetDataReader, or by reading
            ' DataReader. Until one of these happens, a new call is refused.
            Throw New ZalleviaDataAsyncOperationInProgressException(SQL)
        End If

        Try
            ' BeginExecuteReader needs no "Asynchronous Processing" keyword: .NET 4.5 and later
            ' ignore it, and Mono's SqlClient refuses the connection string that holds it.

            conn = New SqlConnection(_strConnection)
            ' Reset on every call so that LastError and the cancel flags reflect only this query.
            _strLastError = ""
            _bCancelRequested = False
            _bCancelSuccess = False
            _dataReaderDel = drDelegate

            cmd = New SqlCommand(SQL, conn)
            ' -1 keeps the command's default timeout. 0 makes SqlClient wait indefinitely.
            If QueryTimeout <> -1 Then cmd.CommandTimeout = QueryTimeout

            conn.Open()

            'BeginExecuteReader uses a support thread from the runtime's ThreadPool to execute the query.
            'The call to BeginExecuteReader returns an IAsyncResult, as well as the callback state object
            'that was passed in. In order to avoid threading issues, we use a separate function to wire
            'for the callback.
            Dim callback As New AsyncCallback(AddressOf GetDataReaderComplete)

            'the callback will be executed when a result is returned with a support thread from the
            'ThreadPool - we use the SqlCommand object as the state object
            _AsyncResult = cmd.BeginExecuteReader(callback, cmd, CommandBehavior Or System.Data.CommandBehavior.CloseConnection)

            ' If the query finished synchronously, the callback already ran and cleared
            ' _AsyncResult, and the assignment above has just restored it. Clearing it again keeps
            ' the instance free for the next call.
            If _bCancelSuccess Then
                _AsyncResult = Nothing
            End If

        Catch ex As Exception
            ' No callback will run after a failure here, so the command and connection are
            ' released now. The original exception becomes the inner exception.
            If _AsyncResult IsNot Nothing Then
                _AsyncResult = Nothing
            End If
            If cmd IsNot Nothing Then
                cmd.Dispose()
                cmd = Nothing
            End If
            If conn IsNot Nothing Then
                conn.Close()
                conn.Dispose()
            End If
            Throw Constants.GetBeginDataReaderException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Runs on a pool thread. Cancel sets _bCancelRequested first, so a callback that arrives after
    ''' cancellation returns without touching any state or calling the delegate.
    ''' </summary>
    Private Sub GetDataReaderComplete(ByVal ar As IAsyncResult)
        Dim cmd As SqlCommand
        Dim msg As String = ""

        If _bCancelRequested Then
            cmd = CType(ar.AsyncState, SqlCommand)
            If cmd IsNot Nothing AndAlso cmd.Connection IsNot Nothing Then
                Try
                    cmd.EndExecuteReader(ar).Close()
                Catch
                End Try
                cmd.Connection.Close()
            End If
            Exit Sub
        End If
        Try
            cmd = CType(ar.AsyncState, SqlCommand)
            If Not cmd Is Nothing Then
                If Not _oDR Is Nothing Then
                    _oDR = Nothing
                End If

                ' On success neither the command nor the connection is closed here. The connection
                ' stays open for the reader and closes when the reader is closed.
                _oDR = cmd.EndExecuteReader(ar)
            End If
        Catch ex As Exception
            Dim bFlag As Boolean = False

            'see if the exception was caused by the cancel call
            If String.Compare(ex.GetType.FullName, "System.Data.SqlClient.SqlException", True) = 0 Then
                Dim sqlEx As System.Data.SqlClient.SqlException
                sqlEx = CType(ex, System.Data.SqlClient.SqlException)
                ' Number 0 with State 0 is treated as the error raised by the cancelled command.
                ' It is neither published nor reported to the delegate.
                If sqlEx.Number = 0 AndAlso sqlEx.State = 0 Then
                    'message = cancelled
                    _bCancelRequested = True
                    bFlag = True
                End If

            End If
            If Not bFlag Then
                msg = ex.Message
                ' The command text is attached so the published exception shows which query
                ' failed.
                Dim nvc As New System.Collections.Specialized.NameValueCollection(1)

                If Not cmd Is Nothing Then
                    nvc.Add("CommandText", cmd.CommandText)
                End If
                Zallevia.Framework.ExceptionManagement.ExceptionManager.Publish(ex, nvc)
            End If
            If Not _oDR Is Nothing Then
                _oDR = Nothing
            End If
            If Not cmd Is Nothing Then
                If cmd.Connection IsNot Nothing Then
                    cmd.Connection.Close()
                End If
                cmd.Dispose()
                cmd = Nothing
            End If
        Finally
            ' Runs on every path. LastError becomes the failure message, or "" on success or
            ' cancel. The instance is freed before the delegate runs, so the delegate may start
            ' another query.
            _strLastError = msg
            ' Marks completion so that BeginGetDataReader can tell the callback already ran.
            _bCancelSuccess = True
            _AsyncResult = Nothing
            If Not _bCancelRequested Then
                If Not _dataReaderDel Is Nothing Then
                    ' The first argument is always -1. The reader is Nothing on failure, and msg
                    ' is empty on success.
                    _dataReaderDel(-1, _oDR, msg)
                End If
            End If

        End Try
    End Sub

    Public Sub CancelGetDataReader() Implements IZalleviaAsyncRetrieveData.CancelGetDataReader
        Dim cmd As SqlCommand

        ' Set before anything else so that a callback firing during the cancel exits early.
        _bCancelRequested = True
        ' With nothing outstanding the flag stays set and the delegate is not called. The next
        ' BeginGetDataReader resets the flag.
        If _AsyncResult Is Nothing Then Exit Sub

        Try
            If _AsyncResult IsNot Nothing Then
                cmd = CType(_AsyncResult.AsyncState, SqlCommand)
                _AsyncResult = Nothing
            End If

            If Not cmd Is Nothing Then
                cmd.Cancel()
            End If

            _strLastError = Constants.GetResourceString(Constants.OPERATION_CANCELED_BY_USER)
        Catch ex As Exception
            ' The Finally block still runs, so the delegate is notified even when the cancel
            ' throws.
            Throw New ApplicationException(Constants.GetResourceString(Constants.CANCEL_GET_DATA_READER_EXCEPTION), ex)
        Finally

            If Not _oDR Is Nothing Then
                _oDR = Nothing
            End If

            If Not cmd Is Nothing Then
                cmd.Dispose()
                cmd = Nothing
            End If

            If _AsyncResult IsNot Nothing Then
                _AsyncResult = Nothing
            End If

            ' On cancel the delegate gets -1, Nothing and an empty message, and LastError holds
            ' the cancel text.
            If Not _dataReaderDel Is Nothing Then
                _dataReaderDel(-1, Nothing, "")
            End If

        End Try
    End Sub

    Public ReadOnly Property InProcess() As Boolean Implements IZalleviaAsyncRetrieveData.InProcess
        Get
            ' Reading DataReader clears only _AsyncResult, so this stays True after the reader has
            ' been taken, until a cancel or failure clears _oDR.
            Return If(_oDR Is Nothing AndAlso _AsyncResult Is Nothing, False, True)
        End Get
    End Property

    Public ReadOnly Property StillExecuting() As Boolean Implements IZalleviaAsyncRetrieveData.StillExecuting
        Get
            ' IsCompleted can turn True before the callback clears _AsyncResult. In that window,
            ' InProcess is True and this is False.
            Dim ar As IAsyncResult = _AsyncResult
            Return If(ar Is Nothing, False, Not ar.IsCompleted)
        End Get
    End Property

    Public ReadOnly Property LastError() As String Implements IZalleviaAsyncRetrieveData.LastError
        Get
            Return _strLastError
        End Get
    End Property

    Public ReadOnly Property DataReader() As System.Data.IDataReader Implements IZalleviaAsyncRetrieveData.DataReader
        Get
            ' Taking the reader clears _AsyncResult, which allows a new BeginGetDataReader call.
            If InProcess AndAlso Not StillExecuting Then
                SyncLock _oDRLock
                    _AsyncResult = Nothing
                    Return _oDR
                End SyncLock
            ElseIf StillExecuting Then
                Throw New ApplicationException(Constants.GetResourceString(Constants.DATA_READER_STILL_EXECUTING))
            Else
                ' Nothing when no query has run, or when the last one failed or was cancelled.
                Return Nothing
            End If
        End Get
    End Property

End Class
