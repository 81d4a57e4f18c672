Imports System.Data.SqlClient
Imports Xunit
Imports Zallevia.Framework.DataServices

''' <summary>
''' DataAction's jobs through Mono's SqlClient against the stand-in SQL Server. Each test works in
''' a database of its own, which the stand-in creates empty on first use.
''' </summary>
<Collection("StandIn")>
Public Class DataActionTests

    Private ReadOnly Server As StandInFixture

    Public Sub New(ByVal Server As StandInFixture)
        Me.Server = Server
    End Sub

    Private Function Action(ByVal Database As String) As DataAction
        Return New DataAction(Server.Credentials(Database))
    End Function

    <Fact>
    Public Sub QueriesGiveTypedTablesScalarsAndRowCounts()
        Dim data = Action("DataActionQueries")
        ' The column types cover int, nvarchar, decimal, bigint, bit and datetime for the type
        ' check below; Active and Created have defaults, so the inserts can leave them out.
        data.ExecuteNonQuery("CREATE TABLE [dbo].[Items] ([ID] int IDENTITY(1,1) NOT NULL PRIMARY KEY, [Name] nvarchar(50) NOT NULL, " &
                             "[Price] decimal(18,4) NULL, [Big] bigint NULL, [Active] bit NOT NULL DEFAULT 1, [Created] datetime NOT NULL DEFAULT GETDATE())")
        ' A multi-row INSERT reports one count for all three rows; Apple's Big value of
        ' 10000000000 is beyond Int32 range, which is why the column is bigint.
        Assert.Equal(3, data.ExecuteNonQuery("INSERT INTO Items (Name, Price, Big) VALUES (N'Apple', 1.25, 10000000000), ('Pear', 2.5, 2), ('Plum', NULL, NULL)"))
        ' Only Apple and Pear have a price, so two rows change: 1.25 becomes 2.5 and 2.5 becomes
        ' 5. The three-part table name must resolve as well as the plain one.
        Assert.Equal(2, data.ExecuteNonQuery("UPDATE DataActionQueries.dbo.Items SET Price = Price * 2 WHERE Price IS NOT NULL"))

        ' ORDER BY ID fixes the row order as Apple, Pear, Plum, which the row indexes below rely
        ' on.
        Dim table = data.GetDataTable("SELECT ID, Name, Price, Big, Active, Created FROM Items ORDER BY ID")
        ' Each SQL type maps to its .NET type: int to Integer, bigint to Long, bit to Boolean and
        ' datetime to Date.
        Assert.Equal({GetType(Integer), GetType(String), GetType(Decimal), GetType(Long), GetType(Boolean), GetType(Date)},
                     table.Columns.Cast(Of DataColumn)().Select(Function(c) c.DataType).ToArray())
        Assert.Equal(3, table.Rows.Count)
        Assert.Equal(2.5D, CDec(table.Rows(0)("Price")))
        Assert.Equal(10000000000L, table.Rows(0)("Big"))
        ' Plum's NULL price comes back as DBNull.Value, not Nothing.
        Assert.Equal(DBNull.Value, table.Rows(2)("Price"))

        ' Prices are now 2.5, 5 and NULL, so only Pear passes Price > 3, and a NULL price fails
        ' any comparison. Parameters are made through two overloads, one with an explicit
        ' SqlDbType and one with just the value.
        Dim found = data.GetDataTableParametrized("SELECT Name FROM Items WHERE Price > @Price AND Name LIKE @Name", CommandType.Text,
                                                  {data.GetDataParameter("@Price", SqlDbType.Decimal, 3D), data.GetDataParameter("@Name", "p%")})
        Assert.Equal({"Pear"}, found.Rows.Cast(Of DataRow)().Select(Function(r) r("Name")).ToArray())

        ' All three rows took the column default Active = 1.
        Assert.Equal(3, data.ExecuteScalar("SELECT COUNT(*) FROM Items WHERE Active = 1"))
        ' Two statements in one batch fill two tables in statement order: the highest ID is Plum,
        ' and only Pear's Big of 2 is below 5.
        Dim two = data.GetDataSet("SELECT TOP 1 Name FROM Items ORDER BY ID DESC; SELECT Big FROM Items WHERE Big < 5")
        Assert.Equal("Plum", two.Tables(0).Rows(0)("Name"))
        Assert.Equal(2L, two.Tables(1).Rows(0)("Big"))
    End Sub

    <Fact>
    Public Sub StoredProcedureGivesOutputParameterReturnValueAndRows()
        Dim data = Action("DataActionProcedures")
        data.ExecuteNonQuery("CREATE TABLE Names (ID int IDENTITY(1,1) PRIMARY KEY, Name nvarchar(50))")
        ' The procedure stores the new identity in @ID and returns 5; SET NOCOUNT ON keeps the
        ' insert from sending a row count.
        data.ExecuteNonQuery("CREATE PROCEDURE dbo.spAddName @Name nvarchar(50), @ID int OUTPUT AS" & vbCrLf &
                             "BEGIN" & vbCrLf & "  SET NOCOUNT ON" & vbCrLf & "  INSERT INTO Names (Name) VALUES (@Name)" & vbCrLf &
                             "  SET @ID = SCOPE_IDENTITY()" & vbCrLf & "  RETURN 5" & vbCrLf & "END")
        ' This row takes identity 1, so the procedure's row gets 2, which shows that @ID carries
        ' the new identity and not a fixed value.
        data.ExecuteNonQuery("INSERT INTO Names (Name) VALUES ('first')")

        ' Output and return-value parameters start at 0; the same objects are read after the call,
        ' so they must be kept in variables.
        Dim id = data.GetDataParameter("@ID", SqlDbType.Int, 0, Nothing, ParameterDirection.Output)
        Dim status = data.GetDataParameter("@RETURN_VALUE", SqlDbType.Int, 0, Nothing, ParameterDirection.ReturnValue)
        data.ExecuteNonQueryParametrized("DataActionProcedures.dbo.spAddName", CommandType.StoredProcedure, {data.GetDataParameter("@Name", "second"), id, status})
        Assert.Equal(2, id.Value)
        Assert.Equal(5, status.Value)
        Assert.Equal("second", data.ExecuteScalar("SELECT Name FROM Names WHERE ID = 2"))
    End Sub

    <Fact>
    Public Sub NestedTransactionRollsBackAsAWhole()
        Dim data = Action("DataActionTransactions")
        data.ExecuteNonQuery("CREATE TABLE Log (Entry nvarchar(20))")
        ' A second BeginTransaction while one is open hands back the same transaction object and
        ' only raises TranCount.
        Dim outer = data.BeginTransaction()
        data.ExecuteNonQuery("INSERT INTO Log VALUES ('outer')")
        Assert.Equal(outer, data.BeginTransaction())
        Assert.Equal(2, data.TranCount)
        data.ExecuteNonQuery("INSERT INTO Log VALUES ('inner')")
        ' At the inner level, commit only lowers the count to 1; nothing reaches the database yet.
        data.CommitTransaction()
        Assert.Equal(1, data.TranCount)
        ' The query runs inside the open transaction, so it sees both uncommitted rows.
        Assert.Equal(2, data.ExecuteScalar("SELECT COUNT(*) FROM Log"))
        ' A single rollback undoes both inserts, including the one committed at the inner level.
        data.RollbackTransaction()
        Assert.False(data.InTransaction())
        Assert.Equal(0, data.ExecuteScalar("SELECT COUNT(*) FROM Log"))
    End Sub

    <Fact>
    Public Sub DataReaderReadsRowsInOrder()
        Dim data = Action("DataActionReader")
        ' The rows are inserted out of order, so only the ORDER BY can produce 1, 2, 3.
        data.ExecuteNonQuery("CREATE TABLE Numbers (N int); INSERT INTO Numbers VALUES (3), (1), (2)")
        Dim seen As New List(Of Integer)
        ' Using closes the reader when the block ends, so every row must be read inside it.
        Using reader = data.ExecuteDataReader("SELECT N FROM Numbers ORDER BY N")
            Do While reader.Read()
                seen.Add(reader.GetInt32(0))
            Loop
        End Using
        Assert.Equal({1, 2, 3}, seen.ToArray())
    End Sub

    <Fact>
    Public Sub BackgroundReaderHandsItsRowsToTheDelegate()
        Action("DataActionAsync").ExecuteNonQuery("CREATE TABLE Words (W nvarchar(10)); INSERT INTO Words VALUES ('b'), ('a')")
        ' The background reader takes the credentials itself, not a DataAction, and calls the
        ' delegate from another thread once the query has run.
        Dim background As New SQLDataServices.AsyncRetrieveData(Server.Credentials("DataActionAsync"))
        Dim seen As New List(Of String)
        ' The asserts must wait for the delegate on its other thread; without this event they
        ' could run before any row arrives.
        Dim done As New Threading.ManualResetEvent(False)
        background.BeginGetDataReader("SELECT W FROM Words ORDER BY W", CommandBehavior.CloseConnection,
            Sub(count As Integer, reader As IDataReader, message As String)
                ' The Nothing check covers a failed query, in which no reader is handed over.
                Do While reader IsNot Nothing AndAlso reader.Read()
                    seen.Add(reader.GetString(0))
                Loop
                done.Set()
            End Sub)
        ' Waits at most ten seconds; False means the delegate never ran.
        Assert.True(done.WaitOne(10000))
        Assert.Equal({"a", "b"}, seen.ToArray())
        Assert.Equal("", background.LastError)

        ' A failing query hands the delegate no reader and its message, which LastError keeps.
        Dim failure As String = Nothing
        ' The event is reused, so it must be reset or WaitOne would return at once.
        done.Reset()
        background.BeginGetDataReader("SELECT NoSuchColumn FROM Words", CommandBehavior.CloseConnection,
            Sub(count As Integer, reader As IDataReader, message As String)
                ' An unexpected reader leaves failure as "", which fails the Contains check below.
                failure = If(reader Is Nothing, message, "")
                done.Set()
            End Sub)
        Assert.True(done.WaitOne(10000))
        Assert.Contains("NoSuchColumn", failure)
        Assert.Equal(failure, background.LastError)
    End Sub

    <Fact>
    Public Sub BadStatementsRaiseZalleviaDataExceptions()
        Dim data = Action("DataActionErrors")
        ' Error 208 is SQL Server's invalid-object-name error; the wrapper exposes the number and
        ' keeps the SqlException as InnerException.
        Dim missing = Assert.Throws(Of ZalleviaDataException)(Function() data.GetDataTable("SELECT * FROM NoSuchTable"))
        Assert.Equal(208, missing.ErrorNumber)
        Assert.Equal(208, DirectCast(missing.InnerException, SqlException).Number)

        ' Same server and database as the fixture, but with a wrong password.
        Dim wrong As New UserCredentials("127.0.0.1," & Server.Port, "ZalleviaUsers", "DataActionErrors", False, 1, StandInFixture.Login, "wrong", Nothing, False, 1, False)
        ' 18456 is SQL Server's login-failed error; it surfaces as ZalleviaDataLoginException
        ' whether the first call is a query or the start of a transaction.
        Assert.Equal(18456, Assert.Throws(Of ZalleviaDataLoginException)(Function() New DataAction(wrong).ExecuteScalar("SELECT 1")).ErrorNumber)
        Assert.Equal(18456, Assert.Throws(Of ZalleviaDataLoginException)(Function() New DataAction(wrong).BeginTransaction()).ErrorNumber)
    End Sub
End Class
