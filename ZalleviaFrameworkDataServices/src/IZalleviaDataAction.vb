''' <summary>
''' The data-access contract that DataAction implements: queries into tables, sets, readers,
''' scalars and XML, non-queries, parameters and nested transactions on the caller's credentials.
''' </summary>
Public Interface IZalleviaDataAction

    ''' <summary>
    ''' How a query may use the data cache. The data layer keeps no cache, so every value reads the
    ''' server.
    ''' </summary>
    Enum DSLCacheSetting
        ''' <summary>
        ''' The members carry explicit numbers from 0 to 16, so a value stored or passed as an
        ''' integer keeps its meaning only while these numbers stay fixed. Add a new member with a
        ''' new number rather than renumbering. BaseOnTableAttributes, at 0, is also the value an
        ''' uninitialised DSLCacheSetting variable holds.
        ''' </summary>
        BaseOnTableAttributes = 0
        BypassCache = 1
        UseCache = 2
        Refresh = 3
        InheritFromParent = 4
        BypassDSLCache = 5
        RefreshCache = 6
        Smart = 7
        UseDSL_CacheSettings = 8
        BaseOnEntityEvents = 9
        Allow = 10
        BaseDataOnly = 11
        NoCache = 12
        Data = 13
        Read = 14
        Use = 15
        UseAppCache = 16
    End Enum

    ''' <summary>
    ''' All is the only member and is numbered 0, so it is both the only named working set and the
    ''' value a zero or unset CacheWorkingSet holds.
    ''' </summary>
    Enum CacheWorkingSet
        All = 0
    End Enum

    ''' <summary>
    ''' WorkingSet is optional and defaults to All, so ClearDataCache() with no argument means
    ''' ClearDataCache(CacheWorkingSet.All). A Visual Basic class that implements this member has to
    ''' declare the same Optional default.
    ''' </summary>
    Sub ClearDataCache(Optional ByVal WorkingSet As CacheWorkingSet = CacheWorkingSet.All)
    ''' <summary>
    ''' After SQL, these overloads combine three choices: QueryTimeout as Integer, CacheSetting as
    ''' DSLCacheSetting and TransactionID as String. The compiler picks the overload by argument
    ''' type, so GetDataTable(sql, 30) binds to the timeout form and GetDataTable(sql, id) to the
    ''' transaction form. No GetDataTable overload takes all three together, while the four-argument
    ''' GetDataSet does.
    ''' </summary>
    Function GetDataTable(ByVal SQL As String) As System.Data.DataTable
    Function GetDataTable(ByVal SQL As String, ByVal CacheSetting As DSLCacheSetting) As System.Data.DataTable
    Function GetDataTable(ByVal SQL As String, ByVal CacheSetting As DSLCacheSetting, ByVal TransactionID As String) As System.Data.DataTable
    Function GetDataTable(ByVal SQL As String, ByVal QueryTimeout As Integer) As System.Data.DataTable
    Function GetDataTable(ByVal SQL As String, ByVal QueryTimeout As Integer, ByVal CacheSetting As DSLCacheSetting) As System.Data.DataTable
    Function GetDataTable(ByVal SQL As String, ByVal QueryTimeout As Integer, ByVal TransactionID As String) As System.Data.DataTable
    Function GetDataTable(ByVal SQL As String, ByVal TransactionID As String) As System.Data.DataTable
    ''' <summary>
    ''' These overloads add a CommandType, so SQL can be plain text or, with
    ''' CommandType.StoredProcedure, a procedure name; CreateParams and GetDataParameter build the
    ''' Parameters array. None of them takes a DSLCacheSetting. The cache-aware text variant is the
    ''' separate member GetDataTableParameterized, spelt differently, and renaming either one breaks
    ''' its callers.
    ''' </summary>
    Function GetDataTableParametrized(ByVal SQL As String, ByVal CommandType As System.Data.CommandType, ByVal Parameters() As System.Data.IDataParameter) As System.Data.DataTable
    Function GetDataTableParametrized(ByVal SQL As String, ByVal CommandType As System.Data.CommandType, ByVal Parameters() As System.Data.IDataParameter, ByVal QueryTimeout As Integer) As System.Data.DataTable
    Function GetDataTableParametrized(ByVal SQL As String, ByVal CommandType As System.Data.CommandType, ByVal Parameters() As System.Data.IDataParameter, ByVal TransactionID As String) As System.Data.DataTable
    ''' <summary>A parameterised SQL text query, as GetDataTableParametrized with CommandType.Text.</summary>
    Function GetDataTableParameterized(ByVal SQL As String, ByVal Parameters() As System.Data.IDataParameter, ByVal CacheSetting As DSLCacheSetting) As System.Data.DataTable
    ''' <summary>
    ''' GetDataSet is declared to return System.Data.DataSet, so a caller that needs the
    ''' ZalleviaDataSet type has to test and cast the result itself.
    ''' </summary>
    Function GetDataSet(ByVal SQL As String) As System.Data.DataSet
    Function GetDataSet(ByVal SQL As String, ByVal TransactionID As String) As System.Data.DataSet
    Function GetDataSet(ByVal SQL As String, ByVal QueryTimeout As Integer) As System.Data.DataSet
    Function GetDataSet(ByVal SQL As String, ByVal QueryTimeout As Integer, ByVal TransactionID As String) As System.Data.DataSet
    Function GetDataSet(ByVal SQL As String, ByVal QueryTimeout As Integer, ByVal CacheSetting As DSLCacheSetting) As System.Data.DataSet
    Function GetDataSet(ByVal SQL As String, ByVal CacheSetting As DSLCacheSetting) As System.Data.DataSet
    Function GetDataSet(ByVal SQL As String, ByVal CacheSetting As DSLCacheSetting, ByVal TransactionID As String) As System.Data.DataSet
    ''' <summary>
    ''' This is the only GetDataSet overload that takes a timeout, a cache setting and a transaction
    ''' together. Its argument order matches the shorter forms: timeout, then cache setting, then
    ''' transaction ID.
    ''' </summary>
    Function GetDataSet(ByVal SQL As String, ByVal QueryTimeout As Integer, ByVal CacheSetting As DSLCacheSetting, ByVal TransactionID As String) As System.Data.DataSet
    ''' <summary>
    ''' Parameterised data sets come with or without QueryTimeout and TransactionID, and the timeout
    ''' always comes before the transaction ID.
    ''' </summary>
    Function GetDataSetParametrized(ByVal SQL As String, ByVal CommandType As System.Data.CommandType, ByVal Parameters() As System.Data.IDataParameter) As System.Data.DataSet
    Function GetDataSetParametrized(ByVal SQL As String, ByVal CommandType As System.Data.CommandType, ByVal Parameters() As System.Data.IDataParameter, ByVal TransactionID As String) As System.Data.DataSet
    Function GetDataSetParametrized(ByVal SQL As String, ByVal CommandType As System.Data.CommandType, ByVal Parameters() As System.Data.IDataParameter, ByVal QueryTimeout As Integer) As System.Data.DataSet
    Function GetDataSetParametrized(ByVal SQL As String, ByVal CommandType As System.Data.CommandType, ByVal Parameters() As System.Data.IDataParameter, ByVal QueryTimeout As Integer, ByVal TransactionID As String) As System.Data.DataSet
    ''' <summary>
    ''' The caller owns the IDataReader it receives. In ADO.NET a reader keeps its connection busy
    ''' until it is closed, so close or dispose it, for example in a Using block, before the next
    ''' command. Readers have no cache-setting overloads.
    ''' </summary>
    Function ExecuteDataReader(ByVal SQL As String) As System.Data.IDataReader
    Function ExecuteDataReader(ByVal SQL As String, ByVal TransactionID As String) As System.Data.IDataReader
    Function ExecuteDataReader(ByVal SQL As String, ByVal QueryTimeout As Integer) As System.Data.IDataReader
    Function ExecuteDataReader(ByVal SQL As String, ByVal QueryTimeout As Integer, ByVal TransactionID As String) As System.Data.IDataReader
    ''' <summary>
    ''' CommandBehavior is the ADO.NET enumeration; CloseConnection, for instance, makes closing the
    ''' reader close its connection too.
    ''' </summary>
    Function ExecuteDataReader(ByVal SQL As String, ByVal CommandBehavior As System.Data.CommandBehavior) As System.Data.IDataReader
    Function ExecuteDataReader(ByVal SQL As String, ByVal CommandBehavior As System.Data.CommandBehavior, ByVal TransactionID As String) As System.Data.IDataReader
    Function ExecuteDataReader(ByVal SQL As String, ByVal CommandBehavior As System.Data.CommandBehavior, ByVal QueryTimeout As Integer) As System.Data.IDataReader
    Function ExecuteDataReader(ByVal SQL As String, ByVal CommandBehavior As System.Data.CommandBehavior, ByVal QueryTimeout As Integer, ByVal TransactionID As String) As System.Data.IDataReader
    Function ExecuteDataReaderParametrized(ByVal SQL As String, ByVal CommandType As System.Data.CommandType, ByVal Parameters() As System.Data.IDataParameter) As System.Data.IDataReader
    Function ExecuteDataReaderParametrized(ByVal SQL As String, ByVal CommandType As System.Data.CommandType, ByVal Parameters() As System.Data.IDataParameter, ByVal TransactionID As String) As System.Data.IDataReader
    Function ExecuteDataReaderParametrized(ByVal SQL As String, ByVal CommandType As System.Data.CommandType, ByVal Parameters() As System.Data.IDataParameter, ByVal QueryTimeout As Integer) As System.Data.IDataReader
    Function ExecuteDataReaderParametrized(ByVal SQL As String, ByVal CommandType As System.Data.CommandType, ByVal Parameters() As System.Data.IDataParameter, ByVal QueryTimeout As Integer, ByVal TransactionID As String) As System.Data.IDataReader
    ''' <summary>
    ''' CommandBehavior is an enumeration and QueryTimeout an Integer, so a call with (sql, type,
    ''' params, 30) binds to the timeout overload, while passing CommandBehavior.SingleRow in that
    ''' place reaches this one. When both are given, CommandBehavior comes first.
    ''' </summary>
    Function ExecuteDataReaderParametrized(ByVal SQL As String, ByVal CommandType As System.Data.CommandType, ByVal Parameters() As System.Data.IDataParameter, ByVal CommandBehavior As System.Data.CommandBehavior) As System.Data.IDataReader
    Function ExecuteDataReaderParametrized(ByVal SQL As String, ByVal CommandType As System.Data.CommandType, ByVal Parameters() As System.Data.IDataParameter, ByVal CommandBehavior As System.Data.CommandBehavior, ByVal QueryTimeout As Integer) As System.Data.IDataReader
    Function ExecuteDataReaderParametrized(ByVal SQL As String, ByVal CommandType As System.Data.CommandType, ByVal Parameters() As System.Data.IDataParameter, ByVal CommandBehavior As System.Data.CommandBehavior, ByVal TransactionID As String) As System.Data.IDataReader
    Function ExecuteDataReaderParametrized(ByVal SQL As String, ByVal CommandType As System.Data.CommandType, ByVal Parameters() As System.Data.IDataParameter, ByVal CommandBehavior As System.Data.CommandBehavior, ByVal QueryTimeout As Integer, ByVal TransactionID As String) As System.Data.IDataReader
    ''' <summary>
    ''' The result is declared As Object, so each caller converts it itself and should test for
    ''' Nothing and DBNull.Value before a conversion such as CInt.
    ''' </summary>
    Function ExecuteScalar(ByVal SQL As String) As Object
    Function ExecuteScalar(ByVal SQL As String, ByVal CacheSetting As DSLCacheSetting) As Object
    Function ExecuteScalar(ByVal SQL As String, ByVal QueryTimeout As Integer) As Object
    Function ExecuteScalar(ByVal SQL As String, ByVal QueryTimeout As Integer, ByVal CacheSetting As DSLCacheSetting) As Object
    Function ExecuteScalar(ByVal SQL As String, ByVal TransactionID As String) As Object
    Function ExecuteScalar(ByVal SQL As String, ByVal CacheSetting As DSLCacheSetting, ByVal TransactionID As String) As Object
    Function ExecuteScalar(ByVal SQL As String, ByVal QueryTimeout As Integer, ByVal TransactionID As String) As Object
    Function ExecuteScalar(ByVal SQL As String, ByVal QueryTimeout As Integer, ByVal CacheSetting As DSLCacheSetting, ByVal TransactionID As String) As Object
    ''' <summary>
    ''' Parameterised scalars offer timeout and transaction forms but, unlike the plain
    ''' ExecuteScalar overloads, no cache setting.
    ''' </summary>
    Function ExecuteScalarParametrized(ByVal SQL As String, ByVal CommandType As System.Data.CommandType, ByVal Parameters() As System.Data.IDataParameter) As Object
    Function ExecuteScalarParametrized(ByVal SQL As String, ByVal CommandType As System.Data.CommandType, ByVal Parameters() As System.Data.IDataParameter, ByVal QueryTimeout As Integer) As Object
    Function ExecuteScalarParametrized(ByVal SQL As String, ByVal CommandType As System.Data.CommandType, ByVal Parameters() As System.Data.IDataParameter, ByVal TransactionID As String) As Object
    Function ExecuteScalarParametrized(ByVal SQL As String, ByVal CommandType As System.Data.CommandType, ByVal Parameters() As System.Data.IDataParameter, ByVal QueryTimeout As Integer, ByVal TransactionID As String) As Object
    ''' <summary>
    ''' Non-queries return an Integer and take neither a cache setting nor a CommandBehavior; only
    ''' the timeout and the transaction ID vary.
    ''' </summary>
    Function ExecuteNonQuery(ByVal SQL As String) As Integer
    Function ExecuteNonQuery(ByVal SQL As String, ByVal QueryTimeout As Integer) As Integer
    Function ExecuteNonQuery(ByVal SQL As String, ByVal TransactionID As String) As Integer
    Function ExecuteNonQuery(ByVal SQL As String, ByVal QueryTimeout As Integer, ByVal TransactionID As String) As Integer
    Function ExecuteNonQueryParametrized(ByVal SQL As String, ByVal CommandType As System.Data.CommandType, ByVal Parameters() As System.Data.IDataParameter) As Integer
    Function ExecuteNonQueryParametrized(ByVal SQL As String, ByVal CommandType As System.Data.CommandType, ByVal Parameters() As System.Data.IDataParameter, ByVal QueryTimeout As Integer) As Integer
    Function ExecuteNonQueryParametrized(ByVal SQL As String, ByVal CommandType As System.Data.CommandType, ByVal Parameters() As System.Data.IDataParameter, ByVal TransactionID As String) As Integer
    Function ExecuteNonQueryParametrized(ByVal SQL As String, ByVal CommandType As System.Data.CommandType, ByVal Parameters() As System.Data.IDataParameter, ByVal QueryTimeout As Integer, ByVal TransactionID As String) As Integer
    ''' <summary>
    ''' GetXMLReader returns an XmlReader that the caller has to close, and it has no parameterised
    ''' or cache-aware forms.
    ''' </summary>
    Function GetXMLReader(ByVal SQL As String) As System.Xml.XmlReader
    Function GetXMLReader(ByVal SQL As String, ByVal TransactionID As String) As System.Xml.XmlReader
    Function GetXMLReader(ByVal SQL As String, ByVal QueryTimeout As Integer) As System.Xml.XmlReader
    Function GetXMLReader(ByVal SQL As String, ByVal QueryTimeout As Integer, ByVal TransactionID As String) As System.Xml.XmlReader
    ''' <summary>
    ''' Parameters are typed by SqlDbType, the SQL Server type enumeration, even though the result
    ''' is the provider-neutral IDataParameter. Size matters for variable-length types such as
    ''' NVarChar. With Direction set to Output or ReturnValue, the caller reads the parameter's
    ''' Value after the command has run.
    ''' </summary>
    Function GetDataParameter() As System.Data.IDataParameter
    Function GetDataParameter(ByVal Name As String) As System.Data.IDataParameter
    Function GetDataParameter(ByVal Name As String, ByVal DataType As System.Data.SqlDbType) As System.Data.IDataParameter
    Function GetDataParameter(ByVal Name As String, ByVal Value As Object) As System.Data.IDataParameter
    Function GetDataParameter(ByVal Name As String, ByVal DataType As System.Data.SqlDbType, ByVal Value As Object) As System.Data.IDataParameter
    Function GetDataParameter(ByVal Name As String, ByVal DataType As System.Data.SqlDbType, ByVal Size As Integer, ByVal Value As Object) As System.Data.IDataParameter
    Function GetDataParameter(ByVal Name As String, ByVal DataType As System.Data.SqlDbType, ByVal Size As Integer, ByVal Value As Object, ByVal Direction As System.Data.ParameterDirection) As System.Data.IDataParameter
    ''' <summary>An empty parameter array of Count entries, to fill with GetDataParameter.</summary>
    Function CreateParams(ByVal Count As Integer) As System.Data.IDataParameter()
    ''' <summary>The character that starts a parameter name in the SQL text.</summary>
    ReadOnly Property tsParameterPrefix() As String
    ''' <summary>
    ''' These are the credentials this action runs as, including the DefaultTransactionID that
    ''' UserCredentials holds.
    ''' </summary>
    ReadOnly Property UserCredentials() As UserCredentials
    ''' <summary>
    ''' BeginTransaction returns a transaction ID string. Pass it to the TransactionID overloads of
    ''' the query methods and end the transaction with CommitTransaction or RollbackTransaction on
    ''' the same ID, balancing each begin with one end.
    ''' </summary>
    Function BeginTransaction() As String
    ''' <summary>
    ''' This form takes a String and the next takes a Boolean, so BeginTransaction(id) and
    ''' BeginTransaction(True) reach different overloads. The IsolationLevel forms put the level
    ''' first and the ID last.
    ''' </summary>
    Function BeginTransaction(ByVal TransactionID As String) As String
    Function BeginTransaction(ByVal NewTransaction As Boolean) As String
    Function BeginTransaction(ByVal IsolationLevel As System.Data.IsolationLevel) As String
    Function BeginTransaction(ByVal IsolationLevel As System.Data.IsolationLevel, ByVal NewTransaction As Boolean) As String
    Function BeginTransaction(ByVal IsolationLevel As System.Data.IsolationLevel, ByVal NewTransaction As Boolean, ByVal TransactionID As String) As String
    Sub CommitTransaction()
    Sub CommitTransaction(ByVal TransactionID As String)
    Sub RollbackTransaction()
    Sub RollbackTransaction(ByVal TransactionID As String)
    ''' <summary>
    ''' TranCount is a parameterised read-only property: TranCount reads the form without an ID and
    ''' TranCount(id) the one for a named transaction. With InTransaction, it lets a caller check
    ''' the state before committing or rolling back.
    ''' </summary>
    ReadOnly Property TranCount() As Integer
    ReadOnly Property TranCount(ByVal TransactionID As String) As Integer
    Function InTransaction() As Boolean
    Function InTransaction(ByVal TransactionID As String) As Boolean
End Interface
