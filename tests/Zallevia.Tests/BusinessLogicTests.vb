Imports System.Reflection
Imports Xunit
Imports Zallevia.Framework.BusinessLogic
Imports Zallevia.Framework.DataServices

''' <summary>
''' 010's caches. The culture strings and extender entities are read from the stand-in SQL Server;
''' the entity metadata (whose procedure is hidden) and the countries are handed the tables their
''' loaders would have built. Names that 010 keeps hidden go through 010's own StringDecoder.
''' </summary>
<Collection("StandIn")>
Public Class BusinessLogicTests

    ''' <summary>
    ''' This fixture is shared across the StandIn collection and supplies credentials for the
    ''' database-backed tests.
    ''' </summary>
    Private ReadOnly Server As StandInFixture

    Public Sub New(ByVal Server As StandInFixture)
        Me.Server = Server
    End Sub

    ' Nothing listens on port 1, so any database read fails within a second.
    Private Shared Function Credentials(ByVal CultureID As Long) As UserCredentials
        ' Only the culture ID varies between calls; user ID 7 and the other arguments are fixed.
        Dim cred As New UserCredentials("127.0.0.1,1", "Users", "Entities", False, 7, "zallevia", "secret", Nothing, False, CultureID, False)
        ' Setting the connection string after construction replaces whatever the constructor
        ' built. Connect Timeout is given in seconds.
        cred.ConnectionString = "Data Source=127.0.0.1,1;Initial Catalog=Entities;Connect Timeout=1"
        Return cred
    End Function

    Private Shared Function Hidden(ByVal encoded As String) As String
        Dim decoder As Type = GetType(MetadataSingleton).Assembly.GetType("Zallevia.Framework.BusinessLogic.StringDecoder")
        ' Decode is non-public and static; the target is Nothing, and the encoded name is passed
        ' as the only argument.
        Return CStr(decoder.GetMethod("Decode", BindingFlags.NonPublic Or BindingFlags.Static).Invoke(Nothing, New Object() {encoded}))
    End Function

    Private Shared Sub Inject(ByVal target As Object, ByVal ParamArray namesAndValues() As Object)
        For i As Integer = 0 To namesAndValues.Length - 1 Step 2
            ' Arguments come in pairs of name and value, so an odd count fails at namesAndValues(i
            ' + 1). The flags include static fields, and SetValue ignores the target object for
            ' those.
            target.GetType().GetField(CStr(namesAndValues(i)), BindingFlags.NonPublic Or BindingFlags.Instance Or BindingFlags.Static).SetValue(target, namesAndValues(i + 1))
        Next
    End Sub

    ''' <summary>
    ''' The helper adds columns of one type and returns the same table, so nested calls add one
    ''' type's columns and then another's.
    ''' </summary>
    Private Shared Function Columns(ByVal table As DataTable, ByVal type As Type, ByVal ParamArray names() As String) As DataTable
        For Each name As String In names
            table.Columns.Add(name, type)
        Next
        Return table
    End Function

    <Fact>
    Public Sub EntityMetadataGivesFieldsBaseViewsAndFiltersByNameAndID()
        Dim id As String = Hidden("ᒲᒭ"), name As String = Hidden("ᒷᓊᓖᓎ"), entityID As String = Hidden("ᒮᓗᓝᓒᓝᓢᒲᒭ")
        Dim viewID As String = Hidden("ᒮᓗᓝᓒᓝᓢᒫᓊᓜᓎᒿᓒᓎᓠᒲᒭ")
        Dim ds As New ZalleviaDataSet()
        For i As Integer = 0 To 10
            ds.Tables.Add()
        Next
        ' The Long columns are added first and the String columns after, which fixes the order of
        ' values in the Rows.Add calls below.
        Dim entities As DataTable = Columns(Columns(ds.Tables(0), GetType(Long), id, "ParentID"), GetType(String), name, "BaseView")
        Dim fields As DataTable = Columns(Columns(ds.Tables(1), GetType(Long), entityID, id), GetType(String), name, Hidden("ᒭᓒᓜᓙᓕᓊᓢᒷᓊᓖᓎ"))
        ' Table indexes 4, 5 and 10 hold views, view fields and full-text filters. The other
        ' tables besides 0 and 1 stay empty.
        Dim views As DataTable = Columns(Columns(ds.Tables(4), GetType(Long), entityID, id), GetType(String), name, "BaseView")
        Dim viewFields As DataTable = Columns(Columns(ds.Tables(5), GetType(Long), viewID), GetType(String), name)
        Dim filters As DataTable = Columns(Columns(ds.Tables(10), GetType(Long), entityID, id), GetType(String), name)
        entities.PrimaryKey = New DataColumn() {entities.Columns(name)}
        fields.PrimaryKey = New DataColumn() {fields.Columns(entityID), fields.Columns(name)}
        ds.Relations.Add(Hidden("ᒮᓗᓝᓒᓝᓢᒯᓒᓎᓕᓍᓜ"), entities.Columns(id), fields.Columns(entityID))
        ds.Relations.Add(Hidden("ᒮᓗᓝᓒᓝᓢᒫᓊᓜᓎᒿᓒᓎᓠᓜ"), entities.Columns(id), views.Columns(entityID))
        ds.Relations.Add(Hidden("ᒮᓗᓝᓒᓝᓢᒫᓊᓜᓎᒿᓒᓎᓠᒯᓒᓎᓕᓍᓜ"), views.Columns(id), viewFields.Columns(viewID))
        ds.Relations.Add(Hidden("ᒮᓗᓝᓒᓝᓢᒯᓞᓕᓕᒽᓎᓡᓝᒲᓗᓍᓎᓡᒯᓒᓕᓝᓎᓛᓜ"), entities.Columns(id), filters.Columns(entityID))
        entities.Rows.Add(7L, 0L, "Accounts", "vwAccounts")
        entities.Rows.Add(8L, 0L, "Sales Orders", "vwSalesOrders")
        fields.Rows.Add(7L, 70L, "AccountName", "Account name")
        fields.Rows.Add(7L, 71L, "Region", "Region")
        fields.Rows.Add(8L, 80L, "AccountName", "Ordering account")
        views.Rows.Add(7L, 700L, "Europe", "vwAccountsEurope")
        viewFields.Rows.Add(700L, "Region")
        filters.Rows.Add(7L, 900L, "By region")
        ' Both private fields of the shared instance are set in one call.
        Inject(MetadataSingleton.Instance, "m_tblMetadata", ds, "m_reloading", True)

        Dim accounts As EntityLevelMetaData = MetadataSingleton.Instance.EntityMetaData("Accounts", Credentials(1))
        ' Only Accounts' own two fields are counted; the AccountName row of entity 8 belongs to
        ' Sales Orders.
        Assert.Equal(2, accounts.Fields.Count)
        Assert.Equal("Account name", accounts.Fields("AccountName").DisplayName)
        ' The base view is looked up in upper case, so ItemByBaseView is expected to ignore case.
        Dim europe As EntityBaseViewMetaData = accounts.BaseViews.ItemByBaseView("VWACCOUNTSEUROPE")
        Assert.Equal("Europe", europe.Name)
        ' The view's field comes from the viewFields row with view ID 700, reached through the
        ' relation on views.ID.
        Assert.Equal("Region", europe.Fields(0).Name)
        Assert.Equal(1, accounts.FullTextIndexFilters.Count)
        ' A non-breaking space in the asked name matches the stored space.
        Dim orders As EntityLevelMetaData = MetadataSingleton.Instance.EntityMetaData("Sales" & Chr(160) & "Orders", Credentials(1))
        ' The same field name under entity 8 has its own display name, so fields are kept per
        ' entity.
        Assert.Equal("Ordering account", orders.Fields("AccountName").DisplayName)
        ' The look-up by the numeric ID 8 reaches the same entity as the look-up by name.
        Assert.Equal("vwSalesOrders", MetadataSingleton.Instance.EntityMetaData(8L, Credentials(1)).BaseView)
    End Sub

    <Fact>
    Public Sub CultureStringsAreReadFromTheEntitiesDatabaseAndFallBackToTheBaseString()
        ' The two credentials differ only in the second argument.
        Dim french As UserCredentials = Server.Credentials("ZalleviaEntities", 2), german As UserCredentials = Server.Credentials("ZalleviaEntities", 3)
        ' The next look-up loads spGetCultureStringMetadata of database/ZalleviaEntities.sql.
        Assert.NotNull(CultureStringMetadataSingleton.Instance(True))

        ' This call passes a base string with a number, and the next passes a key with fallback
        ' text. Both give the same French text.
        Assert.Equal("Annuler", CultureUtility.GetCultureLocal("Cancel", 2, french))
        Assert.Equal("Annuler", CultureUtility.GetCultureLocal("Button.Cancel", "Cancel", french))
        ' Cancel and Close share a category.
        Assert.Equal("Fermer", CultureUtility.GetCultureLocal("Close", 2, french))
        ' When the key is stored, its culture text is returned and the fallback argument is not
        ' used.
        Assert.Equal("File", CultureUtility.GetCultureLocal("menu.file", "Any text", german))
        ' A key that is not stored returns the fallback text unchanged.
        Assert.Equal("Not stored", CultureUtility.GetCultureLocal("No.Such.String", "Not stored", french))
        ' A numeric string ID with an empty fallback resolves through the German credentials.
        Assert.Equal("Abbrechen", CultureUtility.GetCultureLocal(1, "", german))
        Assert.Equal("File", CultureUtility.GetDisplayNameWithCulture(2, 3, "File menu", german))
        ' An ID that is neither cached nor readable from the database keeps the display name.
        Assert.Equal("Shown name", CultureUtility.GetDisplayNameWithCulture(99, 2, "Shown name", french))
    End Sub

    <Fact>
    Public Sub CountriesAreLoadedAgainAfterALoadThatFailed()
        ' Instance(True) is called before the failing look-up.
        Assert.NotNull(CountryMetadataSingleton.Instance(True))
        ' ThrowsAny accepts any exception type. The first read goes to port 1 and fails.
        Assert.ThrowsAny(Of Exception)(Function() CountryMetadataSingleton.Instance.GetCountryName("NZ", Credentials(1)))

        ' The failed attempt must not leave the cache empty but marked loaded, because the next
        ' call with working credentials returns the country.
        Assert.Equal("New Zealand", CountryMetadataSingleton.Instance.GetCountryName("NZ", Server.Credentials("ZalleviaEntities")))
    End Sub

    <Fact>
    Public Sub CountriesAreFoundByTrimmedCodeWithoutRegardToCase()
        Dim countries As DataTable = Columns(Columns(New DataTable(), GetType(Long), "ID", "ZalleviaCountryID"), GetType(String), "ISOCode", "CountryName", "Country", "TelephoneCode")
        countries.PrimaryKey = New DataColumn() {countries.Columns("ID")}
        countries.Rows.Add(33L, 33L, "FR", "France", "France", "33")
        ' "DE " is stored with a trailing space, and the look-up with "de" below still finds it.
        countries.Rows.Add(49L, 49L, "DE ", "Germany", "Germany", "49")
        ' The table and the m_init flag are placed on the shared instance together.
        Inject(CountryMetadataSingleton.Instance, "countriesInternal", countries, "m_init", True)
        Dim cred As UserCredentials = Credentials(1)

        Assert.Equal(49L, CountryMetadataSingleton.Instance.GetZalleviaCountryIDFromISOCode("de", cred))
        Assert.Equal("Germany", CountryMetadataSingleton.Instance.CountryMetaData("DE", cred).Country)
        ' The reverse look-up from telephone code 33 gives France's ISO code.
        Assert.Equal("FR", CountryMetadataSingleton.Instance.GetISOCodeFromTelephoneCode("33", cred))
        ' Unknown codes give 0 for the ID and an empty name, not an exception.
        Assert.Equal(0L, CountryMetadataSingleton.Instance.GetZalleviaCountryIDFromISOCode("XX", cred))
        Assert.Equal("", CountryMetadataSingleton.Instance.GetCountryName("XX", cred))
    End Sub

    <Fact>
    Public Sub EveryExtenderEntityOfAnEntityIsReturned()
        Dim cache As ExtenderEntityMetaDataCache = ExtenderEntityMetaDataCache.Instance(Server.Credentials("ZalleviaEntities"), True)

        ' Assert.Equal on arrays compares order, so entity 1's extenders must come back as 31 and
        ' then 32.
        Assert.Equal(New Long() {31L, 32L}, cache.GetExtenderEntities(1).Select(Function(e) e.ExtenderEntityID).ToArray())
        ' Entity 9 gives an empty result; Assert.Empty would fail on Nothing.
        Assert.Empty(cache.GetExtenderEntities(9))
    End Sub
End Class
