' Gives SQL Server access through the IZalleviaDataAction interface: overloads that return tables,
' data sets, readers, scalars, row counts and XML readers, plus factories for SqlParameter objects
' and calls that begin, commit and roll back transactions. Both constructors pass through Init,
' which rejects missing credentials, settles the connection string and reads whether the default
' transaction may be used. Each public query overload fills in what the caller left out and
' forwards to a fuller overload or an Inner routine. The fill-ins are a timeout of -1, an empty
' transaction ID, CommandType.Text, Nothing for parameters and BaseOnTableAttributes for caching.
' The transaction methods turn an empty ID into the credentials' DefaultTransactionID when
' CanUseDefaultTransaction allows it, then call SqlConnectionManager with the SQL login and
' connection string. The first transaction begun sets that default, and a commit that brings its
' depth to zero, or any rollback of it, clears it again.
#If OLDDLL = False Then
Imports System.Data
Imports System.Data.SqlClient
Imports System.Xml
Imports Zallevia.Framework.DataServices
Imports Zallevia.Framework.AttributeManagement
Imports Zallevia.Framework.DataServices.SQLDataServices

' Callers reach DataAction as Zallevia.Framework.DataServices.DataAction.
Namespace Global.Zallevia.Framework.DataServices

''' <MetaDataID>{0d4c1ff4-736d-44ba-ae78-c8228ef3fb81}</MetaDataID>
<Attribute(GetType(DataAction), "CanUseDefaultTransaction", GetType(Boolean), DefaultValue:="true")> _
Partial Public Class DataAction
    Implements IZalleviaDataAction

    ''' <summary>
    ''' Connection string passed with the SQL login to every SqlConnectionManager transaction call.
    ''' Init settles it once, from the constructor argument or from the credentials, and nothing in
    ''' this class changes it afterwards.
    ''' </summary>
    Private mConnectionString As String
    Private mTimeout As Integer
    ''' <summary>
    ''' Holds the caller's credentials object itself, not a copy: Init tests it with Is Nothing, so
    ''' it is a reference type. DefaultTransactionID is read and written on it, so every DataAction
    ''' built from the same credentials shares one default transaction.
    ''' </summary>
    Private mUserCredentials As UserCredentials
    ''' <summary>
    ''' Starts as True. Init overwrites it from the CanUseDefaultTransaction attribute and falls
    ''' back to True if that lookup fails.
    ''' </summary>
    Private mfCanUseDefaultTransaction As Boolean = True

#Region " Constructors"
    ''' <MetaDataID>{68d00512-4ab4-4cf2-9ecd-92cbc0d2ac55}</MetaDataID>
    Public Sub New(ByVal UserCredentials As UserCredentials)
        '******
        ' NOTE:  Do just enough work here to set-up/configure security
        ' Put your queries in one of your other public methods.
        ' This isolates database access and allows you to test and maintain more easily
        '******

        ' Creates a new instance of the dataaction object.  When called, the UserCredentials.Connectionstring specifies
        ' which database in which the actions will be performed.
        mUserCredentials = UserCredentials
        ' An empty string here makes Init take the connection string from the credentials instead.
        mConnectionString = ""
        Init()
    End Sub

    ''' <MetaDataID>{0c261e0b-5a56-41cc-8045-06b2c1d1ba05}</MetaDataID>
    Public Sub New(ByVal UserCredentials As UserCredentials, ByVal ConnectionString As String)
        '******
        ' NOTE:  Do just enough work here to set-up/configure security
        ' Put your queries in one of your other public methods.
        ' This isolates database access and allows you to test and maintain more easily
        '******
        mUserCredentials = UserCredentials
        ' A non-empty string takes priority over the credentials' own connection string; passing
        ' an empty string behaves exactly like the one-argument constructor.
        mConnectionString = ConnectionString
        ' Init must run after both fields are assigned because it reads mConnectionString and the
        ' credentials.
        Init()
    End Sub

    ''' <summary>
    ''' Validates the credentials, resolves the connection string and loads the default-transaction
    ''' flag. Both constructors end here, so construction throws instead of producing an object
    ''' without credentials.
    ''' </summary>
    Private Sub Init()
        ' Checked first because every later step here, and every transaction method, dereferences
        ' the credentials.
        If Me.UserCredentials Is Nothing Then
            Throw New ZalleviaDataException(Constants.GetCannotCreateSQLDataObjectMessage)
        End If
        If mConnectionString = "" Then
            If Me.UserCredentials.ConnectionString = "" Then
                ' The built string is written back onto the credentials, so later DataAction
                ' objects sharing them find it already set and skip the build.
                Me.UserCredentials.ConnectionString = SqlConnectionManager.BuildConnectionString(Me.UserCredentials)
            End If
            ' From here on this object keeps its own reference to the string; assigning a new
            ' ConnectionString on the credentials later does not change what this instance uses.
            mConnectionString = Me.UserCredentials.ConnectionString
        End If

        'by policy, we assume it is OK to use the default transaction unless
        ' the method is overloaded by the class inheriting from this.
        Try
            ' GetType returns the runtime type, so the lookup is made against a derived class
            ' rather than DataAction itself. The class attribute supplies the text true as
            ' DefaultValue, and CBool converts the attribute's value into the flag.
            mfCanUseDefaultTransaction = CBool(AttributeManager.GetAttribute(Me.[GetType](), "CanUseDefaultTransaction").AttributeValue.Value)
        Catch ex As Exception
            ' Any failure is wrapped with the original as inner exception and published rather
            ' than thrown, so construction still succeeds. This includes a lookup that yields
            ' Nothing and a value CBool cannot convert.
            Dim newEx As New ApplicationException("Setting CanUseDefaultTransaction attribute to true due to internal exception.", ex)
            ' note:  This may not be the right thing to do, as it allows
            ' nested transaction semantics-ses to override explicit SetDefault property calls
            ' in other developers code.  However, this shouldn't be an issue, as the developer
            ' can still explicltly specify the Default TranID with each call if he so chooses.
            ExceptionManagement.ExceptionManager.Publish(newEx)
            mfCanUseDefaultTransaction = True
        End Try
    End Sub
#End Region

    ''' <MetaDataID>{caad6f51-935c-407c-8821-27020934b80e}</MetaDataID>
    Public Sub ClearDataCache(Optional ByVal WorkingSet As IZalleviaDataAction.CacheWorkingSet = IZalleviaDataAction.CacheWorkingSet.All) Implements IZalleviaDataAction.ClearDataCache

    End Sub

    ''' <MetaDataID>{f4b3a68c-afdf-48a6-aed9-78917f5ccc39}</MetaDataID>
    Protected Overridable Property CanUseDefaultTransaction() As Boolean
        Get
            ' Derived classes can override this property to refuse the default transaction.
            ' BeginTransaction, CommitTransaction, RollbackTransaction, TranCount and
            ' InTransaction all read it through Me, so an override reaches each of them.
            Return mfCanUseDefaultTransaction
        End Get
        Set(ByVal Value As Boolean)
            ' Changes the flag that Init loaded; only transaction calls made afterwards on this
            ' instance see the new value.
            mfCanUseDefaultTransaction = Value
        End Set
    End Property

#Region " DataTable Retrieval Methods"

    ''' <summary>
    ''' Every GetDataTable overload fills the missing arguments with -1 for the timeout,
    ''' BaseOnTableAttributes for caching and an empty transaction ID, then forwards to the
    ''' four-argument overload. -1 and the empty ID are the markers meaning the caller gave no
    ''' value.
    ''' </summary>
    Public Function GetDataTable(ByVal SQL As String) As System.Data.DataTable Implements IZalleviaDataAction.GetDataTable
        Return GetDataTable(SQL, -1, IZalleviaDataAction.DSLCacheSetting.BaseOnTableAttributes, "")
    End Function
    Public Function GetDataTable(ByVal SQL As String, ByVal CacheSetting As IZalleviaDataAction.DSLCacheSetting) As System.Data.DataTable Implements IZalleviaDataAction.GetDataTable
        Return GetDataTable(SQL, -1, CacheSetting, "")
    End Function

    Public Function GetDataTable(ByVal SQL As String, ByVal CacheSetting As IZalleviaDataAction.DSLCacheSetting, ByVal TransactionID As String) As System.Data.DataTable Implements IZalleviaDataAction.GetDataTable
        Return GetDataTable(SQL, -1, CacheSetting, TransactionID)
    End Function

    ''' <summary>
    ''' VB picks an overload by argument type: an Integer second argument lands here as a timeout,
    ''' while a String lands in the TransactionID overload below.
    ''' </summary>
    Public Function GetDataTable(ByVal SQL As String, ByVal QueryTimeout As Integer) As System.Data.DataTable Implements IZalleviaDataAction.GetDataTable
        Return GetDataTable(SQL, QueryTimeout, IZalleviaDataAction.DSLCacheSetting.BaseOnTableAttributes, "")
    End Function
    Public Function GetDataTable(ByVal SQL As String, ByVal QueryTimeout As Integer, ByVal CacheSetting As IZalleviaDataAction.DSLCacheSetting) As System.Data.DataTable Implements IZalleviaDataAction.GetDataTable
        Return GetDataTable(SQL, QueryTimeout, CacheSetting, "")
    End Function

    Public Function GetDataTable(ByVal SQL As String, ByVal QueryTimeout As Integer, ByVal TransactionID As String) As System.Data.DataTable Implements IZalleviaDataAction.GetDataTable
        Return GetDataTable(SQL, QueryTimeout, IZalleviaDataAction.DSLCacheSetting.BaseOnTableAttributes, TransactionID)
    End Function

    Public Function GetDataTable(ByVal SQL As String, ByVal TransactionID As String) As System.Data.DataTable Implements IZalleviaDataAction.GetDataTable
        Return GetDataTable(SQL, -1, IZalleviaDataAction.DSLCacheSetting.BaseOnTableAttributes, TransactionID)
    End Function

    ''' <summary>
    ''' The parametrized table overloads take no cache argument. They forward to the five-argument
    ''' form, using -1 and an empty ID when the caller omits them.
    ''' </summary>
    Public Function GetDataTableParametrized(ByVal SQL As String, ByVal CommandType As System.Data.CommandType, ByVal Parameters() As System.Data.IDataParameter) As System.Data.DataTable Implements IZalleviaDataAction.GetDataTableParametrized
        Return GetDataTableParametrized(SQL, CommandType, Parameters, -1, "")
    End Function
    Public Function GetDataTableParametrized(ByVal SQL As String, ByVal CommandType As System.Data.CommandType, ByVal Parameters() As System.Data.IDataParameter, ByVal QueryTimeout As Integer) As System.Data.DataTable Implements IZalleviaDataAction.GetDataTableParametrized
        Return GetDataTableParametrized(SQL, CommandType, Parameters, QueryTimeout, "")
    End Function

    Public Function GetDataTableParametrized(ByVal SQL As String, ByVal CommandType As System.Data.CommandType, ByVal Parameters() As System.Data.IDataParameter, ByVal TransactionID As String) As System.Data.DataTable Implements IZalleviaDataAction.GetDataTableParametrized
        Return GetDataTableParametrized(SQL, CommandType, Parameters, -1, TransactionID)
    End Function

#End Region

#Region " DataSet Retrieval Methods"

    ''' <MetaDataID>{d9fe32ea-fda1-4d6e-9cee-0a695ba8b7d4}</MetaDataID>
    Public Function GetDataSet(ByVal SQL As String) As System.Data.DataSet Implements IZalleviaDataAction.GetDataSet
        ' Plain SQL runs as CommandType.Text with Nothing for parameters. Every GetDataSet variant
        ' meets in the six-argument overload.
        Return GetDataSet(SQL, CommandType.Text, Nothing, -1, IZalleviaDataAction.DSLCacheSetting.BaseOnTableAttributes, "")
    End Function

    ''' <MetaDataID>{86e3ec1c-fef2-42c5-bd81-c64041ef9bc8}</MetaDataID>
    Public Function GetDataSet(ByVal SQL As String, ByVal TransactionID As String) As System.Data.DataSet Implements IZalleviaDataAction.GetDataSet
        Return GetDataSet(SQL, CommandType.Text, Nothing, -1, IZalleviaDataAction.DSLCacheSetting.BaseOnTableAttributes, TransactionID)
    End Function

    ''' <MetaDataID>{bfb978b1-466e-4aca-a154-a52dc8350831}</MetaDataID>
    Public Function GetDataSet(ByVal SQL As String, ByVal QueryTimeout As Integer) As System.Data.DataSet Implements IZalleviaDataAction.GetDataSet
        Return GetDataSet(SQL, CommandType.Text, Nothing, QueryTimeout, IZalleviaDataAction.DSLCacheSetting.BaseOnTableAttributes, "")
    End Function

    ''' <MetaDataID>{4ce9a086-4d6a-4483-bd2c-b2b9cb46ff20}</MetaDataID>
    Public Function GetDataSet(ByVal SQL As String, ByVal QueryTimeout As Integer, ByVal TransactionID As String) As System.Data.DataSet Implements IZalleviaDataAction.GetDataSet
        Return GetDataSet(SQL, CommandType.Text, Nothing, QueryTimeout, IZalleviaDataAction.DSLCacheSetting.BaseOnTableAttributes, TransactionID)
    End Function

    ''' <MetaDataID>{fd567373-801c-4740-8064-1d63d58cd323}</MetaDataID>
    Public Function GetDataSet(ByVal SQL As String, ByVal QueryTimeout As Integer, ByVal CacheSetting As IZalleviaDataAction.DSLCacheSetting) As System.Data.DataSet Implements IZalleviaDataAction.GetDataSet
        Return GetDataSet(SQL, CommandType.Text, Nothing, QueryTimeout, CacheSetting, "")
    End Function

    ''' <MetaDataID>{c269423c-3843-4877-8dbc-15675930a945}</MetaDataID>
    Public Function GetDataSet(ByVal SQL As String, ByVal CacheSetting As IZalleviaDataAction.DSLCacheSetting) As System.Data.DataSet Implements IZalleviaDataAction.GetDataSet
        Return GetDataSet(SQL, CommandType.Text, Nothing, -1, CacheSetting, "")
    End Function

    ''' <MetaDataID>{32a9d195-598a-4f8d-9ae9-24566983d06f}</MetaDataID>
    Public Function GetDataSet(ByVal SQL As String, ByVal CacheSetting As IZalleviaDataAction.DSLCacheSetting, ByVal TransactionID As String) As System.Data.DataSet Implements IZalleviaDataAction.GetDataSet
        Return GetDataSet(SQL, CommandType.Text, Nothing, -1, CacheSetting, TransactionID)
    End Function

    ''' <MetaDataID>{ad2b32fa-510b-4f33-8a1a-13f7c9ee523e}</MetaDataID>
    Public Function GetDataSet(ByVal SQL As String, ByVal QueryTimeout As Integer, ByVal CacheSetting As IZalleviaDataAction.DSLCacheSetting, ByVal TransactionID As String) As System.Data.DataSet Implements IZalleviaDataAction.GetDataSet
        Return GetDataSet(SQL, CommandType.Text, Nothing, QueryTimeout, CacheSetting, TransactionID)
    End Function

    ''' <summary>
    ''' Parametrized data-set calls reuse the same six-argument GetDataSet and always pass
    ''' BaseOnTableAttributes, because none of these overloads accepts a cache setting.
    ''' </summary>
    Public Function GetDataSetParametrized(ByVal SQL As String, ByVal CommandType As System.Data.CommandType, ByVal Parameters() As System.Data.IDataParameter) As System.Data.DataSet Implements IZalleviaDataAction.GetDataSetParametrized
        Return GetDataSet(SQL, CommandType, Parameters, -1, IZalleviaDataAction.DSLCacheSetting.BaseOnTableAttributes, "")
    End Function

    Public Function GetDataSetParametrized(ByVal SQL As String, ByVal CommandType As System.Data.CommandType, ByVal Parameters() As System.Data.IDataParameter, ByVal TransactionID As String) As System.Data.DataSet Implements IZalleviaDataAction.GetDataSetParametrized
        Return GetDataSet(SQL, CommandType, Parameters, -1, IZalleviaDataAction.DSLCacheSetting.BaseOnTableAttributes, TransactionID)
    End Function

    Public Function GetDataSetParametrized(ByVal SQL As String, ByVal CommandType As System.Data.CommandType, ByVal Parameters() As System.Data.IDataParameter, ByVal QueryTimeout As Integer) As System.Data.DataSet Implements IZalleviaDataAction.GetDataSetParametrized
        Return GetDataSet(SQL, CommandType, Parameters, QueryTimeout, IZalleviaDataAction.DSLCacheSetting.BaseOnTableAttributes, "")
    End Function

    Public Function GetDataSetParametrized(ByVal SQL As String, ByVal CommandType As System.Data.CommandType, ByVal Parameters() As System.Data.IDataParameter, ByVal QueryTimeout As Integer, ByVal TransactionID As String) As System.Data.DataSet Implements IZalleviaDataAction.GetDataSetParametrized
        Return GetDataSet(SQL, CommandType, Parameters, QueryTimeout, IZalleviaDataAction.DSLCacheSetting.BaseOnTableAttributes, TransactionID)
    End Function

#End Region

#Region " DataReader Retrieval Methods"

    ''' <summary>
    ''' Reader overloads default to CommandBehavior.Default, CommandType.Text, no parameters,
    ''' timeout -1 and an empty transaction ID, and all reach the six-argument ExecuteDataReader.
    ''' </summary>
    Public Function ExecuteDataReader(ByVal SQL As String) As System.Data.IDataReader Implements IZalleviaDataAction.ExecuteDataReader
        Return ExecuteDataReader(SQL, CommandBehavior.Default, CommandType.Text, Nothing, -1, "")
    End Function

    Public Function ExecuteDataReader(ByVal SQL As String, ByVal TransactionID As String) As System.Data.IDataReader Implements IZalleviaDataAction.ExecuteDataReader
        Return ExecuteDataReader(SQL, CommandBehavior.Default, CommandType.Text, Nothing, -1, TransactionID)
    End Function

    Public Function ExecuteDataReader(ByVal SQL As String, ByVal QueryTimeout As Integer) As System.Data.IDataReader Implements IZalleviaDataAction.ExecuteDataReader
        Return ExecuteDataReader(SQL, CommandBehavior.Default, CommandType.Text, Nothing, QueryTimeout, "")
    End Function

    Public Function ExecuteDataReader(ByVal SQL As String, ByVal QueryTimeout As Integer, ByVal TransactionID As String) As System.Data.IDataReader Implements IZalleviaDataAction.ExecuteDataReader
        Return ExecuteDataReader(SQL, CommandBehavior.Default, CommandType.Text, Nothing, QueryTimeout, TransactionID)
    End Function

    ' These methods provide for additional control over query timeout, CommandType (parameterized query), 
    ' and additional command behaviors
    Public Function ExecuteDataReader(ByVal SQL As String, ByVal CommandBehavior As System.Data.CommandBehavior) As System.Data.IDataReader Implements IZalleviaDataAction.ExecuteDataReader
        ' The caller's CommandBehavior, for example CloseConnection or SingleRow, is forwarded
        ' unchanged; only the command type, parameters, timeout and ID take defaults.
        Return ExecuteDataReader(SQL, CommandBehavior, CommandType.Text, Nothing, -1, "")
    End Function

    Public Function ExecuteDataReader(ByVal SQL As String, ByVal CommandBehavior As System.Data.CommandBehavior, ByVal TransactionID As String) As System.Data.IDataReader Implements IZalleviaDataAction.ExecuteDataReader
        Return ExecuteDataReader(SQL, CommandBehavior, CommandType.Text, Nothing, -1, TransactionID)
    End Function

    Public Function ExecuteDataReader(ByVal SQL As String, ByVal CommandBehavior As System.Data.CommandBehavior, ByVal QueryTimeout As Integer) As System.Data.IDataReader Implements IZalleviaDataAction.ExecuteDataReader
        Return ExecuteDataReader(SQL, CommandBehavior, CommandType.Text, Nothing, QueryTimeout, "")
    End Function

    Public Function ExecuteDataReader(ByVal SQL As String, ByVal CommandBehavior As System.Data.CommandBehavior, ByVal QueryTimeout As Integer, ByVal TransactionID As String) As System.Data.IDataReader Implements IZalleviaDataAction.ExecuteDataReader
        Return ExecuteDataReader(SQL, CommandBehavior, CommandType.Text, Nothing, QueryTimeout, TransactionID)
    End Function


    ''' <summary>
    ''' Parametrized reader overloads take CommandType and Parameters right after the SQL, ahead of
    ''' behavior, timeout and ID. They reorder these into the six-argument ExecuteDataReader's own
    ''' order.
    ''' </summary>
    Public Function ExecuteDataReaderParametrized(ByVal SQL As String, ByVal CommandType As System.Data.CommandType, ByVal Parameters() As System.Data.IDataParameter) As System.Data.IDataReader Implements IZalleviaDataAction.ExecuteDataReaderParametrized
        Return ExecuteDataReader(SQL, CommandBehavior.Default, CommandType, Parameters, -1, "")
    End Function

    Public Function ExecuteDataReaderParametrized(ByVal SQL As String, ByVal CommandType As System.Data.CommandType, ByVal Parameters() As System.Data.IDataParameter, ByVal TransactionID As String) As System.Data.IDataReader Implements IZalleviaDataAction.ExecuteDataReaderParametrized
        Return ExecuteDataReader(SQL, CommandBehavior.Default, CommandType, Parameters, -1, TransactionID)
    End Function

    Public Function ExecuteDataReaderParametrized(ByVal SQL As String, ByVal CommandType As System.Data.CommandType, ByVal Parameters() As System.Data.IDataParameter, ByVal QueryTimeout As Integer) As System.Data.IDataReader Implements IZalleviaDataAction.ExecuteDataReaderParametrized
        Return ExecuteDataReader(SQL, CommandBehavior.Default, CommandType, Parameters, QueryTimeout, "")
    End Function

    Public Function ExecuteDataReaderParametrized(ByVal SQL As String, ByVal CommandType As System.Data.CommandType, ByVal Parameters() As System.Data.IDataParameter, ByVal QueryTimeout As Integer, ByVal TransactionID As String) As System.Data.IDataReader Implements IZalleviaDataAction.ExecuteDataReaderParametrized
        Return ExecuteDataReader(SQL, CommandBehavior.Default, CommandType, Parameters, QueryTimeout, TransactionID)
    End Function

    ''' <summary>
    ''' Here the fourth argument is a CommandBehavior, not a timeout; overload resolution chooses by
    ''' the argument's type, so an Integer in that position selects the timeout overload instead.
    ''' </summary>
    Public Function ExecuteDataReaderParametrized(ByVal SQL As String, ByVal CommandType As System.Data.CommandType, ByVal Parameters() As System.Data.IDataParameter, ByVal CommandBehavior As System.Data.CommandBehavior) As System.Data.IDataReader Implements IZalleviaDataAction.ExecuteDataReaderParametrized
        Return ExecuteDataReader(SQL, CommandBehavior, CommandType, Parameters, -1, "")
    End Function

    Public Function ExecuteDataReaderParametrized(ByVal SQL As String, ByVal CommandType As System.Data.CommandType, ByVal Parameters() As System.Data.IDataParameter, ByVal CommandBehavior As System.Data.CommandBehavior, ByVal QueryTimeout As Integer) As System.Data.IDataReader Implements IZalleviaDataAction.ExecuteDataReaderParametrized
        Return ExecuteDataReader(SQL, CommandBehavior, CommandType, Parameters, QueryTimeout, "")
    End Function

    Public Function ExecuteDataReaderParametrized(ByVal SQL As String, ByVal CommandType As System.Data.CommandType, ByVal Parameters() As System.Data.IDataParameter, ByVal CommandBehavior As System.Data.CommandBehavior, ByVal TransactionID As String) As System.Data.IDataReader Implements IZalleviaDataAction.ExecuteDataReaderParametrized
        Return ExecuteDataReader(SQL, CommandBehavior, CommandType, Parameters, -1, TransactionID)
    End Function

    Public Function ExecuteDataReaderParametrized(ByVal SQL As String, ByVal CommandType As System.Data.CommandType, ByVal Parameters() As System.Data.IDataParameter, ByVal CommandBehavior As System.Data.CommandBehavior, ByVal QueryTimeout As Integer, ByVal TransactionID As String) As System.Data.IDataReader Implements IZalleviaDataAction.ExecuteDataReaderParametrized
        Return ExecuteDataReader(SQL, CommandBehavior, CommandType, Parameters, QueryTimeout, TransactionID)
    End Function

#End Region

#Region " Enterprise method overloads"


#Region " ExecuteScalar"

    ''' <summary>
    ''' Scalar overloads map onto InnerExecuteScalar with the same defaults as the data-set path:
    ''' Text, Nothing, -1, BaseOnTableAttributes and an empty ID.
    ''' </summary>
    Public Function ExecuteScalar(ByVal SQL As String) As Object Implements IZalleviaDataAction.ExecuteScalar
        Return InnerExecuteScalar(SQL, CommandType.Text, Nothing, -1, IZalleviaDataAction.DSLCacheSetting.BaseOnTableAttributes, "")
    End Function

    Public Function ExecuteScalar(ByVal SQL As String, ByVal CacheSetting As IZalleviaDataAction.DSLCacheSetting) As Object Implements IZalleviaDataAction.ExecuteScalar
        Return InnerExecuteScalar(SQL, CommandType.Text, Nothing, -1, CacheSetting, "")
    End Function

    Public Function ExecuteScalar(ByVal SQL As String, ByVal QueryTimeout As Integer) As Object Implements IZalleviaDataAction.ExecuteScalar
        Return InnerExecuteScalar(SQL, CommandType.Text, Nothing, QueryTimeout, IZalleviaDataAction.DSLCacheSetting.BaseOnTableAttributes, "")
    End Function

    Public Function ExecuteScalar(ByVal SQL As String, ByVal QueryTimeout As Integer, ByVal CacheSetting As IZalleviaDataAction.DSLCacheSetting) As Object Implements IZalleviaDataAction.ExecuteScalar
        Return InnerExecuteScalar(SQL, CommandType.Text, Nothing, QueryTimeout, CacheSetting, "")
    End Function

    Public Function ExecuteScalar(ByVal SQL As String, ByVal TransactionID As String) As Object Implements IZalleviaDataAction.ExecuteScalar
        Return InnerExecuteScalar(SQL, CommandType.Text, Nothing, -1, IZalleviaDataAction.DSLCacheSetting.BaseOnTableAttributes, TransactionID)
    End Function

    Public Function ExecuteScalar(ByVal SQL As String, ByVal CacheSetting As IZalleviaDataAction.DSLCacheSetting, ByVal TransactionID As String) As Object Implements IZalleviaDataAction.ExecuteScalar
        Return InnerExecuteScalar(SQL, CommandType.Text, Nothing, -1, CacheSetting, TransactionID)
    End Function

    Public Function ExecuteScalar(ByVal SQL As String, ByVal QueryTimeout As Integer, ByVal TransactionID As String) As Object Implements IZalleviaDataAction.ExecuteScalar
        Return InnerExecuteScalar(SQL, CommandType.Text, Nothing, QueryTimeout, IZalleviaDataAction.DSLCacheSetting.BaseOnTableAttributes, TransactionID)
    End Function

    Public Function ExecuteScalar(ByVal SQL As String, ByVal QueryTimeout As Integer, ByVal CacheSetting As IZalleviaDataAction.DSLCacheSetting, ByVal TransactionID As String) As Object Implements IZalleviaDataAction.ExecuteScalar
        Return InnerExecuteScalar(SQL, CommandType.Text, Nothing, QueryTimeout, CacheSetting, TransactionID)
    End Function

    ''' <summary>
    ''' Parametrized scalar calls expose no cache setting and always pass BaseOnTableAttributes.
    ''' </summary>
    Public Function ExecuteScalarParametrized(ByVal SQL As String, ByVal CommandType As System.Data.CommandType, ByVal Parameters() As System.Data.IDataParameter) As Object Implements IZalleviaDataAction.ExecuteScalarParametrized
        Return InnerExecuteScalar(SQL, CommandType, Parameters, -1, IZalleviaDataAction.DSLCacheSetting.BaseOnTableAttributes, "")
    End Function

    Public Function ExecuteScalarParametrized(ByVal SQL As String, ByVal CommandType As System.Data.CommandType, ByVal Parameters() As System.Data.IDataParameter, ByVal QueryTimeout As Integer) As Object Implements IZalleviaDataAction.ExecuteScalarParametrized
        Return InnerExecuteScalar(SQL, CommandType, Parameters, QueryTimeout, IZalleviaDataAction.DSLCacheSetting.BaseOnTableAttributes, "")
    End Function

    Public Function ExecuteScalarParametrized(ByVal SQL As String, ByVal CommandType As System.Data.CommandType, ByVal Parameters() As System.Data.IDataParameter, ByVal TransactionID As String) As Object Implements IZalleviaDataAction.ExecuteScalarParametrized
        Return InnerExecuteScalar(SQL, CommandType, Parameters, -1, IZalleviaDataAction.DSLCacheSetting.BaseOnTableAttributes, TransactionID)
    End Function

    Public Function ExecuteScalarParametrized(ByVal SQL As String, ByVal CommandType As System.Data.CommandType, ByVal Parameters() As System.Data.IDataParameter, ByVal QueryTimeout As Integer, ByVal TransactionID As String) As Object Implements IZalleviaDataAction.ExecuteScalarParametrized
        Return InnerExecuteScalar(SQL, CommandType, Parameters, QueryTimeout, IZalleviaDataAction.DSLCacheSetting.BaseOnTableAttributes, TransactionID)
    End Function

#End Region

#Region "Execute NonQuery"

    ' Uses the default TransactionID to perform this routine
    Public Function ExecuteNonQuery(ByVal SQL As String) As Integer Implements IZalleviaDataAction.ExecuteNonQuery
        ' Non-query calls have no cache argument at all. InnerExecuteNonQuery receives only the
        ' command text, type, parameters, timeout and transaction ID, and its Integer result is
        ' returned as is.
        Return InnerExecuteNonQuery(SQL, CommandType.Text, Nothing, -1, "")
    End Function

    Public Function ExecuteNonQuery(ByVal SQL As String, ByVal QueryTimeout As Integer) As Integer Implements IZalleviaDataAction.ExecuteNonQuery
        Return InnerExecuteNonQuery(SQL, CommandType.Text, Nothing, QueryTimeout, "")
    End Function

    Public Function ExecuteNonQuery(ByVal SQL As String, ByVal TransactionID As String) As Integer Implements IZalleviaDataAction.ExecuteNonQuery
        Return InnerExecuteNonQuery(SQL, CommandType.Text, Nothing, -1, TransactionID)
    End Function

    Public Function ExecuteNonQuery(ByVal SQL As String, ByVal QueryTimeout As Integer, ByVal TransactionID As String) As Integer Implements IZalleviaDataAction.ExecuteNonQuery
        Return InnerExecuteNonQuery(SQL, CommandType.Text, Nothing, QueryTimeout, TransactionID)
    End Function

    ''' <summary>
    ''' The parametrized non-query forms differ from the plain ones only in supplying the caller's
    ''' CommandType and Parameters instead of Text and Nothing.
    ''' </summary>
    Public Function ExecuteNonQueryParametrized(ByVal SQL As String, ByVal CommandType As System.Data.CommandType, ByVal Parameters() As System.Data.IDataParameter) As Integer Implements IZalleviaDataAction.ExecuteNonQueryParametrized
        Return InnerExecuteNonQuery(SQL, CommandType, Parameters, -1, "")
    End Function

    Public Function ExecuteNonQueryParametrized(ByVal SQL As String, ByVal CommandType As System.Data.CommandType, ByVal Parameters() As System.Data.IDataParameter, ByVal QueryTimeout As Integer) As Integer Implements IZalleviaDataAction.ExecuteNonQueryParametrized
        Return InnerExecuteNonQuery(SQL, CommandType, Parameters, QueryTimeout, "")
    End Function

    Public Function ExecuteNonQueryParametrized(ByVal SQL As String, ByVal CommandType As System.Data.CommandType, ByVal Parameters() As System.Data.IDataParameter, ByVal TransactionID As String) As Integer Implements IZalleviaDataAction.ExecuteNonQueryParametrized
        Return InnerExecuteNonQuery(SQL, CommandType, Parameters, -1, TransactionID)
    End Function

    Public Function ExecuteNonQueryParametrized(ByVal SQL As String, ByVal CommandType As System.Data.CommandType, ByVal Parameters() As System.Data.IDataParameter, ByVal QueryTimeout As Integer, ByVal TransactionID As String) As Integer Implements IZalleviaDataAction.ExecuteNonQueryParametrized
        Return InnerExecuteNonQuery(SQL, CommandType, Parameters, QueryTimeout, TransactionID)
    End Function

#End Region

#End Region

#Region " GetXMLReader"

    ''' <summary>
    ''' XML reader calls carry only the SQL, a timeout (-1 when absent) and a transaction ID; no
    ''' command type, parameters or cache setting is passed on.
    ''' </summary>
    Public Function GetXMLReader(ByVal SQL As String) As System.Xml.XmlReader Implements IZalleviaDataAction.GetXMLReader
        Return InnerGetXMLReader(SQL, -1, "")
    End Function

    Public Function GetXMLReader(ByVal SQL As String, ByVal TransactionID As String) As System.Xml.XmlReader Implements IZalleviaDataAction.GetXMLReader
        Return InnerGetXMLReader(SQL, -1, TransactionID)
    End Function

    Public Function GetXMLReader(ByVal SQL As String, ByVal QueryTimeout As Integer) As System.Xml.XmlReader Implements IZalleviaDataAction.GetXMLReader
        Return InnerGetXMLReader(SQL, QueryTimeout, "")
    End Function

    Public Function GetXMLReader(ByVal SQL As String, ByVal QueryTimeout As Integer, ByVal TransactionID As String) As System.Xml.XmlReader Implements IZalleviaDataAction.GetXMLReader
        Return InnerGetXMLReader(SQL, QueryTimeout, TransactionID)
    End Function

#End Region

#Region " GetDataParameter"

    ''' <MetaDataID>{bf2da16c-3517-4676-b5ab-4e3d630db35d}</MetaDataID>
    Public Function GetDataParameter() As System.Data.IDataParameter Implements IZalleviaDataAction.GetDataParameter
        ' With no arguments the parameter is unnamed, typed NVarChar, and has no size or value;
        ' the caller must fill these in before the parameter is usable.
        Return CreateSqlParameter("", SqlDbType.NVarChar, 0, Nothing)
    End Function

    ''' <MetaDataID>{4e75d121-6b53-45f1-a6fa-187e08015905}</MetaDataID>
    Public Function GetDataParameter(ByVal Name As String) As System.Data.IDataParameter Implements IZalleviaDataAction.GetDataParameter
        Return CreateSqlParameter(Name, SqlDbType.NVarChar, 0, Nothing)
    End Function

    ''' <MetaDataID>{812b5500-cb07-4c36-bb3d-70c0ad5319ea}</MetaDataID>
    Public Function GetDataParameter(ByVal Name As String, ByVal DataType As System.Data.SqlDbType) As System.Data.IDataParameter Implements IZalleviaDataAction.GetDataParameter
        Return CreateSqlParameter(Name, DataType, 0, Nothing)
    End Function

    ''' <summary>
    ''' A value given without a type still gets NVarChar as its SqlDbType. A number or date that
    ''' should keep its own type needs the overload that takes a DataType.
    ''' </summary>
    Public Function GetDataParameter(ByVal Name As String, ByVal Value As Object) As System.Data.IDataParameter Implements IZalleviaDataAction.GetDataParameter
        Return CreateSqlParameter(Name, SqlDbType.NVarChar, 0, Value)
    End Function

    Public Function GetDataParameter(ByVal Name As String, ByVal DataType As System.Data.SqlDbType, ByVal Value As Object) As System.Data.IDataParameter Implements IZalleviaDataAction.GetDataParameter
        Return CreateSqlParameter(Name, DataType, 0, Value)
    End Function

    ''' <MetaDataID>{5b04a32a-be9f-4da5-b48d-dfdf384bec74}</MetaDataID>
    Public Function GetDataParameter(ByVal Name As String, ByVal DataType As System.Data.SqlDbType, ByVal Size As Integer, ByVal Value As Object) As System.Data.IDataParameter Implements IZalleviaDataAction.GetDataParameter
        ' Every GetDataParameter overload funnels into CreateSqlParameter, which returns a
        ' concrete SqlParameter typed as IDataParameter.
        Return CreateSqlParameter(Name, DataType, Size, Value)
    End Function

    ''' <summary>
    ''' Builds a SqlParameter and sets each optional property only when its argument carries a
    ''' value, so properties left unset keep SqlParameter's own defaults.
    ''' </summary>
    Private Function CreateSqlParameter(ByVal Name As String, ByVal DataType As System.Data.SqlDbType, ByVal Size As Integer, ByVal Value As Object) As System.Data.IDataParameter
        Dim Parameter As New SqlParameter
        ' An empty name leaves ParameterName unset rather than assigning an empty string.
        If Name <> "" Then Parameter.ParameterName = Name
        Parameter.SqlDbType = DataType
        ' Size is an Integer used as a Boolean. 0 is False and skips the assignment, while any
        ' other number, negative ones included, is True and is assigned. For example, Size 50 sets
        ' 50 and Size 0 leaves the default.
        If Size Then Parameter.Size = Size
        ' Every Decimal parameter gets this fixed shape whatever the caller's value. Precision 28
        ' with scale 7 leaves room for at most 21 digits before the decimal point (28 minus 7).
        If DataType = SqlDbType.Decimal Then
            ' currency data type expects 28 significant digits, 7 after decimal point
            Parameter.Precision = 28
            Parameter.Scale = 7
        End If

        ' Only Nothing is skipped. DBNull.Value is not Nothing and is therefore assigned, which is
        ' how a caller sends an explicit SQL NULL.
        If Not Value Is Nothing Then Parameter.Value = Value

        Return Parameter
    End Function

#End Region

#Region " IUnitOfWork members"

    ''' <MetaDataID>{6ad381d3-c340-4e39-8bfd-d9bf6c5a5713}</MetaDataID>
    Public ReadOnly Property UserCredentials() As UserCredentials Implements IZalleviaDataAction.UserCredentials
        Get
            ' Returns the same credentials object the constructor received, so changes made
            ' through it, such as to DefaultTransactionID, are seen by this instance and by any
            ' other sharing it.
            Return mUserCredentials
        End Get
    End Property

    ''' <MetaDataID>{275a1b5f-49c2-4903-9ad2-0e64ee31e0d5}</MetaDataID>
    Public Function BeginTransaction() As String Implements IZalleviaDataAction.BeginTransaction
        ' With no arguments this joins the default transaction when one is set and allowed;
        ' otherwise it requests a fresh one, in both cases with an unspecified isolation level.
        Return BeginTransaction(IsolationLevel.Unspecified, False, "")
    End Function


    ''' <MetaDataID>{5b2f6401-94c0-4c45-95ae-bfb01fcc63e0}</MetaDataID>
    Public Function BeginTransaction(ByVal TransactionID As String) As String Implements IZalleviaDataAction.BeginTransaction
        Return BeginTransaction(IsolationLevel.Unspecified, False, TransactionID)
    End Function


    ''' <summary>
    ''' NewTransaction True bypasses the default and sends an empty ID to SqlConnectionManager even
    ''' when a default exists.
    ''' </summary>
    Public Function BeginTransaction(ByVal NewTransaction As Boolean) As String Implements IZalleviaDataAction.BeginTransaction
        Return BeginTransaction(IsolationLevel.Unspecified, NewTransaction, "")
    End Function


    Public Function BeginTransaction(ByVal IsolationLevel As System.Data.IsolationLevel) As String Implements IZalleviaDataAction.BeginTransaction
        Return BeginTransaction(IsolationLevel, False, "")
    End Function

    Public Function BeginTransaction(ByVal IsolationLevel As System.Data.IsolationLevel, ByVal NewTransaction As Boolean) As String Implements IZalleviaDataAction.BeginTransaction
        Return BeginTransaction(IsolationLevel, NewTransaction, "")
    End Function

    ''' <MetaDataID>{cb39ede7-598b-4044-9ea1-9e614aec416f}</MetaDataID>
    Public Function BeginTransaction(ByVal IsolationLevel As System.Data.IsolationLevel, ByVal NewTransaction As Boolean, ByVal TransactionID As String) As String Implements IZalleviaDataAction.BeginTransaction
        ' If the object has a specific TransactionID set, then
        ' we map it to TransactionID and make sure that TransactionID
        ' has it's value set, executing a transaction begin if necessary.
        If TransactionID <> "" Then
            ' if the caller specified a specific transaction Id in a
            ' method call, then if the transaction count is zero, throw an exception, as 
            ' there is an invalid attempt to perform transaction processing operations against 
            ' a transaction that does not exist.
            If TranCount(TransactionID) = 0 Then
                ' An explicit ID must already report a depth above zero. TranCount receives the
                ' non-empty ID, so it does not substitute the default, and a stale or mistyped ID
                ' ends here with this exception.
                Throw New ZalleviaDataNoTransactionException( _
                  Constants.NoMatchingOpenTransactionMessage("BeginTransaction", TransactionID), _
                  TransactionID, mUserCredentials.ConnectionString)
            End If
        Else
            ' If the object has a default TransactionID set, and this method is not explicitly
            ' supposed to be performed as a specific new transacdtion, then use
            ' the TransactionID property value as the target ID of this method.
            ' otherwise, simply pass a null string to create a new transaction.
            If mUserCredentials.DefaultTransactionID <> "" AndAlso Not NewTransaction AndAlso Me.CanUseDefaultTransaction Then
                ' Example: default T1 is set, NewTransaction is False and the flag is True, so T1
                ' is sent to SqlConnectionManager as the target ID.
                TransactionID = mUserCredentials.DefaultTransactionID
            Else
                ' Reached in three cases: no default is set, NewTransaction is True, or the
                ' override refuses the default.
                TransactionID = ""
            End If
        End If

        ' The ID returned by SqlConnectionManager replaces the local one, and that returned ID is
        ' what the caller receives.
        TransactionID = SqlConnectionManager.BeginTransaction(mUserCredentials.SQLLogin, mConnectionString, IsolationLevel, NewTransaction, TransactionID)

        ' if DefaultTransactionID was not set, this is the first transaction this
        ' connection has opend-ses that is being tracked by this class,
        ' so set the DefaultTransactionID
        If mUserCredentials.DefaultTransactionID = "" Then
            ' Only a transaction begun while no default exists becomes the default, and this
            ' happens even when CanUseDefaultTransaction is False. Example: with an empty default,
            ' Begin returns T1 and the default becomes T1; a following Begin(True) returns its own
            ' ID, but the default stays T1.
            mUserCredentials.DefaultTransactionID = TransactionID
        End If

        Return TransactionID
    End Function

    ''' <summary>
    ''' Commits the default transaction; the one-argument overload throws when none is set or the
    ''' flag refuses it.
    ''' </summary>
    Public Sub CommitTransaction() Implements IZalleviaDataAction.CommitTransaction
        CommitTransaction("")
    End Sub

    ''' <summary>
    ''' Resolves the target ID, commits it through SqlConnectionManager, then clears the default
    ''' only when that commit leaves its depth at zero.
    ''' </summary>
    Public Sub CommitTransaction(ByVal TransactionID As String) Implements IZalleviaDataAction.CommitTransaction
        ' If TransactionID is not specified, then 
        ' see if the object has a default TransactionID set.
        ' if yes and their allowed to call the CommitTransaction method
        ' with the defaultid, then map it to TransactionID
        ' otherwise, raise an error
        If TransactionID = "" Then
            If mUserCredentials.DefaultTransactionID = "" OrElse Not Me.CanUseDefaultTransaction Then
                ' Raised before anything reaches SqlConnectionManager, so nothing is committed
                ' when no usable default exists. RollbackTransaction raises 10510 for the same
                ' situation.
                Throw New ZalleviaDataException(10500, 210, Constants.GetResourceString("NoDefaultTran"), "", mConnectionString)
            Else
                TransactionID = mUserCredentials.DefaultTransactionID
            End If
        End If

        SqlConnectionManager.CommitTransaction(mUserCredentials.SQLLogin, mConnectionString, TransactionID)

        ' if transaction count is now 0 and this was our default transaction, then clear
        ' the default
        If SqlConnectionManager.GetTransactionDepth(mUserCredentials.SQLLogin, mConnectionString, TransactionID) = 0 AndAlso mUserCredentials.DefaultTransactionID = TransactionID Then
            ' If the depth is still above zero after this commit, the default is kept, so later
            ' calls without an ID keep targeting it.
            mUserCredentials.DefaultTransactionID = ""
        End If
    End Sub


    ''' <summary>
    ''' Rolls back the default transaction and fails the same way as CommitTransaction when no
    ''' default is usable.
    ''' </summary>
    Public Sub RollbackTransaction() Implements IZalleviaDataAction.RollbackTransaction
        RollbackTransaction("")
    End Sub

    ''' <MetaDataID>{d1cd63ab-9386-4c0b-bf56-6ba8d9a0772f}</MetaDataID>
    Public Sub RollbackTransaction(ByVal TransactionID As String) Implements IZalleviaDataAction.RollbackTransaction
        ' If TransactionID is not specified, then 
        ' see if the object has a default TransactionID set.
        ' if yes and their allowed to call the RollbackTransaction method
        ' with the defaultid, then map it to TransactionID
        ' otherwise, raise an error
        If TransactionID = "" Then
            If mUserCredentials.DefaultTransactionID = "" OrElse Not Me.CanUseDefaultTransaction Then
                ' Same check as in CommitTransaction but with error number 10510, so callers can
                ' tell which operation lacked a default.
                Throw New ZalleviaDataException(10510, 210, Constants.GetResourceString("NoDefaultTran"), "", mConnectionString)
            Else
                TransactionID = mUserCredentials.DefaultTransactionID
            End If
        End If

        ' The Finally block runs whether the rollback succeeds, is tolerated, or rethrows.
        Try
            SqlConnectionManager.RollbackTransaction(mUserCredentials.SQLLogin, mConnectionString, TransactionID)
        Catch ex As ZalleviaDataException
            ' error 10880 is "transaction does not exist"  - ok if we're rolling back
            ' 10890 is "transaction is already rolled back" which would be OK too
            If ex.ErrorNumber = 10880 Or ex.ErrorNumber = 10890 Then
            Else
                ' Other data errors propagate, and exceptions that are not
                ' ZalleviaDataException are not caught here at all.
                Throw
            End If
        Finally
            ' Unlike CommitTransaction there is no depth check here: rolling back the default
            ' clears it at once, even when the rollback threw. An explicit ID equal to the default
            ' clears it too.
            If mUserCredentials.DefaultTransactionID = TransactionID Then
                mUserCredentials.DefaultTransactionID = ""
            End If
        End Try
    End Sub


    Public ReadOnly Property TranCount() As Integer Implements IZalleviaDataAction.TranCount
        Get
            ' Without an ID the count targets the default transaction when the flag permits it.
            Return TranCount("")
        End Get
    End Property


    ''' <MetaDataID>{f3d302dc-3cf5-48c6-a3f6-4c622944ca7c}</MetaDataID>
    Public ReadOnly Property TranCount(ByVal TransactionID As String) As Integer Implements IZalleviaDataAction.TranCount
        Get
            ' if user has not specified a transaction, use the default if specified
            If TransactionID = "" AndAlso mUserCredentials.DefaultTransactionID <> "" AndAlso Me.CanUseDefaultTransaction Then
                ' When no default is usable, the empty ID is passed on unchanged, and the depth
                ' for it is whatever SqlConnectionManager reports.
                TransactionID = mUserCredentials.DefaultTransactionID
            End If

            ' Unlike BeginTransaction, an unknown explicit ID is not treated as an error here; the
            ' depth reported for it is returned as is.
            Return SqlConnectionManager.GetTransactionDepth(mUserCredentials.SQLLogin, mConnectionString, TransactionID)
        End Get
    End Property


    Public Function InTransaction() As Boolean Implements IZalleviaDataAction.InTransaction
        Return InTransaction("")
    End Function


    ''' <MetaDataID>{7f6dd984-d9a8-4a38-8fa7-395f87602d17}</MetaDataID>
    Public Function InTransaction(ByVal TransactionID As String) As Boolean Implements IZalleviaDataAction.InTransaction
        ' if user has not specified a transaction, use the default if specified
        If TransactionID = "" AndAlso mUserCredentials.DefaultTransactionID <> "" AndAlso Me.CanUseDefaultTransaction Then
            ' Uses the same default substitution as TranCount, so both describe the same
            ' transaction for the same argument.
            TransactionID = mUserCredentials.DefaultTransactionID
        End If

        ' True for any depth of 1 or more: a depth of 2 gives True, and 0 gives False.
        Return SqlConnectionManager.GetTransactionDepth(mUserCredentials.SQLLogin, mConnectionString, TransactionID) > 0
    End Function

#End Region

End Class
End Namespace
#End If
