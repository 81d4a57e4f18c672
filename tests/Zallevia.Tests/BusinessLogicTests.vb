Imports System.Reflection
Imports System.Runtime.Serialization
Imports Xunit
Imports Zallevia.Framework.BusinessLogic
Imports Zallevia.Framework.DataServices

''' <summary>
''' 010's caches are loaded from a SQL Server; here each cache is handed the tables its loader would
''' have built. Names that 010 keeps hidden go through 010's own StringDecoder.
''' </summary>
Public Class BusinessLogicTests

    ' Nothing listens on port 1, so any database read fails within a second.
    Private Shared Function Credentials(ByVal CultureID As Long) As UserCredentials
        Dim cred As New UserCredentials("127.0.0.1,1", "Users", "Entities", False, 7, "zallevia", "secret", Nothing, False, CultureID, False)
        cred.ConnectionString = "Data Source=127.0.0.1,1;Initial Catalog=Entities;Connect Timeout=1"
        Return cred
    End Function

    Private Shared Function Hidden(ByVal encoded As String) As String
        Dim decoder As Type = GetType(MetadataSingleton).Assembly.GetType("Zallevia.Framework.BusinessLogic.StringDecoder")
        Return CStr(decoder.GetMethod("Decode", BindingFlags.NonPublic Or BindingFlags.Static).Invoke(Nothing, New Object() {encoded}))
    End Function

    Private Shared Sub Inject(ByVal target As Object, ByVal ParamArray namesAndValues() As Object)
        For i As Integer = 0 To namesAndValues.Length - 1 Step 2
            target.GetType().GetField(CStr(namesAndValues(i)), BindingFlags.NonPublic Or BindingFlags.Instance Or BindingFlags.Static).SetValue(target, namesAndValues(i + 1))
        Next
    End Sub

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
        Dim entities As DataTable = Columns(Columns(ds.Tables(0), GetType(Long), id, "ParentID"), GetType(String), name, "BaseView")
        Dim fields As DataTable = Columns(Columns(ds.Tables(1), GetType(Long), entityID, id), GetType(String), name, Hidden("ᒭᓒᓜᓙᓕᓊᓢᒷᓊᓖᓎ"))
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
        Inject(MetadataSingleton.Instance, "m_tblMetadata", ds, "m_reloading", True)

        Dim accounts As EntityLevelMetaData = MetadataSingleton.Instance.EntityMetaData("Accounts", Credentials(1))
        Assert.Equal(2, accounts.Fields.Count)
        Assert.Equal("Account name", accounts.Fields("AccountName").DisplayName)
        Dim europe As EntityBaseViewMetaData = accounts.BaseViews.ItemByBaseView("VWACCOUNTSEUROPE")
        Assert.Equal("Europe", europe.Name)
        Assert.Equal("Region", europe.Fields(0).Name)
        Assert.Equal(1, accounts.FullTextIndexFilters.Count)
        ' A non-breaking space in the asked name matches the stored space.
        Dim orders As EntityLevelMetaData = MetadataSingleton.Instance.EntityMetaData("Sales" & Chr(160) & "Orders", Credentials(1))
        Assert.Equal("Ordering account", orders.Fields("AccountName").DisplayName)
        Assert.Equal("vwSalesOrders", MetadataSingleton.Instance.EntityMetaData(8L, Credentials(1)).BaseView)
    End Sub

    <Fact>
    Public Sub CultureStringsFallBackToTheBaseString()
        Dim ds As New ZalleviaDataSet()
        Dim strings As DataTable = Columns(Columns(ds.Tables.Add(), GetType(Long), "ID", "CultureStringID"), GetType(String), "Name", "BaseString")
        Dim locals As DataTable = Columns(Columns(ds.Tables.Add(), GetType(Long), "CultureStringID", "CultureID"), GetType(String), "LocalString")
        strings.PrimaryKey = New DataColumn() {strings.Columns("CultureStringID")}
        ds.Relations.Add("CultureStringsMetaData_Locals", strings.Columns("CultureStringID"), locals.Columns("CultureStringID"))
        strings.Rows.Add(5L, 5L, "Greeting.Hello", "Hello")
        strings.Rows.Add(6L, 6L, "Button.Close", "Close")
        locals.Rows.Add(5L, 2L, "Bonjour")
        Inject(CultureStringMetadataSingleton.Instance, "m_tblMetadata", ds, "m_reloading", True,
               "m_tmpdvMetaData", New DataView(strings, "", "Name", DataViewRowState.CurrentRows))
        Dim french As UserCredentials = Credentials(2), german As UserCredentials = Credentials(3)

        Assert.Equal("Bonjour", CultureUtility.GetCultureLocal("Greeting.Hello", "Hello", french))
        Assert.Equal("Hello", CultureUtility.GetCultureLocal("greeting.hello", "Hi there", german))
        Assert.Equal("Not stored", CultureUtility.GetCultureLocal("No.Such.String", "Not stored", french))
        Assert.Equal("Bonjour", CultureUtility.GetCultureLocal(5, "", french))
        Assert.Equal("Close", CultureUtility.GetCultureLocal(6, "", french))
        Assert.Equal("Close", CultureUtility.GetDisplayNameWithCulture(6, 2, "Close button", french))
        ' An ID that is neither cached nor readable from the database keeps the display name.
        Assert.Equal("Shown name", CultureUtility.GetDisplayNameWithCulture(99, 2, "Shown name", french))
    End Sub

    <Fact>
    Public Sub CountriesAreFoundByTrimmedCodeWithoutRegardToCase()
        Dim countries As DataTable = Columns(Columns(New DataTable(), GetType(Long), "ID", "ZalleviaCountryID"), GetType(String), "ISOCode", "CountryName", "Country", "TelephoneCode")
        countries.PrimaryKey = New DataColumn() {countries.Columns("ID")}
        countries.Rows.Add(33L, 33L, "FR", "France", "France", "33")
        countries.Rows.Add(49L, 49L, "DE ", "Germany", "Germany", "49")
        Inject(CountryMetadataSingleton.Instance, "countriesInternal", countries, "m_init", True)
        Dim cred As UserCredentials = Credentials(1)

        Assert.Equal(49L, CountryMetadataSingleton.Instance.GetZalleviaCountryIDFromISOCode("de", cred))
        Assert.Equal("Germany", CountryMetadataSingleton.Instance.CountryMetaData("DE", cred).Country)
        Assert.Equal("FR", CountryMetadataSingleton.Instance.GetISOCodeFromTelephoneCode("33", cred))
        Assert.Equal(0L, CountryMetadataSingleton.Instance.GetZalleviaCountryIDFromISOCode("XX", cred))
        Assert.Equal("", CountryMetadataSingleton.Instance.GetCountryName("XX", cred))
    End Sub

    <Fact>
    Public Sub EveryExtenderEntityOfAnEntityIsReturned()
        Dim extenders As DataTable = Columns(New DataTable(), GetType(Long), "ZalleviaEntityID", "ZalleviaExtenderEntityID")
        extenders.Rows.Add(7L, 100L)
        extenders.Rows.Add(7L, 101L)
        extenders.Rows.Add(8L, 102L)
        Dim cache As ExtenderEntityMetaDataCache = CType(FormatterServices.GetUninitializedObject(GetType(ExtenderEntityMetaDataCache)), ExtenderEntityMetaDataCache)
        Inject(cache, "m_da", New DataAction(Credentials(1)), "m_dtExtenderEntityMetadata", extenders, "sm_objInstance", cache)

        Assert.Equal(New Long() {100L, 101L}, cache.GetExtenderEntities(7).Select(Function(e) e.ExtenderEntityID).ToArray())
        Assert.Empty(cache.GetExtenderEntities(9))
    End Sub
End Class
