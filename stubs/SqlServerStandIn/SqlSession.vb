' A stand-in for SQL Server for tests and tries on this machine: one client session, which runs
' each statement on SQLite (Mono.Data.Sqlite). One database file per SQL Server database name;
' the session's current database is SQLite's main, the others are attached under their names.
' Everything it answers is computed from the stored data.

''' <summary>An error with SQL Server's number, which the client gets as SqlException.</summary>
Friend Class StandInError
    Inherits Exception
    Public ReadOnly Number As Integer
    Public ReadOnly Severity As Byte

    Public Sub New(number As Integer, message As String, Optional severity As Byte = 16)
        MyBase.New(message)
        Me.Number = number
        Me.Severity = severity
    End Sub
End Class

''' <summary>What one statement gave: rows, a count, or a change of database or transaction.</summary>
Friend Class Outcome
    Public Names As List(Of String)
    Public Types As List(Of String)
    Public Rows As List(Of Object())
    Public Count As Long = -1
    Public Command As Integer
    Public NoCount As Boolean
    Public Env As Integer
    Public EnvValue As String
End Class

Friend Class Arg
    Public Name As String
    Public Value As Object
    Public Output As Boolean
End Class

Friend Class SqlSession
    Implements IDisposable

    Private Shared ReadOnly Creating As New Object
    Private Shared ReadOnly SqliteWords As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {
        "INSERT", "UPDATE", "DELETE", "WITH", "PRAGMA", "VALUES", "REPLACE", "EXPLAIN", "VACUUM", "ANALYZE",
        "REINDEX", "ATTACH", "DETACH", "SAVEPOINT", "RELEASE", "END", "TRUNCATE"}

    Private ReadOnly DataDir As String
    Private ReadOnly SchemaDir As String
    Private Conn As SqliteConnection
    Private ReadOnly Attached As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
    Private ReadOnly Savepoints As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
    Private Returning As Boolean
    Private Running As SqliteCommand
    Public Database As String
    Public TranCount As Integer
    Public NoCount As Boolean
    Public FmtOnly As Boolean
    Public ReturnStatus As Integer

    Public Sub New(dataDir As String, schemaDir As String)
        Me.DataDir = dataDir
        Me.SchemaDir = schemaDir
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If Conn IsNot Nothing Then Conn.Dispose()
        Conn = Nothing
    End Sub

    ''' <summary>True when the logins table of master holds this name and password.</summary>
    Public Shared Function LoginOk(dataDir As String, schemaDir As String, user As String, password As String) As Boolean
        Using s As New SqlSession(dataDir, schemaDir)
            s.Open("master", False)
            Try
                Using cmd As New SqliteCommand("SELECT password FROM logins WHERE name = @name COLLATE NOCASE", s.Conn)
                    cmd.Parameters.AddWithValue("@name", user)
                    Dim stored = cmd.ExecuteScalar()
                    Return stored IsNot Nothing AndAlso Not IsDBNull(stored) AndAlso CStr(stored) = password
                End Using
            Catch ex As SqliteException
                Return False
            End Try
        End Using
    End Function

    ''' <summary>Makes a database the current one (SQLite's main) and attaches the others.</summary>
    Public Sub Open(db As String, Optional attachAll As Boolean = True)
        If TranCount > 0 Then Throw New StandInError(226, "USE statement not allowed within a transaction.")
        Connect(EnsureDatabase(db))
        If Not attachAll Then Return
        ' all now, since SQLite attaches no database inside a transaction; a schema file that
        ' fails here gives its error when its database is used
        If Directory.Exists(SchemaDir) Then
            For Each f In Directory.GetFiles(SchemaDir, "*.sql")
                Try
                    EnsureDatabase(IO.Path.GetFileNameWithoutExtension(f))
                Catch ex As StandInError
                End Try
            Next
        End If
        For Each f In Directory.GetFiles(DataDir, "*.db")
            Dim name = IO.Path.GetFileNameWithoutExtension(f)
            If Not name.Equals(Database, StringComparison.OrdinalIgnoreCase) Then SchemaOf(name)
        Next
    End Sub

    Private Sub Connect(path As String)
        Dispose()
        Attached.Clear()
        Database = IO.Path.GetFileNameWithoutExtension(path)
        Conn = New SqliteConnection("Data Source=" & path & ";Version=3;Pooling=False;Default Timeout=10;Journal Mode=WAL")
        Conn.Open()
        Exec("PRAGMA foreign_keys = ON")
    End Sub

    ''' <summary>The file of a database; a new one is created and its schema file run.</summary>
    Private Function EnsureDatabase(name As String) As String
        If name = "" OrElse name.IndexOfAny(IO.Path.GetInvalidFileNameChars()) >= 0 Then
            Throw New StandInError(911, "Database '" & name & "' does not exist. Make sure that the name is entered correctly.")
        End If
        SyncLock Creating
            Dim path = FindFile(DataDir, name & ".db")
            If path IsNot Nothing Then Return path
            ' Any valid name that has no file yet gets a new, empty database, which is set up from
            ' its schema file when one exists. SQL Server answers USE of an unknown database with
            ' error 911.
            path = IO.Path.Combine(DataDir, name & ".db")
            Dim schema = FindFile(SchemaDir, name & ".sql")
            Try
                Using s As New SqlSession(DataDir, SchemaDir)
                    s.Connect(path)
                    If schema IsNot Nothing Then
                        For Each b In TSql.Batches(File.ReadAllText(schema))
                            s.Batch(b, NewVariables(), New List(Of Outcome))
                        Next
                    End If
                End Using
            Catch
                For Each f In {path, path & "-wal", path & "-shm"}
                    If File.Exists(f) Then File.Delete(f)
                Next
                Throw
            End Try
            Return path
        End SyncLock
    End Function

    Private Shared Function FindFile(dir As String, name As String) As String
        If Not Directory.Exists(dir) Then Return Nothing
        Return Directory.GetFiles(dir).FirstOrDefault(Function(f) IO.Path.GetFileName(f).Equals(name, StringComparison.OrdinalIgnoreCase))
    End Function

    ''' <summary>SQLite's schema for a database name: "" for the current one, else its attached name.</summary>
    Public Function SchemaOf(db As String) As String
        If db.Equals(Database, StringComparison.OrdinalIgnoreCase) Then Return ""
        If Not Attached.Contains(db) Then
            Dim path = EnsureDatabase(db)
            db = IO.Path.GetFileNameWithoutExtension(path)
            Using cmd As New SqliteCommand("ATTACH DATABASE @path AS " & TSql.Quote(db), Conn)
                cmd.Parameters.AddWithValue("@path", path)
                Run(cmd)
            End Using
            Attached.Add(db)
        End If
        Return TSql.Quote(db)
    End Function

    Public Shared Function NewVariables() As Dictionary(Of String, Object)
        Return New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
    End Function

    Private Sub Exec(sql As String)
        Using cmd As New SqliteCommand(sql, Conn)
            Run(cmd)
        End Using
    End Sub

    Private Shared Sub Run(cmd As SqliteCommand)
        Try
            cmd.ExecuteNonQuery()
        Catch ex As SqliteException
            Throw Translate(ex)
        End Try
    End Sub

    ' ---- batches and statements ----

    Public Sub Batch(text As String, vars As Dictionary(Of String, Object), outs As List(Of Outcome))
        Returning = False
        Dim all = TSql.Statements(TSql.Tokens(text))
        For i = 0 To all.Count - 1
            If Returning Then Exit For
            ' An error in any statement throws out of this loop, so no later statement of the
            ' batch runs. SQL Server ends only the failing statement for many errors, such as 2627
            ' or 547, and goes on with the rest of the batch.
            Statement(all(i), vars, outs, i = 0)
        Next
    End Sub

    Private Sub Statement(t As List(Of String), vars As Dictionary(Of String, Object), outs As List(Of Outcome), first As Boolean)
        Dim w = t(0).ToUpperInvariant()
        Dim w1 = If(t.Count > 1, t(1).ToUpperInvariant(), "")
        Select Case w
            Case "USE"
                Open(TSql.Unquote(t(1)))
                outs.Add(New Outcome With {.Env = 1, .EnvValue = Database})
            Case "BEGIN"
                If w1 = "" OrElse w1 = "TRAN" OrElse w1 = "TRANSACTION" Then
                    BeginTran(outs)
                ElseIf t(t.Count - 1).ToUpperInvariant() = "END" Then
                    For Each s In TSql.Statements(t.GetRange(1, t.Count - 2))
                        If Not Returning Then Statement(s, vars, outs, False)
                    Next
                Else
                    Sql(t, vars, outs)
                End If
            Case "COMMIT"
                CommitTran(outs)
            Case "ROLLBACK"
                RollbackTran(If(t.Count > 2, TSql.Unquote(t(2)), ""), outs)
            Case "SAVE"
                SaveTran(TSql.Unquote(t(t.Count - 1)))
            Case "SET"
                ' Only variable assignment, NOCOUNT and FMTONLY are acted on here. Any other SET
                ' option, such as XACT_ABORT or ANSI_NULLS, is accepted and silently ignored,
                ' while SQL Server applies it to the session.
                If w1.StartsWith("@") AndAlso t.Count > 3 AndAlso t(2) = "=" Then
                    vars(t(1)) = Eval(t.GetRange(3, t.Count - 3), vars)
                ElseIf w1 = "NOCOUNT" Then
                    NoCount = t(t.Count - 1).ToUpperInvariant() = "ON"
                ElseIf w1 = "FMTONLY" Then
                    FmtOnly = t(t.Count - 1).ToUpperInvariant() = "ON"
                End If
            Case "DECLARE"
                For Each d In SplitCommas(t, 1, t.Count)
                    Dim eq = d.IndexOf("=")
                    ' Only the variable's name and its initial value are kept, and the declared
                    ' type is dropped, so the value is never converted to that type as SQL Server
                    ' would convert it. A name declared a second time is simply overwritten, where
                    ' SQL Server reports error 134.
                    vars(d(0)) = If(eq > 0, Eval(d.GetRange(eq + 1, d.Count - eq - 1), vars), DBNull.Value)
                Next
            ' PRINT does nothing here. SQL Server sends the printed text to the client as an
            ' informational message.
            Case "PRINT"
            Case "RETURN"
                ReturnStatus = If(t.Count > 1, CInt(Eval(t.GetRange(1, t.Count - 1), vars)), 0)
                Returning = True
            Case "EXEC", "EXECUTE"
                Execute(t.GetRange(1, t.Count - 1), vars, outs)
            Case "CREATE", "ALTER"
                Dim k = If(w1 = "OR", 3, 1)
                Dim kind = If(t.Count > k, t(k).ToUpperInvariant(), "")
                If kind = "PROC" OrElse kind = "PROCEDURE" Then
                    ' A CREATE or ALTER PROCEDURE is stored wherever it stands in the batch. SQL
                    ' Server requires it to be the first statement of its batch and gives error
                    ' 111 otherwise.
                    StoreProcedure(t, k + 1)
                ElseIf kind = "VIEW" Then
                    CreateView(t, k + 1, vars, outs)
                Else
                    Sql(t, vars, outs)
                End If
            Case "DROP"
                If w1 = "PROC" OrElse w1 = "PROCEDURE" Then
                    Dim parts As New List(Of String)
                    TSql.NameParts(t, 2, parts)
                    ' Dropping a procedure that is not stored deletes no row and raises no error.
                    ' SQL Server reports error 3701 when the procedure does not exist.
                    Using cmd As New SqliteCommand("DELETE FROM " & ProcedureTable(parts) & " WHERE name = @name", Conn)
                        cmd.Parameters.AddWithValue("@name", TSql.Unquote(parts(parts.Count - 1)))
                        Run(cmd)
                    End Using
                Else
                    Sql(t, vars, outs)
                End If
            Case "SELECT"
                If w1.StartsWith("@") AndAlso Not w1.StartsWith("@@") AndAlso t.Count > 2 AndAlso t(2) = "=" Then SelectInto(t, vars) Else Sql(t, vars, outs)
            Case Else
                If first AndAlso TSql.IsName(t(0)) AndAlso Not SqliteWords.Contains(w) Then Execute(t, vars, outs) Else Sql(t, vars, outs)
        End Select
    End Sub

    ''' <summary>Runs one statement on SQLite and keeps its rows or its count.</summary>
    Private Function Sql(t As List(Of String), vars As Dictionary(Of String, Object), outs As List(Of Outcome)) As Outcome
        t = WithViews(t)
        Dim text = TSql.Rewrite(t, AddressOf SchemaOf)
        Dim result As Outcome = Nothing
        Try
            Using cmd = Command(text, t, vars)
                Running = cmd
                Using r = cmd.ExecuteReader()
                    Do
                        If r.FieldCount > 0 Then
                            result = New Outcome With {.Names = New List(Of String), .Types = New List(Of String), .Rows = New List(Of Object()), .Command = &HC1, .NoCount = NoCount}
                            For i = 0 To r.FieldCount - 1
                                result.Names.Add(r.GetName(i))
                                result.Types.Add(r.GetDataTypeName(i))
                            Next
                            Do While r.Read()
                                ' Under FMTONLY the statement is still run in full, so an INSERT,
                                ' UPDATE or DELETE still changes data, and only the rows are
                                ' dropped. SQL Server with FMTONLY ON returns only metadata and
                                ' does not run the statement.
                                If FmtOnly Then Continue Do
                                Dim row(r.FieldCount - 1) As Object
                                For i = 0 To row.Length - 1
                                    row(i) = Value(r, i)
                                Next
                                result.Rows.Add(row)
                            Loop
                            result.Count = result.Rows.Count
                            outs.Add(result)
                        End If
                    Loop While r.NextResult()
                    If result Is Nothing Then
                        Dim cmdCode = Array.IndexOf({"INSERT", "", "DELETE", "UPDATE"}, t(0).ToUpperInvariant())
                        If t(0).ToUpperInvariant() = "TRUNCATE" Then cmdCode = 2
                        If cmdCode >= 0 Then
                            result = New Outcome With {.Count = Math.Max(0, r.RecordsAffected), .Command = &HC3 + cmdCode, .NoCount = NoCount}
                            outs.Add(result)
                        End If
                    End If
                End Using
            End Using
        Catch ex As SqliteException
            Throw Translate(ex)
        Finally
            Running = Nothing
        End Try
        Return result
    End Function

    ''' <summary>Stops the running statement (the client sent an attention); called from another thread.</summary>
    Public Sub Interrupt()
        Dim cmd = Running
        Try
            If cmd IsNot Nothing Then cmd.Cancel()
        Catch ex As Exception
        End Try
    End Sub

    Private Shared Function Value(r As SqliteDataReader, i As Integer) As Object
        Try
            Return r.GetValue(i)
        Catch ex As Exception When TypeOf ex Is FormatException OrElse TypeOf ex Is InvalidCastException
            ' A stored value that SQLite's reader cannot convert comes back as NULL. SQL Server
            ' would return the stored value or raise a conversion error.
            Return DBNull.Value
        End Try
    End Function

    Private Function Command(text As String, t As List(Of String), vars As Dictionary(Of String, Object)) As SqliteCommand
        Dim cmd As New SqliteCommand(text, Conn)
        For Each name In t.Where(Function(x) x.StartsWith("@") AndAlso Not x.StartsWith("@@")).Distinct(StringComparer.OrdinalIgnoreCase)
            If Not vars.ContainsKey(name) Then
                cmd.Dispose()
                Throw New StandInError(137, "Must declare the scalar variable """ & name & """.", 15)
            End If
            cmd.Parameters.AddWithValue(name, ToSqlite(vars(name)))
        Next
        Return cmd
    End Function

    ''' <summary>A .NET value as SQLite stores it: texts for dates and GUIDs, 1/0 for bits.</summary>
    Private Shared Function ToSqlite(v As Object) As Object
        If v Is Nothing OrElse IsDBNull(v) Then Return DBNull.Value
        If TypeOf v Is Boolean Then Return If(CBool(v), 1L, 0L)
        If TypeOf v Is Date Then Return CDate(v).ToString("yyyy-MM-dd HH:mm:ss.fff", Globalization.CultureInfo.InvariantCulture)
        If TypeOf v Is DateTimeOffset Then Return CType(v, DateTimeOffset).DateTime.ToString("yyyy-MM-dd HH:mm:ss.fff", Globalization.CultureInfo.InvariantCulture)
        If TypeOf v Is Guid Then Return v.ToString().ToUpperInvariant()
        ' Decimals are stored as doubles, so they can lose digits, unlike SQL Server's exact
        ' decimal type.
        If TypeOf v Is Decimal Then Return CDbl(v)
        If TypeOf v Is Single Then Return CDbl(v)
        If TypeOf v Is Byte OrElse TypeOf v Is Short OrElse TypeOf v Is Integer Then Return CLng(v)
        If TypeOf v Is TimeSpan Then Return v.ToString()
        Return v
    End Function

    ''' <summary>The value of an expression, computed by SQLite.</summary>
    Private Function Eval(expr As List(Of String), vars As Dictionary(Of String, Object)) As Object
        Dim t As New List(Of String) From {"SELECT"}
        t.AddRange(expr)
        Dim outs As New List(Of Outcome)
        Dim r = Sql(t, vars, outs)
        Return If(r IsNot Nothing AndAlso r.Rows.Count > 0, r.Rows(0)(0), DBNull.Value)
    End Function

    ''' <summary>SELECT @a = x, @b = y FROM ...: the variables get the last row's values.</summary>
    Private Sub SelectInto(t As List(Of String), vars As Dictionary(Of String, Object))
        Dim stops = {"FROM", "WHERE", "GROUP", "ORDER", "HAVING", "UNION"}
        Dim depth = 0
        Dim e = 1
        Do While e < t.Count
            If t(e) = "(" Then depth += 1
            If t(e) = ")" Then depth -= 1
            If depth = 0 AndAlso stops.Contains(t(e).ToUpperInvariant()) Then Exit Do
            e += 1
        Loop
        Dim names As New List(Of String)
        Dim q As New List(Of String) From {"SELECT"}
        For Each item In SplitCommas(t, 1, e)
            If q.Count > 1 Then q.Add(",")
            names.Add(item(0))
            q.AddRange(item.Skip(2))
        Next
        q.AddRange(t.Skip(e))
        Dim r = Sql(q, vars, New List(Of Outcome))
        If r Is Nothing OrElse r.Rows.Count = 0 Then Return
        For i = 0 To names.Count - 1
            vars(names(i)) = r.Rows(r.Rows.Count - 1)(i)
        Next
    End Sub

    Private Shared Function SplitCommas(t As List(Of String), start As Integer, [end] As Integer) As List(Of List(Of String))
        Dim all As New List(Of List(Of String))
        Dim cur As New List(Of String)
        Dim depth = 0
        For i = start To [end] - 1
            If t(i) = "(" Then depth += 1
            If t(i) = ")" Then depth -= 1
            If t(i) = "," AndAlso depth = 0 Then
                all.Add(cur)
                cur = New List(Of String)
            Else
                cur.Add(t(i))
            End If
        Next
        If cur.Count > 0 Then all.Add(cur)
        Return all
    End Function

    ' ---- transactions ----

    Public Sub BeginTran(outs As List(Of Outcome))
        If TranCount = 0 Then
            Exec("BEGIN")
            outs.Add(New Outcome With {.Env = 8})
        End If
        TranCount += 1
    End Sub

    Public Sub CommitTran(outs As List(Of Outcome))
        If TranCount = 0 Then Throw New StandInError(3902, "The COMMIT TRANSACTION request has no corresponding BEGIN TRANSACTION.")
        TranCount -= 1
        If TranCount = 0 Then
            Exec("COMMIT")
            Savepoints.Clear()
            outs.Add(New Outcome With {.Env = 9})
        End If
    End Sub

    ''' <summary>Rolls back to a savepoint of that name, or else the whole transaction.</summary>
    Public Sub RollbackTran(savepoint As String, outs As List(Of Outcome))
        If TranCount = 0 Then Throw New StandInError(3903, "The ROLLBACK TRANSACTION request has no corresponding BEGIN TRANSACTION.")
        If Savepoints.Contains(savepoint) Then
            Exec("ROLLBACK TO " & TSql.Quote(savepoint))
            Return
        End If
        ' A savepoint name that was never saved rolls back the whole transaction here. SQL Server
        ' rejects a name that is neither a savepoint nor the transaction's own name with error
        ' 6401.
        Exec("ROLLBACK")
        TranCount = 0
        Savepoints.Clear()
        outs.Add(New Outcome With {.Env = 10})
    End Sub

    Public Sub SaveTran(name As String)
        If TranCount = 0 Then Throw New StandInError(628, "Cannot issue SAVE TRANSACTION when there is no active transaction.")
        Exec("SAVEPOINT " & TSql.Quote(name))
        Savepoints.Add(name)
    End Sub

    ''' <summary>What a pooled connection's reset asks: no open transaction, the login's database.</summary>
    Public Sub Reset(loginDb As String)
        If TranCount > 0 Then RollbackTran("", New List(Of Outcome))
        NoCount = False
        FmtOnly = False
        If Not Database.Equals(loginDb, StringComparison.OrdinalIgnoreCase) Then Open(loginDb)
    End Sub

    ' ---- stored procedures ----

    Private Function ProcedureTable(parts As List(Of String), Optional name As String = "sys_procedures") As String
        Dim schema = If(parts.Count >= 3, SchemaOf(TSql.Unquote(parts(0))), "")
        Dim table = If(schema = "", "", schema & ".") & name
        Exec("CREATE TABLE IF NOT EXISTS " & table & " (name nvarchar(128) PRIMARY KEY COLLATE NOCASE, params ntext, body ntext)")
        Return table
    End Function

    ''' <summary>CREATE PROCEDURE name @a type, @b type OUTPUT AS body: kept in sys_procedures.</summary>
    Private Sub StoreProcedure(t As List(Of String), at As Integer)
        Dim parts As New List(Of String)
        Dim i = TSql.NameParts(t, at, parts)
        Dim depth = 0
        Dim s = i
        Do While i < t.Count AndAlso Not (depth = 0 AndAlso t(i).ToUpperInvariant() = "AS")
            If t(i) = "(" Then depth += 1
            If t(i) = ")" Then depth -= 1
            i += 1
        Loop
        Dim params = t.GetRange(s, i - s)
        If params.Count > 1 AndAlso params(0) = "(" AndAlso TSql.SkipGroup(params, 0) = params.Count Then params = params.GetRange(1, params.Count - 2)
        Dim body = t.Skip(i + 1).ToList()
        Using cmd As New SqliteCommand("INSERT OR REPLACE INTO " & ProcedureTable(parts) & " (name, params, body) VALUES (@name, @params, @body)", Conn)
            cmd.Parameters.AddWithValue("@name", TSql.Unquote(parts(parts.Count - 1)))
            cmd.Parameters.AddWithValue("@params", TSql.Join(params))
            cmd.Parameters.AddWithValue("@body", TSql.Join(body))
            Run(cmd)
        End Using
    End Sub

    ' ---- views that read another database ----

    ''' <summary>CREATE VIEW; one that reads another database, which SQLite cannot keep, goes to sys_views.</summary>
    Private Sub CreateView(t As List(Of String), at As Integer, vars As Dictionary(Of String, Object), outs As List(Of Outcome))
        Try
            Sql(t, vars, outs)
        Catch ex As StandInError When ex.Message.Contains("cannot reference objects in database")
            Dim parts As New List(Of String)
            Dim i = TSql.NameParts(t, at, parts)
            Do While t(i).ToUpperInvariant() <> "AS"
                i += 1
            Loop
            Using cmd As New SqliteCommand("INSERT INTO " & ProcedureTable(parts, "sys_views") & " (name, body) VALUES (@name, @body)", Conn)
                cmd.Parameters.AddWithValue("@name", TSql.Unquote(parts(parts.Count - 1)))
                cmd.Parameters.AddWithValue("@body", TSql.Join(t.Skip(i + 1)))
                Run(cmd)
            End Using
        End Try
    End Sub

    ''' <summary>The statement with each view of sys_views after FROM or JOIN put in as its query.</summary>
    Private Function WithViews(t As List(Of String)) As List(Of String)
        Dim o As New List(Of String)
        Dim i = 0
        Do While i < t.Count
            If i > 0 AndAlso {"FROM", "JOIN"}.Contains(t(i - 1).ToUpperInvariant()) AndAlso TSql.IsName(t(i)) Then
                Dim parts As New List(Of String)
                Dim [end] = TSql.NameParts(t, i, parts)
                Dim schema = If(parts.Count >= 3, SchemaOf(TSql.Unquote(parts(0))), "")
                Using cmd As New SqliteCommand("SELECT body FROM " & If(schema = "", "main", schema) & ".sys_views WHERE name = @name", Conn)
                    cmd.Parameters.AddWithValue("@name", TSql.Unquote(parts(parts.Count - 1)))
                    Dim body As Object = Nothing
                    Try
                        body = cmd.ExecuteScalar()
                    Catch ex As SqliteException
                        ' no sys_views in that database
                    End Try
                    If TypeOf body Is String Then
                        o.Add("(")
                        o.AddRange(WithViews(TSql.Tokens(CStr(body))))
                        o.Add(")")
                        i = [end]
                        Continue Do
                    End If
                End Using
            End If
            o.Add(t(i))
            i += 1
        Loop
        Return o
    End Function

    ''' <summary>Runs a procedure (or sp_executesql) with its arguments; gives back its variables.</summary>
    Public Function CallProcedure(name As String, args As List(Of Arg), outs As List(Of Outcome)) As Dictionary(Of String, Object)
        Dim parts As New List(Of String)
        TSql.NameParts(TSql.Tokens(name), 0, parts)
        Dim plain = TSql.Unquote(parts(parts.Count - 1))
        Dim vars = NewVariables()
        Dim body As String
        If plain.Equals("sp_executesql", StringComparison.OrdinalIgnoreCase) Then
            body = CStr(args(0).Value)
            If args.Count > 1 Then BindParameters(TSql.Tokens(CStr(args(1).Value)), args.Skip(2).ToList(), vars, plain)
        Else
            Dim found As Object()
            Try
                Using cmd As New SqliteCommand("SELECT params, body FROM " & ProcedureTable(parts) & " WHERE name = @name", Conn)
                    cmd.Parameters.AddWithValue("@name", plain)
                    Using r = cmd.ExecuteReader()
                        If Not r.Read() Then Throw New StandInError(2812, "Could not find stored procedure '" & plain & "'.")
                        found = {r.GetValue(0), r.GetValue(1)}
                    End Using
                End Using
            Catch ex As SqliteException
                Throw Translate(ex)
            End Try
            BindParameters(TSql.Tokens(CStr(found(0))), args, vars, plain)
            body = CStr(found(1))
        End If
        Dim t = TSql.Tokens(body)
        ReturnStatus = 0
        Returning = False
        Dim noCountBefore = NoCount
        Dim all = TSql.Statements(t)
        For i = 0 To all.Count - 1
            If Returning Then Exit For
            Statement(all(i), vars, outs, i = 0 AndAlso plain.Equals("sp_executesql", StringComparison.OrdinalIgnoreCase))
        Next
        Returning = False
        NoCount = noCountBefore
        Return vars
    End Function

    ''' <summary>Declared parameters (@a int = 1 OUTPUT, ...) get the arguments by name or place.</summary>
    Private Sub BindParameters(decl As List(Of String), args As List(Of Arg), vars As Dictionary(Of String, Object), proc As String)
        Dim place = 0
        For Each p In SplitCommas(decl, 0, decl.Count)
            If p.Count = 0 Then Continue For
            Dim name = p(0)
            Dim arg = args.FirstOrDefault(Function(a) name.Equals(a.Name, StringComparison.OrdinalIgnoreCase))
            If arg Is Nothing AndAlso place < args.Count AndAlso String.IsNullOrEmpty(args(place).Name) Then arg = args(place)
            place += 1
            Dim eq = p.IndexOf("=")
            If arg IsNot Nothing Then
                vars(name) = arg.Value
            ElseIf eq > 0 Then
                Dim d = p.GetRange(eq + 1, p.Count - eq - 1).Where(Function(x) Not {"OUT", "OUTPUT", "READONLY"}.Contains(x.ToUpperInvariant())).ToList()
                vars(name) = Eval(d, vars)
            ElseIf proc.Equals("sp_executesql", StringComparison.OrdinalIgnoreCase) Then
                vars(name) = DBNull.Value
            Else
                Throw New StandInError(201, "Procedure or function '" & proc & "' expects parameter '" & name & "', which was not supplied.")
            End If
        Next
    End Sub

    ''' <summary>EXEC [@rc =] name args, or a procedure name first in a batch.</summary>
    Private Sub Execute(t As List(Of String), vars As Dictionary(Of String, Object), outs As List(Of Outcome))
        Dim rc As String = Nothing
        If t.Count > 2 AndAlso t(0).StartsWith("@") AndAlso t(1) = "=" Then
            rc = t(0)
            t = t.GetRange(2, t.Count - 2)
        End If
        Dim parts As New List(Of String)
        Dim i = TSql.NameParts(t, 0, parts)
        Dim args As New List(Of Arg)
        Dim back As New Dictionary(Of String, String)
        For Each a In SplitCommas(t, i, t.Count)
            Dim arg As New Arg
            If a.Count > 2 AndAlso a(0).StartsWith("@") AndAlso a(1) = "=" Then
                arg.Name = a(0)
                a = a.GetRange(2, a.Count - 2)
            End If
            If a.Count > 1 AndAlso {"OUT", "OUTPUT"}.Contains(a(a.Count - 1).ToUpperInvariant()) Then
                a = a.GetRange(0, a.Count - 1)
                If arg.Name IsNot Nothing AndAlso a.Count = 1 Then back(arg.Name) = a(0)
            End If
            ' an argument is one value: a literal, a variable or a name, a sign before a number
            If a.Count = 0 OrElse a.Count > 2 OrElse (a.Count = 2 AndAlso a(0) <> "-" AndAlso a(0) <> "+") OrElse
               Not (TSql.IsName(a(a.Count - 1)) OrElse "'@X0123456789.".Contains(a(a.Count - 1)(0))) Then
                Throw New StandInError(102, "Incorrect syntax near '" & If(a.Count > 0, a(0), ",") & "'.", 15)
            End If
            arg.Value = Eval(a, vars)
            args.Add(arg)
        Next
        Dim saved = ReturnStatus
        Dim result = CallProcedure(TSql.Join(t.GetRange(0, i)), args, outs)
        For Each kv In back
            vars(kv.Value) = result(kv.Key)
        Next
        If rc IsNot Nothing Then vars(rc) = ReturnStatus
        ReturnStatus = saved
    End Sub

    ' ---- errors ----

    ''' <summary>SQLite's error as SQL Server's number and words.</summary>
    Public Shared Function Translate(ex As SqliteException) As StandInError
        Dim lines = ex.Message.Replace(vbCr, "").Split(ChrW(10))
        Dim msg = lines(lines.Length - 1).Trim()
        Dim after = Function(prefix As String) msg.Substring(msg.IndexOf(prefix) + prefix.Length).Trim()
        If msg.Contains("no such table:") Then Return New StandInError(208, "Invalid object name '" & after("no such table:") & "'.")
        If msg.Contains("no such column:") Then Return New StandInError(207, "Invalid column name '" & after("no such column:") & "'.")
        If msg.Contains("ambiguous column name:") Then Return New StandInError(209, "Ambiguous column name '" & after("ambiguous column name:") & "'.")
        If msg.Contains("no such function:") Then Return New StandInError(195, "'" & after("no such function:") & "' is not a recognized built-in function name.", 15)
        If msg.Contains("syntax error") OrElse msg.Contains("incomplete input") Then
            Dim near = If(msg.StartsWith("near """), msg.Substring(6, Math.Max(0, msg.IndexOf(""":") - 6)), "the end of the batch")
            Return New StandInError(102, "Incorrect syntax near '" & near & "'.", 15)
        End If
        If msg.Contains("already exists") Then Return New StandInError(2714, "There is already an object named '" & msg.Split(" "c)(1) & "' in the database.")
        If msg.Contains("UNIQUE constraint failed") Then Return New StandInError(2627, "Violation of PRIMARY KEY or UNIQUE KEY constraint. Cannot insert duplicate key (" & after("failed:") & ").", 14)
        If msg.Contains("NOT NULL constraint failed") Then Return New StandInError(515, "Cannot insert the value NULL into column '" & after("failed:") & "'; column does not allow nulls.")
        If msg.Contains("FOREIGN KEY constraint failed") Then Return New StandInError(547, "The statement conflicted with a FOREIGN KEY constraint.")
        If msg.Contains("database is locked") Then Return New StandInError(1222, "Lock request time out period exceeded.")
        Return New StandInError(50000, msg)
    End Function

End Class
