Namespace Implementations

    ''' <summary>
    ''' Splits T-SQL text into tokens: reserved words, identifiers (plain, [bracketed] and
    ''' "quoted"), @variables, 'strings' and N'strings' with '' escapes, numbers, operators,
    ''' separators and parentheses. Whitespace, -- comments and nested /* */ comments are
    ''' skipped. An unterminated string, identifier or comment runs to the end of the text.
    ''' </summary>
    Public Class SQLScanner

        Private Shared ReadOnly mKeywords As New HashSet(Of String)(( _
            "ADD ALL ALTER AND ANY AS ASC AUTHORIZATION BACKUP BEGIN BETWEEN BREAK BROWSE BULK BY " & _
            "CASCADE CASE CHECK CHECKPOINT CLOSE CLUSTERED COALESCE COLLATE COLUMN COMMIT COMPUTE " & _
            "CONSTRAINT CONTAINS CONTAINSTABLE CONTINUE CONVERT CREATE CROSS CURRENT CURRENT_DATE " & _
            "CURRENT_TIME CURRENT_TIMESTAMP CURRENT_USER CURSOR DATABASE DBCC DEALLOCATE DECLARE " & _
            "DEFAULT DELETE DENY DESC DISK DISTINCT DISTRIBUTED DOUBLE DROP DUMP ELSE END ERRLVL " & _
            "ESCAPE EXCEPT EXEC EXECUTE EXISTS EXIT EXTERNAL FETCH FILE FILLFACTOR FOR FOREIGN " & _
            "FREETEXT FREETEXTTABLE FROM FULL FUNCTION GOTO GRANT GROUP HAVING HOLDLOCK IDENTITY " & _
            "IDENTITY_INSERT IDENTITYCOL IF IN INDEX INNER INSERT INTERSECT INTO IS JOIN KEY KILL " & _
            "LEFT LIKE LINENO LOAD MERGE NATIONAL NOCHECK NONCLUSTERED NOT NULL NULLIF OF OFF " & _
            "OFFSETS ON OPEN OPENDATASOURCE OPENQUERY OPENROWSET OPENXML OPTION OR ORDER OUTER OVER " & _
            "PERCENT PIVOT PLAN PRECISION PRIMARY PRINT PROC PROCEDURE PUBLIC RAISERROR READ " & _
            "READTEXT RECONFIGURE REFERENCES REPLICATION RESTORE RESTRICT RETURN REVERT REVOKE RIGHT " & _
            "ROLLBACK ROWCOUNT ROWGUIDCOL RULE SAVE SCHEMA SELECT SESSION_USER SET SETUSER SHUTDOWN " & _
            "SOME STATISTICS SYSTEM_USER TABLE TABLESAMPLE TEXTSIZE THEN TO TOP TRAN TRANSACTION " & _
            "TRIGGER TRUNCATE TSEQUAL UNION UNIQUE UNPIVOT UPDATE UPDATETEXT USE USER VALUES VARYING " & _
            "VIEW WAITFOR WHEN WHERE WHILE WITH WRITETEXT").Split(" "c), StringComparer.OrdinalIgnoreCase)

        ''' <summary>
        ''' Two-character operators; any other operator character is a token by itself.
        ''' </summary>
        Private Shared ReadOnly mOperators2() As String = {"<>", "!=", "<=", ">=", "!<", "!>", "::", "+=", "-=", "*=", "/=", "%=", "&=", "|=", "^="}

        ''' <summary>
        ''' Never Nothing, because the TokenStream setter turns Nothing into empty text; At,
        ''' SkipQuoted and SkipNumber read this field directly, so they see the same text that
        ''' ScanStream copies into s.
        ''' </summary>
        Private mText As String = ""

        ''' <summary>
        ''' The SQL text that ScanStream splits. Nothing is read as empty text.
        ''' </summary>
        Public Property TokenStream() As String
            Get
                Return mText
            End Get
            Set(ByVal Value As String)
                mText = If(Value, "")
            End Set
        End Property

        ''' <summary>
        ''' Returns the tokens of TokenStream in order.
        ''' </summary>
        Public Function ScanStream() As List(Of TokenInstanceBase)
            ' Each pass of the loop below either skips whitespace or a comment, or adds one token
            ' running from start to i; every branch moves i forward by at least one, so the loop
            ' ends.
            Dim tokens As New List(Of TokenInstanceBase)
            Dim s As String = mText
            Dim i As Integer = 0
            Do While i < s.Length
                Dim c As Char = s(i)
                Dim start As Integer = i
                Dim kind As TokenBaseType
                If Char.IsWhiteSpace(c) Then
                    i += 1
                    Continue Do
                ElseIf c = "-"c AndAlso At(i + 1) = "-"c Then
                    ' Jumps to the line feed itself, which the next pass skips as whitespace; with
                    ' no line feed, IndexOf gives -1 and the comment runs to the end.
                    i = s.IndexOf(ControlChars.Lf, i)
                    If i < 0 Then i = s.Length
                    Continue Do
                ElseIf c = "/"c AndAlso At(i + 1) = "*"c Then
                    ' T-SQL block comments nest.
                    Dim depth As Integer = 0
                    Do While i < s.Length
                        If s(i) = "/"c AndAlso At(i + 1) = "*"c Then
                            depth += 1 : i += 2
                        ElseIf s(i) = "*"c AndAlso At(i + 1) = "/"c Then
                            depth -= 1 : i += 2
                            If depth = 0 Then Exit Do
                        Else
                            i += 1
                        End If
                    Loop
                    Continue Do
                ElseIf c = "'"c OrElse ((c = "N"c OrElse c = "n"c) AndAlso At(i + 1) = "'"c) Then
                    ' For N'...' this steps past the N so SkipQuoted starts after the quote, while
                    ' start still points at the N, so the token text keeps the prefix.
                    If c <> "'"c Then i += 1
                    i = SkipQuoted(i + 1, "'"c)
                    kind = TokenBaseType.StringLiteral
                ElseIf c = "["c Then
                    ' A doubled ]] inside the brackets stands for one ] and does not end the
                    ' identifier.
                    i = SkipQuoted(i + 1, "]"c)
                    kind = TokenBaseType.Identifier
                ElseIf c = """"c Then
                    i = SkipQuoted(i + 1, """"c)
                    kind = TokenBaseType.Identifier
                ElseIf Char.IsDigit(c) OrElse (c = "."c AndAlso Char.IsDigit(At(i + 1))) Then
                    ' The branch is taken for ".5" only because a digit follows the dot; a lone
                    ' "." falls through to the separator case.
                    i = SkipNumber(i)
                    kind = TokenBaseType.NumberLiteral
                ElseIf Char.IsLetter(c) OrElse c = "_"c OrElse c = "@"c OrElse c = "#"c Then
                    i += 1
                    ' After the first character, digits and _ @ # $ may follow, so "@@ROWCOUNT" is
                    ' one Variable token and "#temp" is one Identifier.
                    Do While i < s.Length AndAlso (Char.IsLetterOrDigit(s(i)) OrElse "_@#$".IndexOf(s(i)) >= 0)
                        i += 1
                    Loop
                    ' The @ test comes before the keyword lookup, so "@select" is a Variable and
                    ' not a Keyword.
                    If c = "@"c Then
                        kind = TokenBaseType.Variable
                    ElseIf mKeywords.Contains(s.Substring(start, i - start)) Then
                        kind = TokenBaseType.Keyword
                    Else
                        kind = TokenBaseType.Identifier
                    End If
                ElseIf c = "("c Then
                    i += 1
                    kind = TokenBaseType.LParen
                ElseIf c = ")"c Then
                    i += 1
                    kind = TokenBaseType.RParen
                ElseIf c = ","c OrElse c = "."c OrElse c = ";"c Then
                    i += 1
                    kind = TokenBaseType.Separator
                Else
                    ' Tries the two-character operators first, so "a>=b" gives ">=" as one token.
                    ' The bound check keeps Substring inside the text. Any character no other
                    ' branch takes, such as a lone "=" or "$", becomes a one-character Operator.
                    i += If(i + 1 < s.Length AndAlso Array.IndexOf(mOperators2, s.Substring(i, 2)) >= 0, 2, 1)
                    kind = TokenBaseType.Operator
                End If
                ' i is one past the token's last character, which makes it the EndPosition.
                tokens.Add(New TokenInstanceBase(New TokenBase(kind), s.Substring(start, i - start), start, i))
            Loop
            Return tokens
        End Function

        ''' <summary>
        ''' Past the end this gives ChrW(0), which matches none of the characters the scanner tests
        ''' for, so lookahead needs no bounds check.
        ''' </summary>
        Private Function At(ByVal i As Integer) As Char
            If i < mText.Length Then Return mText(i)
            Return ChrW(0)
        End Function

        ''' <summary>
        ''' From just after an opening quote, returns the position after the closing one; a
        ''' doubled closing character stands for itself.
        ''' </summary>
        Private Function SkipQuoted(ByVal i As Integer, ByVal closing As Char) As Integer
            ' For 'it''s', the first quote after "it" is followed by another one, so both are
            ' skipped; the quote after "s" is not followed by one, so the position after it is
            ' returned. Unclosed text returns the text's length.
            Do While i < mText.Length
                If mText(i) = closing Then
                    If At(i + 1) <> closing Then Return i + 1
                    i += 1
                End If
                i += 1
            Loop
            Return mText.Length
        End Function

        ''' <summary>
        ''' Hex (0x1F), integer, decimal (1.5, .5) and float (1e-3) numbers.
        ''' </summary>
        Private Function SkipNumber(ByVal i As Integer) As Integer
            ' "0x" with no hex digits after it still gives the two-character token "0x".
            If mText(i) = "0"c AndAlso (At(i + 1) = "x"c OrElse At(i + 1) = "X"c) Then
                i += 2
                Do While Uri.IsHexDigit(At(i))
                    i += 1
                Loop
                Return i
            End If
            Do While Char.IsDigit(At(i))
                i += 1
            Loop
            ' A trailing dot is kept in the number, so "1." is one token.
            If At(i) = "."c Then
                i += 1
                Do While Char.IsDigit(At(i))
                    i += 1
                Loop
            End If
            ' An exponent is taken only when a digit follows the e or its sign. For "1e-3",
            ' At(i+1) is "-" and At(i+2) is "3", so the exponent is taken; "1e" alone ends the
            ' number at e.
            If (At(i) = "e"c OrElse At(i) = "E"c) AndAlso (Char.IsDigit(At(i + 1)) OrElse _
                    ((At(i + 1) = "+"c OrElse At(i + 1) = "-"c) AndAlso Char.IsDigit(At(i + 2)))) Then
                ' Skips the e and either its sign or its first digit; the loop below takes the
                ' remaining digits.
                i += 2
                Do While Char.IsDigit(At(i))
                    i += 1
                Loop
            End If
            Return i
        End Function
    End Class

End Namespace
