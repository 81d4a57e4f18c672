Imports Zallevia.Framework.Scanner.Implementations
Imports Zallevia.Framework.Scanner
Imports Zallevia.Framework.ExceptionManagement

''' <summary>
''' Represents an individual clause of a SQL statement (i.e. SELECT, FROM, WHERE, etc.)
''' </summary>
Public Class SQLClause

    ''' <summary>
    ''' Holds the text after the keyword (and after BY) up to the last token before the next
    ''' top-level clause keyword. It is Nothing when the clause has no tokens.
    ''' </summary>
    Public Overridable ReadOnly Property Text() As String
        Get
            Return m_Text
        End Get
    End Property

    Public Overridable ReadOnly Property Type() As SQLClauseType
        Get
            Return m_ClauseType
        End Get
    End Property

    Public Sub New(ByVal Type As SQLClauseType, ByVal Text As String)
        m_ClauseType = Type
        m_Text = Text
    End Sub

    Private m_Text As String
    Private m_ClauseType As SQLClauseType
End Class


''' <summary>
''' A class which represents a SQL Statement.  The SQL statement will be scanned and broken up into various SQL clauses.
'''  </summary>
Public Class SQLStatement

    ''' <summary>
    ''' A reference to a DataAction object.
    ''' </summary>
    Public Overridable ReadOnly Property DataAction() As DataServices.DataAction
        Get
            Return m_DataAction
        End Get
    End Property


    Public Overridable ReadOnly Property SQLScanner() As SQLScanner
        Get
            If m_SQLScanner Is Nothing Then
                ' Created on first use and reused for every parse. ParseSQL sets its
                ' TokenStream again each time.
                m_SQLScanner = New SQLScanner()
            End If
            Return m_SQLScanner
        End Get
    End Property

    Public Overridable ReadOnly Property SELECTClause() As SQLClause
        Get
            Return FindSQLClause(SQLClauseType.SELECT)
        End Get
    End Property


    Public Overridable ReadOnly Property FROMClause() As SQLClause
        Get
            Return FindSQLClause(SQLClauseType.FROM)
        End Get
    End Property

    Public Overridable ReadOnly Property WHEREClause() As SQLClause
        Get
            Return FindSQLClause(SQLClauseType.WHERE)
        End Get
    End Property


    Public Overridable ReadOnly Property GROUPBYClause() As SQLClause
        Get
            Return FindSQLClause(SQLClauseType.GROUPBY)
        End Get
    End Property

    Public Overridable ReadOnly Property HAVINGClause() As SQLClause
        Get
            Return FindSQLClause(SQLClauseType.HAVING)
        End Get
    End Property


    Public Overridable ReadOnly Property ORDERBYClause() As SQLClause
        Get
            Return FindSQLClause(SQLClauseType.ORDERBY)
        End Get
    End Property

    Public Overridable Sub AppendFilterSQL(ByVal FilterSQL As String)
        Try
            Dim strSQL As String

            ' SELECT and FROM clauses must exist. Without either one this throws
            ' NullReferenceException, which is published and rethrown.
            strSQL = "SELECT " & Environment.NewLine & SELECTClause.Text & Environment.NewLine & "FROM " & Environment.NewLine & FROMClause.Text & Environment.NewLine

            If (WHEREClause Is Nothing) OrElse (WHEREClause.Text.Trim.Length = 0) Then
                strSQL = strSQL & "WHERE " & FilterSQL & Environment.NewLine
            Else
                ' Both sides are parenthesised so an OR in either one cannot escape the AND.
                ' "a=1 OR b=2" with filter "c=3" gives "(a=1 OR b=2) AND (c=3)".
                strSQL = strSQL & "WHERE (" & WHEREClause.Text & ") AND (" & FilterSQL & ")" & Environment.NewLine
            End If

            If (GROUPBYClause IsNot Nothing) AndAlso (GROUPBYClause.Text.Trim.Length > 0) Then
                strSQL = strSQL & "GROUP BY " & Environment.NewLine & GROUPBYClause.Text & Environment.NewLine
            End If
            If (HAVINGClause IsNot Nothing) AndAlso (HAVINGClause.Text.Trim.Length > 0) Then
                strSQL = strSQL & "HAVING " & Environment.NewLine & HAVINGClause.Text & Environment.NewLine
            End If

            If (ORDERBYClause IsNot Nothing) AndAlso (ORDERBYClause.Text.Trim.Length > 0) Then
                strSQL = strSQL & "ORDER BY " & Environment.NewLine & ORDERBYClause.Text & Environment.NewLine
            End If
            ' Assigning here parses the text again, so the clause properties reflect the
            ' combined WHERE afterwards.
            Me.SQL = strSQL

        Catch Ex As Exception
            ExceptionManager.Publish(Ex)
            Throw Ex
        End Try
    End Sub

    ''' <summary>
    ''' Returns the first clause of the type in statement order, or Nothing when there is none.
    ''' A later top-level clause of the same type is parsed but never returned here.
    ''' </summary>
    Public Function FindSQLClause(ByVal ClauseType As SQLClauseType) As SQLClause
        Dim clause As SQLClause
        For Each clause In SQLClauses
            If clause.Type = ClauseType Then
                Return clause
            End If
        Next
        Return Nothing
    End Function

    Public Overridable Property SQL() As String
        Get
            Return m_SQL
        End Get
        Set(ByVal Value As String)
            m_SQL = Value
            ' Clauses always describe the current text. Every assignment discards them and
            ' parses again, including the one in AppendFilterSQL.
            m_SQLClauses.Clear()
            ParseSQL(m_SQL)
        End Set
    End Property

    Public Sub New(ByVal SQL As String, ByVal DataAction As DataServices.DataAction)
        MyBase.New()
        Me.SQL = SQL
        m_DataAction = DataAction
    End Sub

    ''' <summary>
    ''' Returns a collection of the constituent clauses of this SQL statement.
    ''' </summary>
    Public Overridable ReadOnly Property SQLClauses() As List(Of SQLClause)
        Get
            Return m_SQLClauses
        End Get
    End Property

    ''' <summary>
    ''' Parses the SQL Statement into its constituent clauses
    ''' </summary>
    Protected Overridable Sub ParseSQL(ByVal SQL As String)
        'this function will step through the tokens in the statement and look for key SQL tokens (i.e. SELECT, FROM, GROUP BY, etc.)
        'each time it finds one, we will attempt to produce the text which goes with it as well.  
        Dim i As Integer
        Dim clause As SQLClause
        With SQLScanner
            i = 0
            .TokenStream = SQL
            Dim Token As TokenInstanceBase
            Dim Tokens As List(Of TokenInstanceBase) = .ScanStream()
            For i = 0 To Tokens.Count - 1
                Token = Tokens(i)
                clause = Nothing
                Select Case Token.Token.BaseType
                    Case TokenBaseType.Keyword
                        Select Case Token.Text.Trim.ToLower()
                            Case "select"
                                ' Passing i ByRef moves the loop past this clause's last
                                ' token, so keywords inside a subquery of the clause are never
                                ' parsed as top-level clauses. When the clause is empty, i is
                                ' left on the keyword and the clause Text becomes Nothing.
                                clause = New SQLClause(SQLClauseType.SELECT, GetClauseText(SQL, Tokens, i + 1, i))
                            Case "from"
                                clause = New SQLClause(SQLClauseType.FROM, GetClauseText(SQL, Tokens, i + 1, i))
                            Case "where"
                                clause = New SQLClause(SQLClauseType.WHERE, GetClauseText(SQL, Tokens, i + 1, i))
                            Case "group"
                                If String.Compare(Tokens(i + 1).Text.Trim(), "by", True) = 0 Then
                                    ' The clause text starts after BY, hence i + 2. GROUP
                                    ' without a following BY adds no clause, and scanning
                                    ' continues at the next token.
                                    clause = New SQLClause(SQLClauseType.GROUPBY, GetClauseText(SQL, Tokens, i + 2, i))
                                End If
                            Case "having"
                                clause = New SQLClause(SQLClauseType.HAVING, GetClauseText(SQL, Tokens, i + 1, i))
                            Case "order"
                                If String.Compare(Tokens(i + 1).Text.Trim(), "by", True) = 0 Then
                                    clause = New SQLClause(SQLClauseType.ORDERBY, GetClauseText(SQL, Tokens, i + 2, i))
                                End If
                        End Select
                End Select
                If Not clause Is Nothing Then
                    SQLClauses.Add(clause)
                End If
            Next
        End With

    End Sub

    Protected Overridable Function GetClauseText(ByVal TokenStream As String, ByVal TokenList As List(Of TokenInstanceBase), ByVal StartingTokenIndex As Integer, ByRef EndingTokenIndex As Integer) As String
        'this function will step through Token list and pull the relevant portion of the statement, starting from point
        'specified by the StartingTokenIndex and continuing up until the next clause keyword
        'We account for parentheses in the statement as well, so keywords inside parentheses do not end the clause
        Dim StartPos As Integer
        Dim EndPos As Integer
        Dim iParenCount As Integer
        Dim i As Integer ' token count
        Try
            iParenCount = 0
            For i = StartingTokenIndex To TokenList.Count - 1
                Dim Token As TokenInstanceBase
                Token = TokenList(i)
                Select Case Token.Token.BaseType
                    Case TokenBaseType.Keyword
                        Select Case Token.Text.Trim.ToLower()
                            Case "select", "from", "where", "having"
                                'we have our next statement, so get out
                                If iParenCount = 0 Then Exit For
                            Case "group", "order"
                                ' GROUP or ORDER ends the clause only when followed by BY,
                                ' matching how ParseSQL starts those clauses.
                                If (iParenCount = 0) _
                                        AndAlso (String.Compare(TokenList(i + 1).Text.Trim(), "by", True) = 0) Then
                                    Exit For
                                End If
                        End Select
                    Case TokenBaseType.LParen
                        iParenCount += 1
                    Case TokenBaseType.RParen
                        iParenCount -= 1
                End Select
                Token = Nothing
            Next
            'we've done our scanning, so I is now 1 higher than the index
            'value that we want (represents the next token to find)
            EndingTokenIndex = i - 1
            StartPos = TokenList(StartingTokenIndex).StartPosition
            ' Substring takes a length, not an end index. Measuring from the first token's
            ' start to the last token's end keeps the original spacing and line breaks between
            ' the tokens.
            EndPos = TokenList(EndingTokenIndex).EndPosition - StartPos
            Return TokenStream.Substring(StartPos, EndPos)
        Catch Ex As Exception
            ExceptionManager.Publish(Ex)
            ' An empty clause gives a negative length or an index past the list, and that
            ' lands here too. The error is published and Nothing is returned instead of
            ' thrown, so Clause.Text can be Nothing.
            Return Nothing
        End Try

    End Function
    ''' <summary>
    ''' Returns the number of pages of the given size needed for the rows that match the
    ''' current SQL statement. It returns Long value as the total
    ''' count can exceed the Integer limits.
    ''' </summary>
    ''' <returns>Long</returns>
    Public Overridable Function GetPageCount(ByVal PageSize As Integer) As Long
        Dim lRowCount As Long

        lRowCount = GetRowCount()
        ' An empty result still counts as one page.
        If lRowCount = 0 Then Return 1

        Dim lMode As Long

        ' PageSize must not be zero, because Long Mod 0 throws DivideByZeroException. The
        ' count rounds up: 45 rows at PageSize 20 give 45 Mod 20 = 5, so 2 + 1 = 3 pages,
        ' while 40 rows give exactly 2.
        lMode = lRowCount Mod PageSize

        If lMode > 0 Then
            Return (lRowCount \ PageSize) + 1
        Else
            Return (lRowCount \ PageSize)
        End If

    End Function
    ''' <summary>
    ''' Class returns the total count of rows that match the current SQL statement.
    ''' </summary>
    ''' <returns>Long</returns>
    Public Overridable Function GetRowCount() As Long

        Try
            Return CType(DataAction.ExecuteScalar(GetRowCountSQL()), Long)
        Catch Ex As Exception
            ExceptionManager.Publish(Ex)
            Throw Ex
        End Try
    End Function
    ''' <summary>
    ''' Returns the SQL which will reveal the total number of rows which match the current SQL statement.
    ''' <seealso cref="Zallevia.Framework.Application.SQLStatement.GetRowCount"></seealso>
    ''' <para>In most cases, you will simply need to examine an integer value of the total number of records.</para>
    ''' <para>In this situation, the value can be obtained by calling the GetRowCount function instead of having to run and parse the result of this SQL statement.</para>
    ''' <para>However, in some situations you will need to be able to obtain the actual SQL statement for another purpose, most notably to use within another SQL statement.</para>
    ''' <para>This function is provided for such situations.</para>
    ''' </summary>
    ''' <returns>String</returns>
    ''' <remarks>
    ''' <seealso cref="Zallevia.Framework.Application.SQLStatement.GetRowCount"></seealso> 
    ''' </remarks>
    Public Overridable Function GetRowCountSQL() As String
        Dim str As String

        ' Everything but the ORDER BY goes into the derived table. SQL Server rejects ORDER BY
        ' there without TOP, and every selected expression needs a column name. GROUP BY and
        ' HAVING are kept, so a grouped statement is counted by its groups.
        ' SQL Server requires the alias a on the derived table.
        str = "SELECT COUNT(*) FROM (SELECT " & SELECTClause.Text & " FROM " & FROMClause.Text
        If (WHEREClause IsNot Nothing) AndAlso (WHEREClause.Text.Trim.Length > 0) Then
            str = str & " WHERE " & WHEREClause.Text
        End If
        str = str & GetGroupingSQL() & ") a"
        Return str
    End Function

    ''' <summary>
    ''' Returns the source SQL stripped of all qualifying names.<br/>
    ''' This satisfies the WEB application need to generate SQL, that contains the Field Names in order to sort the displayed Grids. <br/>
    ''' The function returns the source SQL if the fields are not qualified
    ''' </summary>
    ''' <param name="SQL">Comma separated list of fields</param>
    ''' <returns>Formated SQL with only the Field Names</returns>
    Public Function StripToFieldNames(ByVal SQL As String) As String
        Dim strSQL As String()
        Dim strFieldsOnly As String
        Dim strField As String
        Try
            strSQL = Split(SQL, ",")
            strFieldsOnly = ""
            For Each strField In strSQL
                ' The text after the last dot is kept, so a trailing ASC or DESC survives, and
                ' an item without a dot is kept whole: "t.Name DESC, Age" gives "Name DESC, Age".
                strFieldsOnly &= IIf(strFieldsOnly.Length = 0, "", ",").ToString() & strField.Substring(strField.LastIndexOf(".") + 1)
            Next

            If strFieldsOnly.Trim.Length = 0 Then Return SQL

            Return strFieldsOnly
        Catch ex As Exception
            ExceptionManager.Publish(ex)
            Return SQL
        End Try
    End Function

    ''' <summary>
    ''' Ensures all fields listed in the Order By clause are included in the Select clause as well.  This 
    ''' only works if the order by fields are not aliased in the SELECT clause.  The returned SQL object
    ''' will fully qualify the names of the fields in the select clause (if they are not already).  The 
    ''' object returned may be this SQLStatement object or it can be a new SQLStatement object.
    ''' </summary>
    ''' <param name="Database">Required.  The database that will be used as the base of the fully qualified fields</param>
    ''' <param name="View">Required.  The view that will be used as the base of the fully qualified fields</param>
    ''' <returns>a SQLStatement object.  The object may be this object on only if no order by fields are found or if all order by fields are included in the Select Clause.  If there are any order by fields that are not found in the Select statement, a new SQLStatement object is returned based off of this object.</returns>
    Public Overridable Function EnsureOrderByFieldsAreInSelect(ByVal Database As String, ByVal View As String) As SQLStatement
        Try
            If ORDERBYClause Is Nothing OrElse (Len(ORDERBYClause.Text) = 0) Then
                Return Me
            End If

            Dim SelectItems() As String = SELECTClause.Text.Split(",")
            Dim OrderByFields() As String = ORDERBYClause.Text.Split(",")
            Dim i, j As Integer
            Dim strSQL As String
            Dim bFound As Boolean

            'first we need to fully qualify our order by fields, otherwise checks for verifying existing fields won't be correct
            'since they are more likely to be fully qualified, and also, if we add them to SELECT, they must be fully qualified
            'which will break the ORDERBY if it's only referencing field name.
            For i = 0 To UBound(OrderByFields)
                ' Mapping ".dbo." to ".." lets "Db.dbo.View.Col" and "Db..View.Col" compare
                ' equal with the rewritten SELECT items.
                OrderByFields(i) = OrderByFields(i).Replace(".dbo.", "..").Trim
                If OrderByFields(i).ToUpper.EndsWith(" ASC") Then
                    ' Only a trailing direction word is cut, with the space before it, leaving
                    ' the bare field for comparing and appending.
                    OrderByFields(i) = OrderByFields(i).Substring(0, OrderByFields(i).ToUpper.LastIndexOf(" ASC")).Trim
                ElseIf OrderByFields(i).ToUpper.EndsWith(" DESC") Then
                    OrderByFields(i) = OrderByFields(i).Substring(0, OrderByFields(i).ToUpper.LastIndexOf(" DESC")).Trim
                End If
                ' Expressions (items holding a space) and items already holding ".." are left
                ' as they are. Any other prefix is replaced, so "o.Total" with Database
                ' "Sales" and View "vOrders" becomes "Sales..vOrders.Total". Missing fields
                ' are appended to the SELECT in this form.
                If Not OrderByFields(i).Contains("..") AndAlso Not OrderByFields(i).Contains(" ") Then
                    If OrderByFields(i).LastIndexOf(".") >= 0 Then
                        OrderByFields(i) = Database & ".." & View & "." & OrderByFields(i).Substring(OrderByFields(i).LastIndexOf(".") + 1)
                    Else
                        OrderByFields(i) = Database & ".." & View & "." & OrderByFields(i)
                    End If
                End If
            Next
            'now, we fully qualify the SELECT so it matches the ORDER BY fields
            For i = 0 To UBound(SelectItems)
                ' These rewritten items are used only for the comparison below. The new SELECT
                ' keeps the original clause text.
                SelectItems(i) = SelectItems(i).Trim.Replace(".dbo.", "..")
                If SelectItems(i).LastIndexOf(".") >= 0 Then
                    SelectItems(i) = Database & ".." & View & "." & SelectItems(i).Substring(SelectItems(i).LastIndexOf(".") + 1)
                    'no ".", need to fully qualify it.  Can happen with using expressions in the SELECT, like COUNT(*) AS NAME
                Else
                    SelectItems(i) = Database & ".." & View & "." & SelectItems(i)
                End If
            Next

            strSQL = "SELECT " & SELECTClause.Text
            'now, check if the order by fields are in the select Set
            For i = 0 To UBound(OrderByFields)
                bFound = False
                For j = 0 To UBound(SelectItems)
                    If String.Compare(OrderByFields(i), SelectItems(j).Trim, True) = 0 Then
                        bFound = True
                        Exit For
                    End If
                Next
                If Not bFound Then
                    strSQL &= "," & OrderByFields(i)
                End If
            Next

            strSQL &= " FROM " & FROMClause.Text

            If (WHEREClause IsNot Nothing) AndAlso (Len(WHEREClause.Text) > 0) Then
                strSQL &= " WHERE " & WHEREClause.Text
            End If

            ' GROUP BY, HAVING and the ORDER BY text are copied unchanged.
            strSQL &= GetGroupingSQL() & " ORDER BY " & ORDERBYClause.Text
            ' Whenever an ORDER BY exists, a new statement is returned even if nothing was
            ' appended. Me comes back only when there is no ORDER BY, or after a published
            ' error.
            Return New SQLStatement(strSQL, Me.DataAction)
        Catch ex As Exception
            ExceptionManager.Publish(ex)
            Return Me
        End Try
    End Function
    ''' <summary>
    ''' Takes in the page index and returns the SQL for a set of records indicated 
    ''' by the page index and the size of the page.
    ''' </summary>
    ''' <param name="PageIndex">1 based index</param>
    ''' <param name="PageSize">Number records in a page</param>
    ''' <param name="PageMethod">Calling function specifies Ordered View method or Top+Order By method.</param>
    ''' <returns>String</returns>
    Public Overridable Function GetPageSQL(ByVal PageIndex As Long, ByVal PageSize As Long, ByVal PageMethod As SQLPageMethod) As String
        If PageMethod = SQLPageMethod.OrderedView Then
            Return GetOrderedViewPageSQL(PageIndex, PageSize)
        Else
            Return GetTopAndOrderByPageSQL(PageIndex, PageSize)
        End If
    End Function

    ''' <summary>
    ''' Calls GetPageSQL(PageIndex, PageSize, SQLPageMethod.TopAndOrderBy)
    ''' </summary>
    Public Overridable Function GetPageSQL(ByVal PageIndex As Long, ByVal PageSize As Long) As String
        ' Defaults to the TOP method.
        Return GetPageSQL(PageIndex, PageSize, SQLPageMethod.TopAndOrderBy)
    End Function

    ''' <summary>
    ''' Function that returns the SQL to retrieve a page of records, using the full current Order By clause and the TOP method of accessing individual pages of records.
    ''' </summary>
    ''' <param name="PageIndex">1 based index of page to be returned</param>
    ''' <param name="PageSize">number records in a page</param>
    ''' <remarks>
    ''' This function uses the orderBy clause in the current SQLStatement object, and takes a numeric TOP n clause of the SELECT list into account.
    ''' </remarks>
    Protected Overridable Function GetTopAndOrderByPageSQL(ByVal PageIndex As Long, ByVal PageSize As Long) As String
        Try
            Dim lTopCount As Long
            Dim strSQL, strDynamicSqlSubQuery As String
            Dim strOrderByClause As String
            Dim strWhereClause As String
            Dim strSelectList As String
            Dim strFromClause As String
            Dim IIndex As Integer
            If Me.ORDERBYClause Is Nothing OrElse Me.ORDERBYClause.Text.Trim.Length = 0 Then
                ' Without an ORDER BY, the source must expose an ID column, because TOP and
                ' ROW_NUMBER need a defined order.
                strOrderByClause = " ORDER BY ID"   ' assume a natural order in this instance
            Else
                ' Qualifiers are stripped, so each ORDER BY name must resolve unambiguously
                ' against the FROM sources.
                strOrderByClause = " ORDER BY " & StripToFieldNames(Me.ORDERBYClause.Text)
            End If
            If Me.WHEREClause Is Nothing OrElse Me.WHEREClause.Text.Trim.Length = 0 Then
                ' The single space keeps the FROM text and ORDER BY apart.
                strWhereClause = " "
            Else
                strWhereClause = " WHERE " & Me.WHEREClause.Text
            End If
            strWhereClause &= GetGroupingSQL()
            strSelectList = Me.SELECTClause.Text.Trim
            lTopCount = -1
            ' A leading numeric TOP n caps the rows. With "TOP 100 a, b", PageSize 20 and
            ' PageIndex 3, the inner TOP becomes 60. With TOP 50 it stays 50, so page 3 holds
            ' rows 41 to 50.
            If strSelectList.Length > 3 AndAlso String.Compare(strSelectList.Substring(0, 3), "TOP", True) = 0 AndAlso Char.IsWhiteSpace(strSelectList(3)) Then
                ' we'll modify the select list and possibly the page size
                strSelectList = strSelectList.Substring(3).Trim
                IIndex = strSelectList.IndexOf(" ")
                If IIndex > 0 Then
                    If IsNumeric(strSelectList.Substring(0, IIndex)) Then
                        lTopCount = CLng(strSelectList.Substring(0, IIndex))
                    End If
                End If
                If lTopCount > -1 Then
                    ' Keeps the text after the number, so the rebuilt SELECT carries the new
                    ' TOP in place of the original.
                    strSelectList = strSelectList.Substring(IIndex)
                    If lTopCount >= PageSize * PageIndex Then
                        'modify the top in the select statement
                        lTopCount = PageSize * PageIndex
                    End If
                Else
                    lTopCount = PageSize * PageIndex
                End If
            Else
                lTopCount = PageSize * PageIndex
                strSelectList = Me.SELECTClause.Text
            End If
            ' DISTINCT runs in a derived table, ahead of TOP and the row numbers, so TOP stays
            ' next to SELECT and no page repeats a row.
            strFromClause = Me.FROMClause.Text()
            If SelectsDistinct() Then
                strFromClause = "(SELECT " & strSelectList & " FROM " & strFromClause & strWhereClause & ") DistinctRows"
                strSelectList = " *"
                strWhereClause = ""
            End If

            ' The first page needs no row numbers, so it has no RowNumber_x column. Later
            ' pages return RowNumber_x with every row through SELECT *.
            If PageIndex = 1 Then

                strSQL = "SELECT TOP " & lTopCount & Environment.NewLine & strSelectList & _
                        " FROM " & strFromClause & strWhereClause & strOrderByClause

            Else

                ' The inner TOP is what makes SQL Server accept the ORDER BY inside the
                ' derived table.
                strDynamicSqlSubQuery = "SELECT TOP " & lTopCount & Environment.NewLine & _
                        " ROW_NUMBER() OVER(" & strOrderByClause & ") RowNumber_x," & Environment.NewLine

                strDynamicSqlSubQuery &= strSelectList & " FROM " & strFromClause & _
                                strWhereClause & strOrderByClause

                ' Earlier pages are skipped by row number. PageSize 20 and PageIndex 3 give an
                ' inner TOP 60, the filter RowNumber_x > 40, and an outer TOP 20, which
                ' returns rows 41 to 60.
                strSQL = "SELECT TOP " & PageSize & " * FROM (" & strDynamicSqlSubQuery & _
                          ") ViewSubQuery " & Environment.NewLine & _
                          "WHERE RowNumber_x > " & (PageSize * (PageIndex - 1)) & " ORDER BY RowNumber_x ASC"

            End If

            Return strSQL
        Catch ex As Exception
            ExceptionManager.Publish(ex)
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Function that returns the SQL to retrieve a page of records.
    ''' </summary>
    ''' <param name="PageIndex">1 based index of page to be returned</param>
    ''' <param name="PageSize">number records in a page</param>
    ''' <remarks>
    ''' This function uses only the ORderBY Fields of the current SQLStatement object.
    ''' </remarks>
    Protected Overridable Function GetOrderedViewPageSQL(ByVal PageIndex As Long, ByVal PageSize As Long) As String
        Try
            Dim strSQL As String
            Dim strOrderByClause As String
            Dim strWhereClause As String
            Dim strSelectList As String
            Dim strFromClause As String

            If Me.ORDERBYClause Is Nothing OrElse Me.ORDERBYClause.Text.Trim.Length = 0 Then
                strOrderByClause = "ORDER BY ID"   ' assume a natural order in this instance
            Else
                strOrderByClause = "ORDER BY " & StripToFieldNames(Me.ORDERBYClause.Text)
            End If
            If Me.WHEREClause Is Nothing OrElse Me.WHEREClause.Text.Trim.Length = 0 Then
                strWhereClause = ""
            Else
                strWhereClause = " WHERE " & Me.WHEREClause.Text
            End If
            strWhereClause &= GetGroupingSQL()
            ' DISTINCT runs in a derived table, ahead of the row numbers, so no page repeats a row.
            strSelectList = Me.SELECTClause.Text
            strFromClause = Me.FROMClause.Text()
            If SelectsDistinct() Then
                strFromClause = "(SELECT " & strSelectList & " FROM " & strFromClause & strWhereClause & ") DistinctRows"
                strSelectList = "*"
                strWhereClause = ""
            End If

            ' BETWEEN is inclusive, so page 3 of 20 asks for __RowNumber 41 to 60. The final
            ' ORDER BY runs against Ordered_View, so its stripped names must be output columns
            ' of the SELECT clause. __RowNumber comes back with every row.
            strSQL = "WITH Ordered_View AS" & vbCrLf & " (SELECT " & strSelectList & _
                   ", " & vbCrLf & " ROW_NUMBER() OVER (" & strOrderByClause & ") as __RowNumber" & vbCrLf & " FROM " & _
                   strFromClause & strWhereClause & _
                   " ) " & vbCrLf & " SELECT * " & vbCrLf & " FROM Ordered_View " & vbCrLf & " WHERE __RowNumber between " & _
                   ((PageIndex - 1) * PageSize + 1) & " and " & PageIndex * PageSize & _
                   " " & vbCrLf & " " & strOrderByClause & vbCrLf

            Return strSQL
        Catch ex As Exception
            ExceptionManager.Publish(ex)
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' The GROUP BY and HAVING of the statement, each led by a space, for the SQL built from its
    ''' clauses; an empty string when it has neither.
    ''' </summary>
    Private Function GetGroupingSQL() As String
        Dim str As String = ""
        If (GROUPBYClause IsNot Nothing) AndAlso (GROUPBYClause.Text.Trim.Length > 0) Then
            str = " GROUP BY " & GROUPBYClause.Text
        End If
        If (HAVINGClause IsNot Nothing) AndAlso (HAVINGClause.Text.Trim.Length > 0) Then
            str = str & " HAVING " & HAVINGClause.Text
        End If
        Return str
    End Function

    ''' <summary>
    ''' True when the select list starts with DISTINCT.
    ''' </summary>
    Private Function SelectsDistinct() As Boolean
        Dim str As String = SELECTClause.Text.Trim
        Return str.Length > 8 AndAlso String.Compare(str.Substring(0, 8), "DISTINCT", True) = 0 AndAlso Char.IsWhiteSpace(str(8))
    End Function

    Private m_DataAction As DataServices.DataAction
    Private m_SQLScanner As SQLScanner
    ''' <summary>
    ''' The field initializer runs before the constructor body, so the list exists when the SQL
    ''' setter calls Clear from New.
    ''' </summary>
    Private m_SQLClauses As New List(Of SQLClause)
    Private m_SQL As String
End Class
