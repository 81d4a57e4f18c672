Imports System.Reflection
Imports Xunit
Imports Zallevia.Framework.Application
Imports Zallevia.Framework.DataServices
Imports Zallevia.Framework.ExceptionManagement

''' <summary>
''' The application part (001): SQL paging, command strings, the message box of silent runs and
''' the resources its forms are built from.
''' </summary>
Public Class ApplicationTests

    Private Shared Function Parse(ByVal CommandString As String) As CommandParser
        ' The parser is built by the application part itself (its constructor is Friend).
        Try
            ' Activator.CreateInstance with NonPublic and Instance can reach the Friend
            ' constructor. The single-element argument array selects the constructor that takes
            ' the command string.
            Return CType(Activator.CreateInstance(GetType(CommandParser), BindingFlags.NonPublic Or BindingFlags.Instance, Nothing, New Object() {CommandString}, Nothing), CommandParser)
        Catch ex As TargetInvocationException
            ' Reflection wraps anything the constructor throws in TargetInvocationException.
            ' Rethrowing the inner exception lets Assert.Throws in the malformed-string test see
            ' the parser's own exception type.
            Throw ex.InnerException
        End Try
    End Function

    <Fact>
    Public Sub PageSqlKeepsSubqueriesInTheirClauseAndEveryOrderByField()
        ' The statement combines a column subquery that has its own FROM and WHERE, a
        ' database..view name and a table alias. It also has two ORDER BY fields, one descending
        ' and one without a direction. Each clause split is therefore tested against a nested
        ' keyword.
        Dim stmt As New SQLStatement("SELECT TOP 50 o.ID, o.Name, (SELECT MAX(l.Qty) FROM Lines l WHERE l.OrderID = o.ID) AS MaxQty " &
                                     "FROM Sales..vwOrders o WHERE o.Region = 'North' ORDER BY o.Name DESC, Created", Nothing)
        ' The clauses come from the outer statement only. The subquery's FROM Lines and WHERE
        ' l.OrderID are expected to stay inside the select list.
        Assert.Equal("Sales..vwOrders o", stmt.FROMClause.Text)
        Assert.Equal("o.Region = 'North'", stmt.WHEREClause.Text)

        ' Page 1 needs no row numbers; the TOP of the statement stays as it is below the page end.
        Assert.Equal("SELECT TOP 20" & Environment.NewLine & " o.ID, o.Name, (SELECT MAX(l.Qty) FROM Lines l WHERE l.OrderID = o.ID) AS MaxQty " &
                     "FROM Sales..vwOrders o WHERE o.Region = 'North' ORDER BY Name DESC, Created", stmt.GetPageSQL(1, 20))
        ' Page 3 of 20 is rows 41 to 60, cut at the statement's own TOP 50.
        Dim page3 As String = stmt.GetPageSQL(3, 20)
        ' The o. prefix is dropped from the sort fields inside OVER, as it is on page 1. The inner
        ' query keeps the statement's TOP 50, and the outer TOP 20 takes rows after the first (3 -
        ' 1) * 20 = 40. So only rows 41 to 50 exist to be returned.
        Assert.StartsWith("SELECT TOP 20 * FROM (SELECT TOP 50" & Environment.NewLine & " ROW_NUMBER() OVER( ORDER BY Name DESC, Created) RowNumber_x,", page3)
        ' The outer filter is a strict > 40 on the computed row number. The final ORDER BY
        ' RowNumber_x ASC restores the requested order once the rows leave the derived table
        ' ViewSubQuery.
        Assert.EndsWith(") ViewSubQuery " & Environment.NewLine & "WHERE RowNumber_x > 40 ORDER BY RowNumber_x ASC", page3)

        ' OrderedView is the second paging form. This statement has no ORDER BY, and the expected
        ' text numbers its rows by ID.
        Dim ordered As String = New SQLStatement("SELECT Name FROM vwCompanies", Nothing).GetPageSQL(3, 20, SQLPageMethod.OrderedView)
        Assert.Contains("ROW_NUMBER() OVER (ORDER BY ID) as __RowNumber", ordered)
        ' OrderedView uses an inclusive BETWEEN from (3 - 1) * 20 + 1 = 41 to 3 * 20 = 60. The
        ' default form expresses the same page as > 40 with TOP 20.
        Assert.Contains("WHERE __RowNumber between 41 and 60", ordered)

        ' DISTINCT runs in a derived table, ahead of TOP and the row numbers.
        Dim distinct As New SQLStatement("SELECT DISTINCT Region FROM vwCompanies WHERE Active = 1 ORDER BY Region", Nothing)
        ' The expected text wraps the statement, without its ORDER BY, in a derived table named
        ' DistinctRows. The ordering stays outside because SQL Server refuses ORDER BY in a
        ' derived table that has no TOP.
        Dim rows As String = "* FROM (SELECT DISTINCT Region FROM vwCompanies WHERE Active = 1) DistinctRows"
        ' Page 1 only puts TOP 20 in front of the derived table and keeps the ORDER BY after it.
        Assert.Equal("SELECT TOP 20" & Environment.NewLine & " " & rows & " ORDER BY Region", distinct.GetPageSQL(1, 20))
        ' On page 2 the derived table sits inside the row-numbering query. Its ORDER BY ends
        ' inside the OVER clause, shown by the closing parenthesis after Region.
        Assert.Contains("RowNumber_x," & Environment.NewLine & " " & rows & " ORDER BY Region)", distinct.GetPageSQL(2, 20))
        ' The OrderedView form selects every column plus the row number from the derived table.
        ' Its line breaks are expected as vbCrLf rather than Environment.NewLine.
        Assert.Contains("(SELECT *, " & vbCrLf & " ROW_NUMBER() OVER (ORDER BY Region) as __RowNumber" & vbCrLf & " FROM (SELECT DISTINCT", distinct.GetPageSQL(2, 20, SQLPageMethod.OrderedView))
    End Sub

    <Fact>
    Public Sub GroupedStatementsKeepTheirGroupingWhenCountedPagedOrReordered()
        ' Each derived statement must carry both GROUP BY and HAVING. Without them, counting,
        ' paging or sorting would work on ungrouped rows.
        Dim stmt As New SQLStatement("SELECT Region, COUNT(*) AS Companies FROM vwCompanies WHERE Active = 1 GROUP BY Region HAVING COUNT(*) > 2 ORDER BY Region", Nothing)
        Dim grouping As String = " GROUP BY Region HAVING COUNT(*) > 2"

        ' The row count wraps the grouped statement as derived table a, so it counts groups rather
        ' than rows of vwCompanies. The ORDER BY is not inside that derived table.
        Assert.EndsWith(grouping & ") a", stmt.GetRowCountSQL())
        Assert.Contains(grouping & " ORDER BY Region", stmt.GetPageSQL(1, 20))
        ' In the OrderedView form the grouping comes directly before the inner query's closing
        ' parenthesis, with no ORDER BY between them.
        Assert.Contains(grouping & " )", stmt.GetPageSQL(2, 20, SQLPageMethod.OrderedView))
        ' EnsureOrderByFieldsAreInSelect takes a database and a view name. Its SQL is flattened to
        ' one line, so the match does not depend on where the text breaks.
        Assert.Contains(grouping & " ORDER BY Region", stmt.EnsureOrderByFieldsAreInSelect("Sales", "vwCompanies").SQL.Replace(Environment.NewLine, " "))
    End Sub

    <Fact>
    Public Sub ColumnsNamedLikeKeywordsStayWholeInPagesAndReorderedStatements()
        ' A column whose name starts with TOP is no TOP clause.
        Assert.Contains("TopSeller, Name FROM", New SQLStatement("SELECT TopSeller, Name FROM vwCompanies ORDER BY Name", Nothing).GetPageSQL(1, 20))
        ' Only a sort direction is cut from a sort field, not the letters of one inside its name.
        Dim reordered As SQLStatement = New SQLStatement("SELECT Name FROM vwCompanies ORDER BY Description DESC, Cascade", Nothing).EnsureOrderByFieldsAreInSelect("Sales", "vwCompanies")
        ' Each sort field is appended to the select list as database..view.field. The fields are
        ' joined by commas without spaces, after the fields already selected.
        Assert.Contains("Name,Sales..vwCompanies.Description,Sales..vwCompanies.Cascade", reordered.SQL.Replace(Environment.NewLine, " "))
    End Sub

    <Fact>
    Public Sub AppendedFilterCannotEscapeAnOrInTheExistingWhere()
        ' Appending a filter without brackets would let AND bind tighter than OR. Rows with
        ' Partner = 1 would then skip the new filter.
        Dim stmt As New SQLStatement("SELECT Region, COUNT(*) FROM vwCompanies WHERE Active = 1 OR Partner = 1 GROUP BY Region ORDER BY Region", Nothing)
        ' AppendFilterSQL is expected to bracket both the old WHERE and the new filter and join
        ' them with AND. GROUP BY and ORDER BY stay in their clauses.
        stmt.AppendFilterSQL("Country = 'NZ'")
        Assert.Equal("(Active = 1 OR Partner = 1) AND (Country = 'NZ')", stmt.WHEREClause.Text)
        Assert.Equal("Region", stmt.GROUPBYClause.Text)
        Assert.Equal("Region", stmt.ORDERBYClause.Text)
    End Sub

    <Fact>
    Public Sub CommandStringsGiveEntityRecordAndParameters()
        Dim record As CommandParser = Parse("Orders.RECD:42")
        Assert.Equal("Orders", record.EntityName)
        Assert.Equal("RECD", record.CommandType)
        ' The record ID comes after the colon and is read as a Long.
        Assert.Equal(42L, record.RecordID)
        Assert.Equal("Orders.RECD:42", record.CommandString)
        ' 3000000000 is above Int32.MaxValue (2147483647), so this checks that the ID is parsed as
        ' a 64-bit value.
        Assert.Equal(3000000000L, Parse("Orders.RECD:3000000000").RecordID)

        ' A record with parameters, as a form name of a record opened with new-record parameters.
        Dim recordWithParameters As CommandParser = Parse("Orders.recd:7.PARAMS(Region=North.Rep=Ann)")
        ' The type is written in lower case and still parsed, with the PARAMS part following the
        ' record ID.
        Assert.Equal(7L, recordWithParameters.RecordID)
        ' Inside the brackets, name=value pairs are separated by dots, so Region=North.Rep=Ann
        ' gives two parameters.
        Assert.Equal(2, recordWithParameters.Parameters.Count)
        ' The look-up uses "rep" although the string has "Rep", so the collection is expected to
        ' ignore case. Items come back as Object and need a cast.
        Assert.Equal("Ann", CType(recordWithParameters.Parameters("rep"), CommandStringParameter).Value)

        Dim parameters As CommandParser = Parse("Orders.PARAMS(Region=North.Rep=Ann)")
        Assert.Equal("PARAMS", parameters.CommandType)
        ' A command string without a record gives a record ID of -1.
        Assert.Equal(-1L, parameters.RecordID)
        ' ParameterString keeps the PARAMS wrapper and its brackets as written. CommandString
        ' rebuilds the whole input.
        Assert.Equal("PARAMS(Region=North.Rep=Ann)", parameters.ParameterString)
        Assert.Equal("Orders.PARAMS(Region=North.Rep=Ann)", parameters.CommandString)

        Dim entityOnly As CommandParser = Parse("Orders")
        Assert.Equal("Orders", entityOnly.EntityName)
        ' An entity name alone gives an empty command type, not Nothing.
        Assert.Equal("", entityOnly.CommandType)
    End Sub

    <Fact>
    Public Sub MalformedCommandStringsAreRefused()
        ' A non-numeric value after the colon, a parameter without =, and an unclosed bracket each
        ' raise the invalid-command-string exception.
        Assert.Throws(Of ZalleviaApplicationInvalidCommandStringException)(Function() Parse("Orders.ENTTY:first"))
        Assert.Throws(Of ZalleviaApplicationInvalidCommandStringException)(Function() Parse("Orders.PARAMS(Region)"))
        Assert.Throws(Of ZalleviaApplicationInvalidCommandStringException)(Function() Parse("Orders.PARAMS("))
        Dim parser As CommandParser = Parse("Orders.PARAMS(Region=North)")
        ' A type the parser does not accept raises the separate invalid-command-type exception, so
        ' the two failures can be told apart.
        Assert.Throws(Of ZalleviaApplicationInvalidCommandTypeException)(Sub() parser.CommandType = "OPEN")
        ' Changing the type discards the parameters.
        parser.CommandType = "recd"
        Assert.Equal(0, parser.Parameters.Count)
    End Sub

    <Fact>
    Public Sub ViewRecipientsAreHandedBackInTheCallersLists()
        ' GetUninitializedObject creates the ViewInfo without running a constructor. Only the
        ' recipients field set below holds data, so the method under test must need nothing else
        ' from the object.
        Dim view As ViewInfo = CType(System.Runtime.Serialization.FormatterServices.GetUninitializedObject(GetType(ViewInfo)), ViewInfo)
        Dim recipients() As ViewInfo.ViewEmailRecipient = {New ViewInfo.ViewEmailRecipient With {.EmailAddress = "ann@example.com"},
            New ViewInfo.ViewEmailRecipient With {.EmailAddress = "bob@example.com", .RecipientType = ViewInfo.ViewEmailRecipientType.CCRecipient}}
        ' m_aRecipients is private and set by reflection. If the field is renamed, this test fails
        ' at run time, not at compile time.
        GetType(ViewInfo).GetField("m_aRecipients", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(view, recipients)
        ' All three arrays start as Nothing and are expected to be filled through the method's
        ' ByRef parameters.
        Dim toList() As String = Nothing, ccList() As String = Nothing, bccList() As String = Nothing

        view.LoadEmailRecipientsToArrays(toList, ccList, bccList)

        ' A recipient with no RecipientType set has the enum's default value, and the test expects
        ' it in the To list.
        Assert.Equal("ann@example.com", toList(0))
        Assert.Equal("bob@example.com", ccList(0))
        ' Index 0 exists but holds Nothing. The BCC array is given a slot even though no recipient
        ' of that kind exists.
        Assert.Null(bccList(0))
    End Sub

    <Fact>
    Public Sub ACategoryMadeOnItsOwnHasItsOwnChildren()
        Dim category As New ZalleviaAttachmentCategory(5, 0, "Contracts", "", False)
        ' The children collection points back to the category that created it, and it starts empty
        ' rather than as Nothing.
        Assert.Same(category, category.Children.ParentCategory)
        Assert.Equal(0, category.Children.Count)
    End Sub

    <Fact>
    Public Sub SilentRunsAnswerMessageBoxesWithoutShowingThem()
        ' These credentials point at port 1 of the loopback address. With them, CultureMsgBox is
        ' expected to answer without a window.
        Dim silent As New UserCredentials("127.0.0.1,1", "Users", "Entities", False, 7, "zallevia", "secret", Nothing, False, 0, False)
        ' The placeholders {0} and {1} take the string array in order, and {br} becomes a line
        ' break, as the logged text checked below shows.
        Dim answer As MsgBoxResult = ZalleviaMessageBox.CultureMsgBox("Sync.Failed", "Failed in {0}:{br}{1}", silent, MsgBoxStyle.YesNo Or MsgBoxStyle.Question, "Synchronizer", "Sync.Title", New String() {"Download", "disk full"})
        ' A Yes/No question answered without a window gives No.
        Assert.Equal(MsgBoxResult.No, answer)
        ' The answer is not the only trace. The caption and the formatted message are appended to
        ' the session's exception list, and the last entry is checked.
        Assert.Contains("Synchronizer: Failed in Download:" & Environment.NewLine & "disk full", ExceptionManager.SessionExceptions.Last())
        ' A box with only an information style answers OK.
        Assert.Equal(MsgBoxResult.Ok, ZalleviaMessageBox.CultureMsgBox("Sync.Done", "Done.", silent, MsgBoxStyle.Information, "Synchronizer", "Sync.Title"))
    End Sub

    <Fact>
    Public Sub FormsAndMessagesAreBuiltFromTheirResources()
        ' Building each form or options object loads its resources, which the assertions then
        ' read. Each object is disposed at the end of the Using block.
        Using apps As New ApplicationsForm(), services As New ApplicationServicesForm(), history As New EntityRecordHistoryForm(),
              dependencies As New ShowDependenciesForm(), properties As New EntityPropertiesForm(), options As New ZalleviaConfigurationOptions()
            ' The designers fail at once when an image list comes without its image.
            Assert.Equal("Applications", apps.Text)
            ' Controls.Find with False searches only the form's own controls. Indexing [0] throws
            ' if the control is not at the top level.
            Assert.Equal("Cancel", apps.Controls.Find("btnCancel", False)(0).Text)
            Assert.Equal(AnchorStyles.Bottom Or AnchorStyles.Right, services.Controls.Find("btnOK", False)(0).Anchor)
            ' The button's image is loaded from the form's resources, and Nothing here would mean
            ' the load failed.
            Assert.NotNull(CType(services.Controls.Find("btnSelectService", False)(0), Button).Image)
            Assert.Equal("Close", history.Controls.Find("cmdClose", False)(0).Text)
            Assert.Equal(New Size(592, 316), dependencies.ClientSize)
            ' The search uses True, so it looks through child containers, where PictureBox1 is
            ' found.
            Assert.NotNull(CType(properties.Controls.Find("PictureBox1", True)(0), PictureBox).Image)
            ' An icon width of 16 pixels shows that the icon resource was read.
            Assert.Equal(16, options.Icon.Width)
        End Using
        ' The message puts the entity name in double quotes, written as "" in the VB literal.
        Assert.Equal("There is no entity named ""Orders"".", Constants.InvalidEntityMessage("Orders"))
        Assert.Equal("Data", Constants.EntityPlugInTypeText(EntityPlugInType.SubTypeData))
    End Sub
End Class

''' <summary>
''' The application object over the stand-in SQL Server: the entity Applications of
''' database/ZalleviaEntities.sql, whose metadata is handed to 010's shared cache (hence the
''' collection that runs alone). Every metadata column name is 010's, through 010's own decoder.
''' </summary>
<Collection("Find metadata")>
Public Class ApplicationDatabaseTests
    Implements IClassFixture(Of StandInFixture)

    Private ReadOnly mApp As ZalleviaApplication

    ''' <summary>
    ''' xUnit creates a new instance for each test, so this runs before every test. It fills the
    ''' shared metadata cache with one entity and its two fields, then opens the application.
    ''' </summary>
    Public Sub New(ByVal StandIn As StandInFixture)
        ' Decode is non-public and static, so it is called through reflection with the encoded
        ' column and relation names the cache reads.
        Dim hidden = Function(encoded As String) CStr(GetType(Zallevia.Framework.BusinessLogic.MetadataSingleton).Assembly.GetType("Zallevia.Framework.BusinessLogic.StringDecoder").GetMethod("Decode", BindingFlags.NonPublic Or BindingFlags.Static).Invoke(Nothing, New Object() {encoded}))
        Dim id As String = hidden("ᒲᒭ"), name As String = hidden("ᒷᓊᓖᓎ"), entityID As String = hidden("ᒮᓗᓝᓒᓝᓢᒲᒭ")
        Dim ds As New ZalleviaDataSet()
        ' This adds eleven empty tables, indexes 0 to 10, so every index up to 10 exists. Only
        ' table 0 (entities) and table 1 (fields) get columns.
        For i As Integer = 0 To 10
            ds.Tables.Add()
        Next
        Dim entities As DataTable = ds.Tables(0), fields As DataTable = ds.Tables(1)
        For Each c As String In New String() {id, "ParentID"}
            entities.Columns.Add(c, GetType(Long))
        Next
        For Each c As String In New String() {name, "BaseView", "BaseDatabase", "DisplayName"}
            entities.Columns.Add(c, GetType(String))
        Next
        For Each c As String In New String() {entityID, id, hidden("ᒼᓎᓚᓞᓎᓗᓌᓎ"), hidden("ᒼᒺᒵᒯᓒᓎᓕᓍᒼᓒᓣᓎ")}
            fields.Columns.Add(c, GetType(Long))
        Next
        For Each c As String In New String() {name, hidden("ᒭᓒᓜᓙᓕᓊᓢᒷᓊᓖᓎ"), hidden("ᒼᒺᒵᒭᓊᓝᓊᒽᓢᓙᓎ")}
            fields.Columns.Add(c, GetType(String))
        Next
        fields.Columns.Add(hidden("ᒲᓜᒷᓊᓖᓎᒯᓒᓎᓕᓍ"), GetType(Boolean))
        ' Entities are keyed by name, and fields by entity ID plus name. The DataTable therefore
        ' rejects a duplicate entity name or a duplicate field name within one entity.
        entities.PrimaryKey = New DataColumn() {entities.Columns(name)}
        fields.PrimaryKey = New DataColumn() {fields.Columns(entityID), fields.Columns(name)}
        ' The relation joins each entity's ID to its fields' entity ID column, so an entity row
        ' reaches its field rows.
        ds.Relations.Add(hidden("ᒮᓗᓝᓒᓝᓢᒯᓒᓎᓕᓍᓜ"), entities.Columns(id), fields.Columns(entityID))
        ' The values follow the column order added above: the two Long columns, then name, base
        ' view, base database and display name.
        entities.Rows.Add(1L, 0L, "Applications", "vwApplications", "ZalleviaEntities", "Applications")
        ' Field rows follow the field columns in order: four Long values, three strings and a
        ' Boolean.
        fields.Rows.Add(1L, 10L, 1L, 8L, "ID", "ID", "bigint", False)
        fields.Rows.Add(1L, 11L, 2L, 100L, "Name", "Name", "nvarchar", True)
        Dim cache As Object = Zallevia.Framework.BusinessLogic.MetadataSingleton.Instance
        Dim all As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Instance Or BindingFlags.Static
        ' The built data set is written into the private field of the shared instance instead of
        ' being loaded from the database.
        GetType(Zallevia.Framework.BusinessLogic.MetadataSingleton).GetField("m_tblMetadata", all).SetValue(cache, ds)
        GetType(Zallevia.Framework.BusinessLogic.MetadataSingleton).GetField("m_reloading", all).SetValue(cache, True)
        ' Every test works through this application object, opened on the entities database the
        ' fixture provides.
        mApp = New ZalleviaApplication(StandIn.Credentials("ZalleviaEntities"))
    End Sub

    <Fact>
    Public Sub StoredPermissionsDecideWhereTheLicenceRestrictsNothing()
        ' No licence is loaded in this process, so the licence manager restricts no entity action;
        ' database/ZalleviaEntities.sql grants user 1 everything on Applications and user 2 nothing.
        Dim perms As EntityPermissions = mApp.GetEntityPermissions("Applications")
        ' Every permission kind is checked, so one missing grant fails the test.
        For Each p As EntityPermissionType In New EntityPermissionType() {perms.Read, perms.Create, perms.Edit, perms.Delete, perms.Merge, perms.ObjectViewer, perms.AllowInPlaceEditing}
            Assert.Equal(EntityPermissionType.Allow, p)
        Next
        Dim cred As UserCredentials = mApp.UserCredentials
        ' These are the same server, databases, login, password and culture, with user ID 2.
        Dim other As New UserCredentials(cred.Server, cred.UsersDatabase, cred.EntitiesDatabase, False, 2, cred.SQLLogin, cred.Password, Nothing, False, cred.CultureID, False)
        ' A separate application object is built, so the permissions are requested under user 2's
        ' credentials.
        perms = New ZalleviaApplication(other).GetEntityPermissions("Applications")
        For Each p As EntityPermissionType In New EntityPermissionType() {perms.Read, perms.Create, perms.Edit, perms.Delete, perms.Merge, perms.ObjectViewer, perms.AllowInPlaceEditing}
            Assert.Equal(EntityPermissionType.Deny, p)
        Next
        ' With no find plug-in the entity's find is the generic find, which user 1 may use.
        Assert.Equal("Zallevia.Framework.Application.GenericFind", mApp.Entity("Applications").GetFindObject(FindMode.FindRecord).GetType().FullName)
    End Sub

    <Fact>
    Public Sub RecordNamesAndIDsAreLookedUpThroughTheBaseView()
        ' The record name is read through the entity's base view vwApplications, in the database
        ' named in the entity row.
        Assert.Equal("Service Desk", mApp.GetEntityRecordName("Applications", 2))
        Assert.Equal(2L, mApp.GetEntityRecordIDFromRecordName("Applications", "Service Desk"))
        ' A name that matches no record gives -1, not an exception.
        Assert.Equal(-1L, mApp.GetEntityRecordIDFromRecordName("Applications", "Payroll"))
        Assert.True(mApp.Entity("Applications").EntityRecordExists(1))
        Assert.False(mApp.Entity("Applications").EntityRecordExists(9))
        Assert.Equal(1L, mApp.GetEntityID("Applications"))
        Assert.Equal("Applications", mApp.GetEntityName(1))
        ' An unknown entity gives Nothing from Entity and -1 from GetEntityID.
        Assert.Null(mApp.Entity("Payroll Runs"))
        Assert.Equal(-1L, mApp.GetEntityID("Payroll Runs"))
    End Sub

    <Fact>
    Public Sub APlugInThatNamesOnlyItsAssemblyIsRefused()
        ' Asking for the entity object throws the missing-data exception. It carries the assembly
        ' name from the plug-in row and the plug-in kind that was requested.
        Dim missing = Assert.Throws(Of ZalleviaEntityPlugInMissingDataException)(Function() mApp.GetEntityObject("Applications", 2))
        Assert.Equal("ZalleviaApplicationsData", missing.AssemblyName)
        Assert.Equal(EntityPlugInType.Entity, missing.PlugInType)
        ' A type with no row gives a blank plug-in, which stands for the built-in default.
        Dim viewer As EntityPlugIn = mApp.GetEntityPlugIn("Applications", EntityPlugInType.Viewer, False)
        ' The blank plug-in reports the type Other, not the Viewer type that was asked for.
        Assert.Equal(EntityPlugInType.Other, viewer.PlugInType)
        Assert.Equal("", viewer.AssemblyName)
    End Sub
End Class
