' A stand-in for SQL Server for tests and tries on this machine: this module holds the few
' rewrites that turn plain T-SQL into SQLite. Tokens are strings: 'text' is a literal, "x" a
' name ([x] becomes "x"), @x a variable, words and numbers as written, other signs alone.
Friend Module TSql

    Private ReadOnly StatementWords As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {
        "SELECT", "INSERT", "UPDATE", "DELETE", "CREATE", "DROP", "ALTER", "DECLARE", "SET", "EXEC",
        "EXECUTE", "USE", "PRINT", "RETURN", "BEGIN", "COMMIT", "ROLLBACK", "SAVE", "TRUNCATE", "IF", "WHILE"}
    Private ReadOnly JoiningWords As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {
        "ON", "AFTER", "BEFORE", "FOR", "OF", "INSTEAD", ",", "(", "UNION", "ALL", "EXCEPT", "INTERSECT",
        "AS", "EXISTS", "IN", "THEN", "ELSE", "WHEN", "=", "NOT"}
    Private ReadOnly TextTypes As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {
        "char", "varchar", "nchar", "nvarchar", "text", "ntext", "sysname"}
    Private ReadOnly Hints As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {
        "NOLOCK", "ROWLOCK", "UPDLOCK", "HOLDLOCK", "READPAST", "READUNCOMMITTED", "TABLOCK", "TABLOCKX", "PAGLOCK", "XLOCK", "NOWAIT"}
    Private Const SqlNow As String = "strftime('%Y-%m-%d %H:%M:%f','now','localtime')"
    Private Const NewGuid As String = "(hex(randomblob(4))||'-'||hex(randomblob(2))||'-'||hex(randomblob(2))||'-'||hex(randomblob(2))||'-'||hex(randomblob(6)))"

    Public Function Tokens(sql As String) As List(Of String)
        Dim t As New List(Of String)
        Dim i = 0
        Do While i < sql.Length
            Dim c = sql(i)
            Dim n = If(i + 1 < sql.Length, sql(i + 1), ChrW(0))
            If Char.IsWhiteSpace(c) Then
                i += 1
            ElseIf c = "-"c AndAlso n = "-"c Then
                Do While i < sql.Length AndAlso sql(i) <> vbLf : i += 1 : Loop
            ElseIf c = "/"c AndAlso n = "*"c Then
                Dim e = sql.IndexOf("*/", i + 2)
                i = If(e < 0, sql.Length, e + 2)
            ElseIf c = "'"c OrElse ((c = "N"c OrElse c = "n"c) AndAlso n = "'"c) Then
                If c <> "'"c Then i += 1
                Dim s = i
                i += 1
                Do While i < sql.Length
                    If sql(i) = "'"c Then
                        If i + 1 < sql.Length AndAlso sql(i + 1) = "'"c Then i += 2 Else Exit Do
                    Else
                        i += 1
                    End If
                Loop
                i += 1
                t.Add(sql.Substring(s, Math.Min(i, sql.Length) - s))
            ElseIf c = "["c Then
                Dim e = i + 1
                Dim name As New StringBuilder
                Do While e < sql.Length
                    If sql(e) = "]"c Then
                        If e + 1 < sql.Length AndAlso sql(e + 1) = "]"c Then e += 1 Else Exit Do
                    End If
                    name.Append(sql(e))
                    e += 1
                Loop
                t.Add("""" & name.Replace("""", """""").ToString() & """")
                i = e + 1
            ElseIf c = """"c Then
                Dim e = sql.IndexOf(""""c, i + 1)
                If e < 0 Then e = sql.Length - 1
                t.Add(sql.Substring(i, e - i + 1))
                i = e + 1
            ElseIf (c = "X"c OrElse c = "x"c) AndAlso n = "'"c Then
                Dim e = sql.IndexOf("'"c, i + 2)
                If e < 0 Then e = sql.Length - 1
                t.Add("X" & sql.Substring(i + 1, e - i))
                i = e + 1
            ElseIf c = "0"c AndAlso (n = "x"c OrElse n = "X"c) Then
                Dim s = i + 2
                i = s
                Do While i < sql.Length AndAlso Uri.IsHexDigit(sql(i)) : i += 1 : Loop
                t.Add("X'" & sql.Substring(s, i - s) & "'")
            ElseIf Char.IsDigit(c) OrElse (c = "."c AndAlso Char.IsDigit(n)) Then
                Dim s = i
                Do While i < sql.Length AndAlso (Char.IsDigit(sql(i)) OrElse sql(i) = "."c)
                    i += 1
                    If i < sql.Length AndAlso (sql(i) = "e"c OrElse sql(i) = "E"c) Then
                        i += 1
                        If i < sql.Length AndAlso (sql(i) = "+"c OrElse sql(i) = "-"c) Then i += 1
                    End If
                Loop
                t.Add(sql.Substring(s, i - s))
            ElseIf Char.IsLetter(c) OrElse c = "_"c OrElse c = "@"c OrElse c = "#"c Then
                Dim s = i
                i += 1
                Do While i < sql.Length AndAlso (Char.IsLetterOrDigit(sql(i)) OrElse "_@#$".IndexOf(sql(i)) >= 0) : i += 1 : Loop
                t.Add(sql.Substring(s, i - s))
            ElseIf "<>!|".IndexOf(c) >= 0 AndAlso "=>|".IndexOf(n) >= 0 Then
                t.Add(c & n)
                i += 2
            Else
                t.Add(c)
                i += 1
            End If
        Loop
        Return t
    End Function

    Public Function IsName(tok As String) As Boolean
        Return tok.Length > 0 AndAlso (Char.IsLetter(tok(0)) OrElse tok(0) = "_"c OrElse tok(0) = """"c OrElse tok(0) = "#"c)
    End Function

    ''' <summary>The plain name of a token: "x" and x both give x.</summary>
    Public Function Unquote(tok As String) As String
        If tok.Length > 1 AndAlso tok(0) = """"c Then Return tok.Substring(1, tok.Length - 2).Replace("""""", """")
        If tok.Length > 1 AndAlso tok(0) = "'"c Then Return tok.Substring(1, tok.Length - 2).Replace("''", "'")
        Return tok
    End Function

    Public Function Quote(name As String) As String
        Return """" & name.Replace("""", """""") & """"
    End Function

    Public Function Join(t As IEnumerable(Of String)) As String
        Dim sb As New StringBuilder
        Dim prev = ""
        For Each tok In t
            If sb.Length > 0 AndAlso tok <> "." AndAlso prev <> "." AndAlso tok <> "," AndAlso tok <> ")" AndAlso prev <> "(" Then sb.Append(" "c)
            sb.Append(tok)
            prev = tok
        Next
        Return sb.ToString()
    End Function

    ''' <summary>Batches of a script: the lines that hold only GO separate them.</summary>
    Public Function Batches(script As String) As List(Of String)
        Dim all As New List(Of String)
        Dim cur As New StringBuilder
        For Each line In script.Replace(vbCr, "").Split(ChrW(10))
            If line.Trim().Equals("GO", StringComparison.OrdinalIgnoreCase) Then
                all.Add(cur.ToString())
                cur.Clear()
            Else
                cur.AppendLine(line)
            End If
        Next
        all.Add(cur.ToString())
        Return all.Where(Function(b) b.Trim().Length > 0).ToList()
    End Function

    ''' <summary>
    ''' Statements of a batch, split at ';' and where a statement word starts a new one; a
    ''' BEGIN ... END block stays one statement.
    ''' </summary>
    Public Function Statements(t As List(Of String)) As List(Of List(Of String))
        Dim all As New List(Of List(Of String))
        Dim cur As New List(Of String)
        Dim depth = 0
        For i = 0 To t.Count - 1
            Dim tok = t(i)
            Dim w = tok.ToUpperInvariant()
            If depth = 0 AndAlso Not IsWhole(cur) AndAlso (tok = ";" OrElse StartsNew(cur, tok)) Then
                If cur.Count > 0 Then all.Add(cur)
                cur = New List(Of String)
                If tok = ";" Then Continue For
            End If
            cur.Add(tok)
            Dim block = (w = "BEGIN" AndAlso Not (i + 1 < t.Count AndAlso {"TRAN", "TRANSACTION"}.Contains(t(i + 1).ToUpperInvariant()))) OrElse w = "CASE"
            If tok = "(" OrElse block Then depth += 1
            If tok = ")" OrElse w = "END" Then depth -= 1
        Next
        If cur.Count > 0 Then all.Add(cur)
        Return all
    End Function

    ''' <summary>CREATE PROCEDURE and CREATE TRIGGER take the rest of the batch.</summary>
    Private Function IsWhole(cur As List(Of String)) As Boolean
        If cur.Count < 2 Then Return False
        Dim first = cur(0).ToUpperInvariant()
        If first <> "CREATE" AndAlso first <> "ALTER" Then Return False
        Dim kind = cur(If(cur.Count > 3 AndAlso cur(1).ToUpperInvariant() = "OR", 3, 1)).ToUpperInvariant()
        Return kind = "PROC" OrElse kind = "PROCEDURE" OrElse kind = "TRIGGER" OrElse kind = "FUNCTION"
    End Function

    Private Function StartsNew(cur As List(Of String), tok As String) As Boolean
        If cur.Count = 0 OrElse Not StatementWords.Contains(tok) Then Return False
        Dim w = tok.ToUpperInvariant()
        Dim first = cur(0).ToUpperInvariant()
        Dim prev = cur(cur.Count - 1).ToUpperInvariant()
        If first = "SET" AndAlso (prev = "ON" OrElse prev = "OFF") Then Return True
        If JoiningWords.Contains(prev) Then Return False
        If w = "IF" AndAlso {"TABLE", "VIEW", "INDEX", "TRIGGER", "PROC", "PROCEDURE"}.Contains(prev) Then Return False
        If first = "ALTER" AndAlso (w = "DROP" OrElse w = "ALTER" OrElse w = "SET") Then Return False
        Dim top = TopLevel(cur)
        If w = "SELECT" AndAlso (first = "INSERT" OrElse first = "WITH") AndAlso Not top.Contains("SELECT") AndAlso Not top.Contains("VALUES") Then Return False
        If w = "SET" AndAlso first = "UPDATE" AndAlso Not top.Contains("SET") Then Return False
        If w = "SET" AndAlso (prev = "DELETE" OrElse prev = "UPDATE") Then Return False
        Return True
    End Function

    Private Function TopLevel(t As List(Of String)) As HashSet(Of String)
        Dim words As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        Dim depth = 0
        For Each tok In t
            If tok = "(" Then depth += 1
            If tok = ")" Then depth -= 1
            If depth = 0 Then words.Add(tok)
        Next
        Return words
    End Function

    ''' <summary>Name parts starting at i: a.b.c, a..c; returns the index after them.</summary>
    Public Function NameParts(t As List(Of String), i As Integer, parts As List(Of String)) As Integer
        parts.Add(t(i))
        i += 1
        Do While i + 1 < t.Count AndAlso t(i) = "."
            If t(i + 1) = "." Then
                parts.Add("")
                i += 1
            ElseIf IsName(t(i + 1)) OrElse t(i + 1) = "*" Then
                parts.Add(t(i + 1))
                i += 2
            Else
                Exit Do
            End If
        Loop
        Return i
    End Function

    ''' <summary>
    ''' One statement in SQLite's words. schemaOf gives the SQLite schema of a database name
    ''' ("" for the current one, so that unqualified names resolve there first).
    ''' </summary>
    Public Function Rewrite(t As List(Of String), schemaOf As Func(Of String, String)) As String
        Dim o As New List(Of String)
        Dim first = If(t.Count > 0, t(0).ToUpperInvariant(), "")
        Dim ddl = first = "CREATE" AndAlso t.Count > 1 AndAlso t(1).ToUpperInvariant() = "TABLE"
        Dim tops As New Stack(Of KeyValuePair(Of Integer, String))
        Dim identity As String = Nothing
        Dim inIdentity = False
        Dim depth = 0
        Dim i = 0
        Do While i < t.Count
            Dim tok = t(i)
            Dim w = tok.ToUpperInvariant()
            Dim nxt = If(i + 1 < t.Count, t(i + 1).ToUpperInvariant(), "")
            If IsName(tok) AndAlso nxt = "." Then
                Dim parts As New List(Of String)
                i = NameParts(t, i, parts)
                o.AddRange(QualifiedName(parts, schemaOf))
                Continue Do
            End If
            Select Case w
                Case "("
                    depth += 1
                Case ")"
                    If tops.Count > 0 AndAlso tops.Peek().Key = depth Then o.Add("LIMIT " & tops.Pop().Value)
                    depth -= 1
                Case "ISNULL"
                    If nxt = "(" Then tok = "IFNULL"
                Case "LEN"
                    ' SQL Server's LEN leaves out trailing spaces, but SQLite's length counts
                    ' them, so LEN('ab  ') gives 4 here and 2 in SQL Server.
                    If nxt = "(" Then tok = "length"
                Case "GETDATE", "GETUTCDATE", "NEWID", "SCOPE_IDENTITY"
                    If nxt = "(" AndAlso i + 2 < t.Count AndAlso t(i + 2) = ")" Then
                        ' GETDATE and GETUTCDATE become text from strftime, and NEWID becomes text
                        ' of random hex groups, whereas SQL Server returns datetime and
                        ' uniqueidentifier values.
                        o.Add(If(w = "NEWID", NewGuid, If(w = "SCOPE_IDENTITY", "last_insert_rowid()",
                              "(" & If(w = "GETDATE", SqlNow, SqlNow.Replace(",'localtime'", "")) & ")")))
                        i += 3
                        Continue Do
                    End If
                Case "@@IDENTITY"
                    tok = "last_insert_rowid()"
                Case "@@ROWCOUNT"
                    ' SQLite's changes() counts only the rows changed by INSERT, UPDATE or DELETE.
                    ' After a SELECT it still gives the last write's count, while SQL Server's
                    ' @@ROWCOUNT gives the rows the SELECT returned.
                    tok = "changes()"
                Case "TOP"
                    If i + 1 < t.Count Then
                        Dim n = t(i + 1)
                        i += 2
                        If n = "(" Then
                            n = t(i)
                            i += 2
                        End If
                        ' TOP n PERCENT is dropped with no LIMIT, so every row comes back, unlike
                        ' SQL Server, which returns that share of the rows.
                        If i < t.Count AndAlso t(i).ToUpperInvariant() = "PERCENT" Then
                            i += 1
                        Else
                            tops.Push(New KeyValuePair(Of Integer, String)(depth, n))
                        End If
                        Continue Do
                    End If
                Case "WITH"
                    If nxt = "(" AndAlso i + 2 < t.Count AndAlso (Hints.Contains(t(i + 2)) OrElse ddl OrElse first = "ALTER") Then
                        i = SkipGroup(t, i + 1)
                        Continue Do
                    End If
                Case "CLUSTERED", "NONCLUSTERED"
                    i += 1
                    Continue Do
                Case "TRUNCATE"
                    If nxt = "TABLE" Then
                        o.Add("DELETE FROM")
                        i += 2
                        Continue Do
                    End If
                Case "COLLATE"
                    If i + 1 < t.Count Then
                        ' A collation whose name holds _CS maps to BINARY and any other to NOCASE.
                        ' NOCASE folds only ASCII letters and keeps accented letters distinct even
                        ' for _AI collations, unlike SQL Server's case-insensitive collations.
                        o.Add("COLLATE " & If(t(i + 1).ToUpperInvariant().Contains("_CS"), "BINARY", "NOCASE"))
                        i += 2
                        Continue Do
                    End If
                Case "+"
                    ' Only a + next to a string literal becomes ||. Between two text columns or
                    ' variables it stays +, which SQLite treats as numeric addition, whereas SQL
                    ' Server concatenates.
                    If (o.Count > 0 AndAlso o(o.Count - 1).StartsWith("'")) OrElse nxt.StartsWith("'") Then tok = "||"
                Case "ON", "TEXTIMAGE_ON"
                    If ddl AndAlso depth = 0 Then
                        i += 2
                        Continue Do
                    End If
                Case "IDENTITY"
                    If ddl Then
                        ' the column keeps its type; a trigger below gives it the rowid
                        i = If(nxt = "(", SkipGroup(t, i + 1), i + 1)
                        Dim k = o.Count - 1
                        Dim inner = 0
                        Do While k > 0 AndAlso (inner > 0 OrElse (o(k - 1) <> "(" AndAlso o(k - 1) <> ","))
                            If o(k) = ")" Then inner += 1
                            If o(k) = "(" Then inner -= 1
                            k -= 1
                        Loop
                        identity = o(k)
                        inIdentity = True
                        ' a new row comes with NULL there, so NOT NULL goes
                        Dim nn = o.FindIndex(k, Function(x) x.ToUpperInvariant() = "NOT")
                        If nn > 0 AndAlso nn + 1 < o.Count AndAlso o(nn + 1).ToUpperInvariant() = "NULL" Then o.RemoveRange(nn, 2)
                        Continue Do
                    End If
                Case "NOT"
                    If inIdentity AndAlso nxt = "NULL" Then
                        i += 2
                        Continue Do
                    End If
                Case ","
                    If depth = 1 Then inIdentity = False
            End Select
            If tok = "(" AndAlso i + 2 < t.Count AndAlso Hints.Contains(t(i + 1)) AndAlso t(i + 2) = ")" Then
                depth -= 1
                i += 3
                Continue Do
            End If
            If tok = "(" AndAlso nxt = "MAX" AndAlso i + 2 < t.Count AndAlso t(i + 2) = ")" Then
                depth -= 1
                i += 3
                Continue Do
            End If
            o.Add(tok)
            ' text columns compare without case, as SQL Server's default collation does
            If ddl AndAlso depth = 1 AndAlso TextTypes.Contains(tok) AndAlso o.Count > 1 AndAlso IsName(o(o.Count - 2)) AndAlso
               (o.Count < 3 OrElse o(o.Count - 3) = "(" OrElse o(o.Count - 3) = ",") Then
                ' SQLite keeps a length such as varchar(50) only as written and does not enforce
                ' it, so longer text is stored whole where SQL Server would raise a truncation
                ' error.
                If nxt = "(" Then
                    Dim e = SkipGroup(t, i + 1)
                    o.AddRange(t.GetRange(i + 1, e - i - 1).Where(Function(x) x.ToUpperInvariant() <> "MAX"))
                    If o(o.Count - 2) = "(" Then o.RemoveRange(o.Count - 2, 2)
                    i = e
                Else
                    i += 1
                End If
                o.Add("COLLATE NOCASE")
                Continue Do
            End If
            i += 1
        Loop
        Do While tops.Count > 0
            o.Add("LIMIT " & tops.Pop().Value)
        Loop
        If identity IsNot Nothing Then
            ' SQL Server's IDENTITY: a new row's column gets its rowid, a given value becomes the rowid
            Dim name = o.GetRange(2, o.IndexOf("(") - 2).Where(Function(x) Not {"IF", "NOT", "EXISTS"}.Contains(x.ToUpperInvariant())).ToList()
            Dim table = name(name.Count - 1)
            Dim trigger = If(name.Count > 1, name(0) & ".", "") & Quote(Unquote(table) & "_identity")
            Dim col = "NEW." & identity
            ' Unlike SQL Server, an explicit value for the identity column is accepted without SET
            ' IDENTITY_INSERT ON and becomes the row's rowid.
            o.Add("; CREATE TRIGGER " & trigger & " AFTER INSERT ON " & table & " BEGIN UPDATE " & table & " SET " & identity & " = NEW.rowid WHERE rowid = NEW.rowid AND " & col &
                  " IS NULL; UPDATE " & table & " SET rowid = " & col & " WHERE rowid = NEW.rowid AND " & col & " IS NOT NULL AND " & col & " <> NEW.rowid; END")
        End If
        Return Join(o)
    End Function

    ''' <summary>Index after the parenthesised group that starts at i.</summary>
    Public Function SkipGroup(t As List(Of String), i As Integer) As Integer
        Dim depth = 0
        Do While i < t.Count
            If t(i) = "(" Then depth += 1
            If t(i) = ")" Then
                depth -= 1
                If depth = 0 Then Return i + 1
            End If
            i += 1
        Loop
        Return i
    End Function

    Private Function QualifiedName(parts As List(Of String), schemaOf As Func(Of String, String)) As List(Of String)
        Dim o As New List(Of String)
        Dim rest As IEnumerable(Of String) = parts
        Dim schema = ""
        If parts.Count >= 3 AndAlso (parts(1) = "" OrElse Unquote(parts(1)).Equals("dbo", StringComparison.OrdinalIgnoreCase) OrElse
                                     Unquote(parts(1)).Equals("sys", StringComparison.OrdinalIgnoreCase)) Then
            schema = schemaOf(Unquote(parts(0)))
            rest = parts.Skip(If(Unquote(parts(1)).Equals("sys", StringComparison.OrdinalIgnoreCase), 1, 2))
        ElseIf parts.Count >= 2 AndAlso Unquote(parts(0)).Equals("dbo", StringComparison.OrdinalIgnoreCase) Then
            rest = parts.Skip(1)
        End If
        Dim r = rest.ToList()
        If r.Count = 2 AndAlso Unquote(r(0)).Equals("sys", StringComparison.OrdinalIgnoreCase) AndAlso {"views", "tables"}.Contains(Unquote(r(1)).ToLowerInvariant()) Then
            ' sys.views and sys.tables: views over sqlite_master
            Dim kind = Unquote(r(1)).ToLowerInvariant()
            Dim master = If(schema = "", "", schema & ".") & "sqlite_master"
            o.Add("(SELECT rowid AS object_id, name, " & If(kind = "views", "'V'", "'U'") & " AS type FROM " & master &
                  " WHERE type = '" & If(kind = "views", "view", "table") & "' AND name NOT LIKE 'sqlite%' AND name NOT IN ('sys_procedures', 'sys_views'))")
            Return o
        End If
        If schema <> "" Then
            o.Add(schema)
            o.Add(".")
        End If
        For Each p In r
            If o.Count > 0 AndAlso o(o.Count - 1) <> "." Then o.Add(".")
            o.Add(p)
        Next
        Return o
    End Function

End Module
