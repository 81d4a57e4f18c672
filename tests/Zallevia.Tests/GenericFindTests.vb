Imports System.Reflection
Imports System.Runtime.Serialization
Imports Xunit
Imports Zallevia.Framework.Application
Imports Zallevia.Framework.BusinessLogic
Imports Zallevia.Framework.DataServices

''' <summary>The find tests hand the shared metadata cache an entity of their own, so they run alone.</summary>
<CollectionDefinition("Find metadata", DisableParallelization:=True)>
Public Class FindMetadataCollection
End Class

''' <summary>
''' The generic find (003): the SQL that the quick search and the advanced find dialog build from
''' what the user enters. The entity metadata is handed to 010's cache as BusinessLogicTests does;
''' the entity attributes, which 001 reads from the database, are handed to the application object.
''' 003's hidden strings (its SQL keywords and operator phrases among them) go through its
''' StringShifter, which hands them back as they are: the tests check the plain parts of the SQL.
''' </summary>
<Collection("Find metadata")>
Public Class GenericFindTests

    Private Const Entity As String = "Accounts"
    Private Const Region As String = "Region = 'North'"

    ' Nothing listens on port 1, so any database read fails within a second. Culture 0 is the base
    ' language, whose texts need no database; a system administrator sees every field.
    Private Shared Function Credentials() As UserCredentials
        Dim cred As New UserCredentials("127.0.0.1,1", "Users", "Entities", False, 7, "zallevia", "secret", Nothing, False, 0, True)
        cred.ConnectionString = "Data Source=127.0.0.1,1;Initial Catalog=Entities;Connect Timeout=1"
        Return cred
    End Function

    ''' <summary>A column name of 010's metadata, through 010's own decoder.</summary>
    Private Shared Function Hidden(ByVal encoded As String) As String
        Dim decoder As Type = GetType(MetadataSingleton).Assembly.GetType("Zallevia.Framework.BusinessLogic.StringDecoder")
        Return CStr(decoder.GetMethod("Decode", BindingFlags.NonPublic Or BindingFlags.Static).Invoke(Nothing, New Object() {encoded}))
    End Function

    ''' <summary>A name 003 writes in shifted form, as 003 itself turns it into text.</summary>
    Private Shared Function Shifted(ByVal text As String) As String
        Dim shifter As Type = GetType(GenericFind).Assembly.GetType("Zallevia.Framework.Application.StringShifter")
        Return CStr(shifter.GetMethod("ShiftChars", BindingFlags.NonPublic Or BindingFlags.Static).Invoke(Nothing, New Object() {text}))
    End Function

    Private Shared Function FieldOf(ByVal target As Object, ByVal name As String) As FieldInfo
        Return target.GetType().GetField(name, BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Instance Or BindingFlags.Static)
    End Function

    Private Shared Sub Inject(ByVal target As Object, ByVal ParamArray namesAndValues() As Object)
        For i As Integer = 0 To namesAndValues.Length - 1 Step 2
            FieldOf(target, CStr(namesAndValues(i))).SetValue(target, namesAndValues(i + 1))
        Next
    End Sub

    Private Shared Function CallMember(ByVal target As Object, ByVal name As String, ByVal ParamArray args() As Object) As Object
        Try
            Return target.GetType().GetMethod(name, BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(target, args)
        Catch ex As TargetInvocationException
            System.Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(ex.InnerException).Throw()
            Throw
        End Try
    End Function

    Private Shared Function Columns(ByVal table As DataTable, ByVal type As Type, ByVal ParamArray names() As String) As DataTable
        For Each name As String In names
            table.Columns.Add(name, type)
        Next
        Return table
    End Function

    Private Shared Function Occurrences(ByVal text As String, ByVal part As String) As Integer
        Return (text.Length - text.Replace(part, "").Length) \ part.Length
    End Function

    ''' <summary>
    ''' Accounts (ID 7) in database Sales, view vwAccounts: the ID, the name field AccountName, Amount
    ''' and Region; and the full-text filters Notes and Contacts in database SalesFT.
    ''' </summary>
    Private Shared Sub LoadAccounts()
        Dim id As String = Hidden("ᒲᒭ"), name As String = Hidden("ᒷᓊᓖᓎ"), entityID As String = Hidden("ᒮᓗᓝᓒᓝᓢᒲᒭ")
        Dim all As String = Hidden("ᒪᒵᒵ")
        Dim ds As New ZalleviaDataSet()
        For i As Integer = 0 To 10
            ds.Tables.Add()
        Next
        Dim entities As DataTable = Columns(Columns(ds.Tables(0), GetType(Long), id, "ParentID"), GetType(String), name, "BaseView", "BaseDatabase", "DisplayName")
        Dim fields As DataTable = Columns(Columns(Columns(ds.Tables(1), GetType(Long), entityID, id, Hidden("ᒼᓎᓚᓞᓎᓗᓌᓎ")), GetType(String), name, Hidden("ᒭᓒᓜᓙᓕᓊᓢᒷᓊᓖᓎ"), Hidden("ᒼᒺᒵᒭᓊᓝᓊᒽᓢᓙᓎ"), Hidden("ᒪᓕᓕᓘᓠᓎᓍᒼᓎᓊᓛᓌᓑᒶᓎᓝᓑᓘᓍᓜ")), GetType(Boolean), Hidden("ᒲᓜᒷᓊᓖᓎᒯᓒᓎᓕᓍ"), Hidden("ᒼᓑᓘᓠᒲᓗᒯᓒᓗᓍ"))
        Dim filters As DataTable = Columns(Columns(ds.Tables(10), GetType(Long), entityID, id, "sequence"), GetType(String), name, "DisplayName", "indexedviewdatabase", "indexedview", "fulltextindexsearchfields", "relatedentityfields")
        entities.PrimaryKey = New DataColumn() {entities.Columns(name)}
        fields.PrimaryKey = New DataColumn() {fields.Columns(entityID), fields.Columns(name)}
        ds.Relations.Add(Hidden("ᒮᓗᓝᓒᓝᓢᒯᓒᓎᓕᓍᓜ"), entities.Columns(id), fields.Columns(entityID))
        ds.Relations.Add(Hidden("ᒮᓗᓝᓒᓝᓢᒯᓞᓕᓕᒽᓎᓡᓝᒲᓗᓍᓎᓡᒯᓒᓕᓝᓎᓛᓜ"), entities.Columns(id), filters.Columns(entityID))
        entities.Rows.Add(7L, 0L, Entity, "vwAccounts", "Sales", "Accounts")
        fields.Rows.Add(7L, 70L, 1L, "ID", "ID", "int", all, False, True)
        fields.Rows.Add(7L, 71L, 2L, "AccountName", "Account name", "nvarchar", all, True, True)
        fields.Rows.Add(7L, 72L, 3L, "Amount", "Amount", "money", all, False, True)
        fields.Rows.Add(7L, 73L, 4L, "Region", "Region", "nvarchar", all, False, False)
        filters.Rows.Add(7L, 90L, 10L, "Notes", "Notes", "SalesFT", "vwAccountNotes", "Notes", "ID")
        filters.Rows.Add(7L, 91L, 11L, "Contacts", "Contacts", "SalesFT", "vwContacts", "FirstName,LastName", "ID,OwnerID")
        Inject(MetadataSingleton.Instance, "m_tblMetadata", ds, "m_reloading", True)
    End Sub

    ''' <summary>
    ''' Gives the application object's Accounts the attributes, which it would read from the
    ''' database, as name and value pairs.
    ''' </summary>
    Private Shared Sub GiveAttributes(ByVal app As ZalleviaApplication, ByVal ParamArray namesAndValues() As String)
        Dim attributes As Object = FormatterServices.GetUninitializedObject(GetType(EntityAttributes))
        GetType(ZalleviaCollection).GetConstructor(Type.EmptyTypes).Invoke(attributes, Nothing)
        For i As Integer = 0 To namesAndValues.Length - 1 Step 2
            Dim attribute As Object = Activator.CreateInstance(GetType(EntityAttribute), BindingFlags.NonPublic Or BindingFlags.Instance, Nothing, New Object() {namesAndValues(i), namesAndValues(i + 1), "", False}, Nothing)
            CType(attributes, ZalleviaCollection).Add(attribute, namesAndValues(i))
        Next
        Inject(app.Entity(Entity), "mAttributes", attributes)
    End Sub

    ''' <summary>
    ''' The find of Accounts, holding what its Config keeps (Config itself first asks the database
    ''' for the user's permissions).
    ''' </summary>
    Private Shared Function FindOf(ByVal app As ZalleviaApplication, ByVal mode As FindMode) As GenericFind
        Dim find As New GenericFind()
        Inject(find, "m_UC", app.UserCredentials, "m_strEntity", Entity, "m_Mode", mode, "mobjApp", app,
               "mEntityMD", MetadataSingleton.Instance.EntityMetaData(Entity, app.UserCredentials))
        Return find
    End Function

    ''' <summary>The SQL of the quick find dialog in Search mode, the way GenericFind runs it.</summary>
    Private Shared Function QuickSearchSQL(ByVal searchText As String, ByVal hiddenFilter As String, ByVal ParamArray attributes() As String) As String
        LoadAccounts()
        Dim cred As UserCredentials = Credentials()
        Using dlg As New SimpleFindDialog()
            dlg.Config(FindOf(New ZalleviaApplication(cred), FindMode.FindShowSQLOnly), cred, Entity, FindMode.Search, hiddenFilter)
            ' The dialog and its search control read the attributes through the dialog's application.
            GiveAttributes(CType(FieldOf(dlg, "mAptApp").GetValue(dlg), ZalleviaApplication), attributes)
            CType(dlg.GetType().GetProperty("simpleSearchCtl", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(dlg), SimpleSearch).SearchText = searchText
            Assert.Equal(DialogResult.OK, dlg.ShowFindDialog(Nothing, True, False))
            Return dlg.SQL
        End Using
    End Function

#Region "Quick search (SimpleFindDialog and SimpleSearch)"

    <Fact>
    Public Sub QuickSearchLooksForEachTermInTheFieldsItsTypeFits()
        Dim sql As String = QuickSearchSQL("Acme 42", Region)

        ' Without search settings the ID and the name field are searched: the word only in the
        ' name, the number in both. Each field is named with its database and view.
        Assert.Equal(2, Occurrences(sql, "Sales..vwAccounts.AccountName "))
        Assert.Equal(1, Occurrences(sql, "Sales..vwAccounts.ID "))
        Assert.EndsWith(") AND (" & Region & ")", sql)
    End Sub

    <Fact>
    Public Sub QuickSearchJoinsTheFullTextFilterWithTheTermsAndMatchesNoFieldTheTermsDoNotFit()
        Dim searchXml As String = "<SearchXML><Field Name=""Amount"" SearchType=""Equals"" FilterType=""Field"" />" &
            "<Field Name=""Notes"" SearchType=""Contains"" FilterType=""" & Shifted("ᓏᓞᓕᓕᓝᓎᓡᓝᓒᓗᓍᓎᓡ") & """ /></SearchXML>"
        Dim sql As String = QuickSearchSQL("""New York"" O'Brien", "", "FindSearchXML", searchXml)

        ' The full-text index is named with its database and view; the terms, a quoted phrase kept
        ' whole, are joined by the wildcard with their quotes doubled.
        Dim join As Integer = sql.IndexOf("SalesFT..vwAccountNotes")
        Assert.True(join > 0, sql)
        Assert.True(sql.IndexOf("(""New York"")%(O''Brien)") > join, sql)
        ' Neither term is a number for Amount, so only the full-text matches remain.
        Assert.EndsWith("(1=0 OR [ftINDEX].[MATCH_COUNT] > 0)", sql)
    End Sub

    <Fact>
    Public Sub AQuickSearchWithoutTermsRunsWhenTheEntityRequiresNoFilter()
        Assert.Contains("vwAccounts", QuickSearchSQL("", "", "FindRequiresFilter", "N"))
    End Sub

#End Region

#Region "Advanced find dialog (FindDialog) and its full-text joins (GenericFind)"

    ' The dialog's condition rows cannot be filled here: their lists are keyed by names 003 keeps
    ' shifted, which Mono's culture rules compare as equal, so each list keeps one column of its
    ' table and the rows cannot be read back.

    <Fact>
    Public Sub AdvancedFindReturnsTheSqlOfTheTickedResultColumnsAndTheAdditionalFilter()
        LoadAccounts()
        Dim app As New ZalleviaApplication(Credentials())
        Using dlg As Form = CType(Activator.CreateInstance(GetType(GenericFind).Assembly.GetType("Zallevia.Framework.Application.FindDialog")), Form)
            CallMember(dlg, "Initialize", FindOf(app, FindMode.ReturnValue), app.UserCredentials, Entity, FindMode.ReturnValue, Region)
            CallMember(dlg, "InitResultGrid")
            ' The Fields tab lists the fields ticked as the find shows them; the user swaps Amount
            ' for Region.
            Dim fields As C1.Win.C1FlexGrid.C1FlexGrid = CType(dlg.GetType().GetProperty("flexField", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(dlg), C1.Win.C1FlexGrid.C1FlexGrid)
            For row As Integer = 1 To fields.Rows.Count - 1
                If CStr(fields(row, 2)) = "Amount" Then fields(row, 0) = False
                If CStr(fields(row, 2)) = "Region" Then fields(row, 0) = True
            Next
            CallMember(dlg, "ExecuteSearch")

            Assert.Equal(DialogResult.OK, dlg.DialogResult)
            Dim sql As String = CStr(CallMember(dlg, "GetSelectedName"))
            Assert.Contains("vwAccounts.AccountName", sql)
            Assert.Contains("vwAccounts.Region", sql)
            Assert.DoesNotContain("vwAccounts.Amount", sql)
            ' No condition row is filled, so the additional filter is the whole condition.
            Assert.EndsWith(Region, sql)
            Assert.False(sql.Contains("(" & Region))
        End Using
    End Sub

    <Fact>
    Public Sub FullTextJoinOfAFilterReadsOrAndNotAndTiesTheIndexToEachRelatedField()
        LoadAccounts()
        Dim find As GenericFind = FindOf(New ZalleviaApplication(Credentials()), FindMode.ReturnValue)
        ' As the dialog joins the filter of its row 2.
        Dim join As String = CStr(CallMember(find, "BuildFullTextFilter", "contacts", "", "smith OR O'Brien AND NOT jones", 2, True))

        Assert.Contains("SalesFT..vwContacts", join)
        Assert.Contains("(smith|O''Brien", join)
        Assert.Contains("!jones)", join)
        Assert.Contains("vwAccounts.ID OR ", join)
        Assert.EndsWith("vwAccounts.OwnerID)" & Environment.NewLine, join)
    End Sub

#End Region

End Class
