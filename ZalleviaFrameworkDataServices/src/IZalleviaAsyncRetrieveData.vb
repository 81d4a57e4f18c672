''' <summary>
''' Runs one query in the background and hands its reader to a delegate.
''' </summary>
Public Interface IZalleviaAsyncRetrieveData
    ''' <summary>
    ''' Called when the query ends: the reader, or Nothing and the error message.
    ''' </summary>
    Delegate Sub DataReaderDelegate(ByVal RecordsAffected As Integer, ByVal DataReader As IDataReader, ByVal ErrorMessage As String)

    ReadOnly Property ConnectionString() As String
    Sub BeginGetDataReader(ByVal SQL As String)
    Sub BeginGetDataReader(ByVal SQL As String, ByVal QueryTimeout As Integer)
    Sub BeginGetDataReader(ByVal SQL As String, ByVal CommandBehavior As CommandBehavior)
    Sub BeginGetDataReader(ByVal SQL As String, ByVal CommandBehavior As CommandBehavior, ByVal QueryTimeout As Integer)
    Sub BeginGetDataReader(ByVal SQL As String, ByVal CommandBehavior As CommandBehavior, ByVal drDelegate As DataReaderDelegate)
    Sub BeginGetDataReader(ByVal SQL As String, ByVal CommandBehavior As CommandBehavior, ByVal QueryTimeout As Integer, ByVal drDelegate As DataReaderDelegate)
    Sub CancelGetDataReader()
    ReadOnly Property InProcess() As Boolean
    ReadOnly Property StillExecuting() As Boolean
    ReadOnly Property LastError() As String
    ReadOnly Property DataReader() As IDataReader
End Interface
