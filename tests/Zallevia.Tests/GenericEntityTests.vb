Imports System.Reflection
Imports Xunit
Imports Zallevia.Framework.Application
Imports Zallevia.Framework.BusinessLogic
Imports Zallevia.Framework.BusinessLogic.GenericEntity
Imports Zallevia.Framework.DataServices

''' <summary>
''' The generic entity (002, assembly MitaNex) as the application hands it out
''' (ZalleviaApplication.GetEntityObject), over the stand-in SQL Server: the entities GE Orders, its
''' extender GE Order Notes and its sub-type GE Order Lines of database/ZalleviaEntities.sql. Their
''' metadata is handed to 010's shared cache, hence the collection that runs alone. Names that 002
''' or 010 keep hidden go through their own decoders.
''' </summary>
<Collection("Find metadata")>
Public Class GenericEntityTests
    Implements IClassFixture(Of StandInFixture)

    Private Const Orders As String = "GE Orders", Notes As String = "GE Order Notes", Lines As String = "GE Order Lines"
    Private ReadOnly mApp As ZalleviaApplication

    Private Shared Function Hidden(ByVal encoded As String) As String
        Dim decoder As Type = GetType(MitaNex).Assembly.GetType("Zallevia.Framework.BusinessLogic.GenericEntity.StringDecoder")
        Return CStr(decoder.GetMethod("Decode", BindingFlags.NonPublic Or BindingFlags.Static).Invoke(Nothing, New Object() {encoded}))
    End Function

    Private Shared Function MetadataName(ByVal encoded As String) As String
        Dim decoder As Type = GetType(MetadataSingleton).Assembly.GetType("Zallevia.Framework.BusinessLogic.StringDecoder")
        Return CStr(decoder.GetMethod("Decode", BindingFlags.NonPublic Or BindingFlags.Static).Invoke(Nothing, New Object() {encoded}))
    End Function

    Private Shared Sub Inject(ByVal target As Object, ByVal ParamArray namesAndValues() As Object)
        For i As Integer = 0 To namesAndValues.Length - 1 Step 2
            target.GetType().GetField(CStr(namesAndValues(i)), BindingFlags.NonPublic Or BindingFlags.Instance Or BindingFlags.Static).SetValue(target, namesAndValues(i + 1))
        Next
    End Sub

    Public Sub New(ByVal StandIn As StandInFixture)
        Dim id As String = MetadataName("ᒲᒭ"), name As String = MetadataName("ᒷᓊᓖᓎ"), entityID As String = MetadataName("ᒮᓗᓝᓒᓝᓢᒲᒭ")
        Dim ds As New ZalleviaDataSet()
        For i As Integer = 0 To 10
            ds.Tables.Add()
        Next
        Dim entities As DataTable = ds.Tables(0), fields As DataTable = ds.Tables(1)
        For Each c As String In New String() {id, "ParentID"}
            entities.Columns.Add(c, GetType(Long))
        Next
        For Each c As String In New String() {name, "DisplayName", "BaseDatabase", "BaseTable", "BaseView", "spGetRecord", "spCreateRecord", "spUpdateRecord", "spDeleteRecord"}
            entities.Columns.Add(c, GetType(String))
        Next
        For Each c As String In New String() {entityID, id, MetadataName("ᒼᓎᓚᓞᓎᓗᓌᓎ"), MetadataName("ᒼᒺᒵᒯᓒᓎᓕᓍᒼᓒᓣᓎ")}
            fields.Columns.Add(c, GetType(Long))
        Next
        For Each c As String In New String() {name, MetadataName("ᒭᓒᓜᓙᓕᓊᓢᒷᓊᓖᓎ"), MetadataName("ᒼᒺᒵᒭᓊᓝᓊᒽᓢᓙᓎ"), MetadataName("ᒹᓊᓛᓊᓖᒷᓊᓖᓎ"),
                                              MetadataName("ᒹᓊᓛᓎᓗᓝᒵᓒᓗᓔᓎᓍᒿᓊᓕᓞᓎ"), MetadataName("ᒽᓎᓡᓝᒲᓗᓝᓎᓛᓙᓛᓎᓝᓊᓝᓒᓘᓗᒶᓘᓍᓎ"), MetadataName("ᒵᓒᓗᓔᒽᓢᓙᓎ")}
            fields.Columns.Add(c, GetType(String))
        Next
        For Each c As String In New String() {MetadataName("ᒲᓜᒷᓊᓖᓎᒯᓒᓎᓕᓍ"), MetadataName("ᒾᓙᓍᓊᓝᓎᓊᓋᓕᓎ"), MetadataName("ᒲᓗᒽᓊᓋᓕᓎ"), MetadataName("ᒼᒺᒵᒪᓕᓕᓘᓠᒷᓞᓕᓕ")}
            fields.Columns.Add(c, GetType(Boolean))
        Next
        entities.PrimaryKey = New DataColumn() {entities.Columns(name)}
        fields.PrimaryKey = New DataColumn() {fields.Columns(entityID), fields.Columns(name)}
        ds.Relations.Add(MetadataName("ᒮᓗᓝᓒᓝᓢᒯᓒᓎᓕᓍᓜ"), entities.Columns(id), fields.Columns(entityID))
        ' Columns: entity, ID, sequence, size, name, display name, SQL type, parameter, parent link,
        ' text mode, link type, name field, updateable, in table, allows null.
        entities.Rows.Add(21L, 0L, Orders, "Orders", "ZalleviaEntities", "GEOrders", "vwGEOrders", "", ".dbo.spGEOrdersCreate", ".dbo.spGEOrdersUpdate", ".dbo.spGEOrdersDelete")
        fields.Rows.Add(21L, 210L, 1L, 8L, "ID", "ID", "bigint", "@ID", "", "", "", False, False, True, False)
        fields.Rows.Add(21L, 211L, 2L, 100L, "Title", "Title", "nvarchar", "@Title", "", "", "", True, True, True, False)
        fields.Rows.Add(21L, 212L, 3L, 4L, "Qty", "Qty", "integer", "@Qty", "", "", "", False, True, True, True)
        entities.Rows.Add(22L, 0L, Notes, "Notes", "ZalleviaEntities", "GEOrderNotes", "vwGEOrderNotes", "", ".dbo.spGEOrderNotesCreate", "", "")
        fields.Rows.Add(22L, 220L, 1L, 8L, "ID", "ID", "bigint", "@ID", "", "", "", False, False, True, False)
        fields.Rows.Add(22L, 221L, 2L, 8L, "OrderID", "Order", "bigint", "@OrderID", "PK", "", "", False, True, True, False)
        fields.Rows.Add(22L, 222L, 3L, 200L, "Note", "Note", "nvarchar", "@Note", "", "", "", True, True, True, True)
        entities.Rows.Add(23L, 0L, Lines, "Lines", "ZalleviaEntities", "GEOrderLines", "vwGEOrderLines", "", "", "", "")
        fields.Rows.Add(23L, 230L, 1L, 8L, "ID", "ID", "bigint", "@ID", "", "", "", False, False, True, False)
        fields.Rows.Add(23L, 231L, 2L, 100L, "Item", "Item", "nvarchar", "@Item", "", "", "", True, True, True, False)
        fields.Rows.Add(23L, 232L, 3L, 4L, "Qty", "Qty", "integer", "@Qty", "", "", "", False, True, True, True)
        entities.Rows.Add(24L, 0L, "Topic Code Links", "Topic Code Links", "ZalleviaEntities", "TopicCodeLinks", "vwTopicCodeLinks", "", "", "", "")
        Inject(MetadataSingleton.Instance, "m_tblMetadata", ds, "m_reloading", True)
        mApp = New ZalleviaApplication(StandIn.Credentials("ZalleviaEntities"))

        ' GE Order Notes extends GE Orders, with no filter rule (the seed's vwExtenderEntityMetadata).
        Assert.NotNull(ExtenderEntityMetaDataCache.Instance(mApp.UserCredentials, True).Table)

        ' MitaNex reads the sub-types of an entity from a procedure it names in hidden text; it is
        ' made here under that name, over the table GESubTypes.
        Dim subTypeCall() As String = Hidden("ᒗᓍᓋᓘᒗᓜᓙᒰᓎᓝᒼᓞᓋᒽᓢᓙᓎᒮᓗᓝᓒᓝᓒᓎᓜᒉᒩᒮᓗᓝᓒᓝᓢᒲᒭᒦ").Substring(1).Split(" "c)
        Dim parameter As String = subTypeCall(1).TrimEnd("="c)
        Try
            Call New DataAction(mApp.UserCredentials).ExecuteNonQuery("CREATE PROCEDURE " & subTypeCall(0) & " " & parameter & " bigint AS SELECT Name FROM GESubTypes WHERE EntityID = " & parameter)
        Catch ex As ZalleviaDataException When ex.ErrorNumber = 2714
            ' made for an earlier test of this class
        End Try
    End Sub

    Private Function NewOrder(ByVal Title As String, ByVal Qty As Integer) As MitaNexBase
        Dim ge As MitaNexBase = mApp.GetEntityObject(Orders, -1)
        ge.SetValue("Title", Title)
        ge.SetValue("Qty", Qty)
        Return ge
    End Function

    Private Function OrderRows(ByVal Title As String) As DataTable
        Dim data As New DataAction(mApp.UserCredentials)
        Return data.GetDataTableParametrized("SELECT ID, Title, Qty FROM vwGEOrders WHERE Title = @Title", CommandType.Text, {data.GetDataParameter("@Title", Title)})
    End Function

    Private Shared Function UniqueTitle(ByVal Prefix As String) As String
        Return Prefix & " " & Guid.NewGuid().ToString("N").Substring(0, 8)
    End Function

#Region "Configuration and the XML form"

    <Fact>
    Public Sub TheApplicationHandsOutAConfiguredRecordWhoseXmlReadsBackIntoAnother()
        Dim ge As MitaNexBase = NewOrder("Fish & Chips <b>", 3)
        Assert.IsType(Of MitaNex)(ge)
        Assert.Equal(-1L, ge.RecordID)
        Assert.Equal(New String() {"Title", "Qty"}, ge.Fields.Cast(Of ZalleviaDataFieldBase)().Select(Function(f) f.Name).ToArray())
        ' A one-letter field and a sub-type record go out and come back too.
        ge.SetAddValue("Q", "one letter")
        Dim line As MitaNexBase = ge.SubTypes(Lines).Add()
        line.SetValue("Item", "Chips")
        Dim xml As String = ge.GetObjectData(False)

        Dim copy As MitaNexBase = mApp.GetEntityObject(Orders, -1)
        copy.Load(Hidden("ᓥ") & xml)

        Assert.Equal("Fish & Chips <b>", copy.GetValue("Title"))
        Assert.Equal("3", CStr(copy.GetValue("Qty")))
        Assert.Equal("one letter", copy.GetValue("Q"))
        Assert.Equal(1, copy.SubTypes(Lines).Count)
        Assert.Equal("Chips", copy.SubTypes(Lines)(0).GetValue("Item"))
    End Sub

    Private Shared Function XmlField(ByVal Name As String, ByVal Value As String) As String
        Return "<" & FieldWord & " " & NameWord & "=""" & Name & """>" & Value & "</" & FieldWord & ">"
    End Function

    <Fact>
    Public Sub AnUnknownSubTypeIsPassedOverAndMergedSubRecordsTheXmlLeavesOutRemain()
        Dim subTypeWord As String = Hidden("ᒼᒾᒫᒽᓂᒹᒮ")
        ' The records of a sub-type the entity does not know neither fill the order nor end it.
        Dim unknown As String = "<" & ObjectWord & ">" & XmlField("Title", "Kept") &
            "<" & subTypeWord & " " & NameWord & "=""No Such Lines""><" & ObjectWord & ">" & XmlField("Item", "Stray") & "</" & ObjectWord & "></" & subTypeWord & ">" &
            XmlField("Qty", "5") & "</" & ObjectWord & ">"
        Dim ge As MitaNexBase = mApp.GetEntityObject(Orders, -1)
        Assert.True(New XMLParser().LoadGEFromXMLString(unknown, ge))
        Assert.Equal("5", CStr(ge.GetValue("Qty")))
        Assert.True(ge.Fields.IndexOf("Item") < 0)

        ' Merged, the stored line the XML leaves out remains; the line it names takes its values.
        Dim order As MitaNexBase = mApp.GetEntityObject(Orders, -1)
        For Each id As Long In {71L, 72L}
            Dim line As MitaNexBase = order.SubTypes(Lines).Add()
            line.SetValue("Item", "Line " & id)
            GetType(MitaNexBase).GetMethod("SetRecordID", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(line, New Object() {id})
        Next
        Dim merge As String = "<" & ObjectWord & "><" & subTypeWord & " " & NameWord & "=""" & Lines & """><" & ObjectWord & " " & Hidden("ᒲᒭ") & "=""71"">" &
            XmlField("Qty", "9") & "</" & ObjectWord & "></" & subTypeWord & "></" & ObjectWord & ">"
        Assert.True(New XMLParser().LoadGEFromXMLString(merge, order, True))
        Assert.Equal(2, order.SubTypes(Lines).Count)
        Assert.Equal("9", CStr(order.SubTypes(Lines)(0).GetValue("Qty")))
    End Sub

#End Region

#Region "The legacy text form"

    ' The pieces of the legacy text form, as the token reader knows them.
    Private Shared ReadOnly Open As String = Hidden("ᒥ"), Close As String = Hidden("ᒧ"), Slash As String = Hidden("ᒘ"), Eq As String = Hidden("ᒦ")
    Private Shared ReadOnly ObjectWord As String = Hidden("ᒸᒫᒳᒮᒬᒽ"), FieldWord As String = Hidden("ᒯᒲᒮᒵᒭ"), NameWord As String = Hidden("ᒷᒪᒶᒮ")

    Private Shared Function LegacyField(ByVal Name As String, ByVal Value As String) As String
        Return Open & FieldWord & " " & NameWord & Eq & Name & Close & Value & Open & Slash & FieldWord & Close & vbCrLf
    End Function

    <Fact>
    Public Sub LegacyTextIsReadWhenTheTextIsNoXml()
        ' Values are taken as they stand: spaces kept, an opening symbol or an ampersand inside a
        ' value does not end it, and an empty value gives an empty text.
        Dim text As String = Open & ObjectWord & " " & Hidden("ᒬᒵᒪᒼᒼ") & Eq & "Orders " & Hidden("ᒲᒭ") & Eq & "5 " & Hidden("ᒿᒮᒻᒼᒲᒸᒷ") & Eq & "3" & Close & vbCrLf &
            LegacyField("Title", "Fish & Chips " & Open & " 5") &
            LegacyField("Note", "  two words ") &
            LegacyField("Path", "a" & Slash & "b") &
            LegacyField("Qty", "") &
            Open & Slash & ObjectWord & Close & vbCrLf
        Dim ge As MitaNexBase = mApp.GetEntityObject(Orders, -1)

        Assert.True(New XMLParser().LoadGEFromXMLString(text, ge))

        Assert.Equal("Fish & Chips " & Open & " 5", ge.GetValue("Title"))
        Assert.Equal("  two words ", ge.GetValue("Note"))
        Assert.Equal("a" & Slash & "b", ge.GetValue("Path"))
        Assert.Equal("", ge.GetValue("Qty"))
        Assert.Equal(4, ge.Fields.Count)

        ' The version the object tag gives is kept by the parser.
        Dim parser As New LegacyParser()
        parser.InitParser(text)
        parser.RunParser(mApp.GetEntityObject(Orders, -1))
        Assert.Equal(3, parser.GetVersionNumber())
    End Sub

    <Fact>
    Public Sub LegacyKeywordsMatchWithoutRegardToCaseAndTheInputMayEndAtTheLastTag()
        ' Keywords in lower case and no line breaks; the text ends right after the object, so the
        ' reader must stop at the end of the input.
        Dim text As String = Open & ObjectWord.ToLowerInvariant() & Close &
            Open & FieldWord.ToLowerInvariant() & " " & NameWord.ToLowerInvariant() & Eq & "Qty" & Close & "12" & Open & Slash & FieldWord & Close &
            Open & Slash & ObjectWord & Close
        Dim ge As MitaNexBase = mApp.GetEntityObject(Orders, -1)

        Assert.True(New XMLParser().LoadGEFromXMLString(text, ge))

        Assert.Equal("12", ge.GetValue("Qty"))
        Assert.Equal(2, ge.Fields.Count)
    End Sub

#End Region

#Region "Copying fields"

    <Fact>
    Public Sub CloneMakesTheFieldsCopiesOfTheSource()
        ' Fields the source lacks are removed, whatever their place; the others take its values.
        Dim source As MitaNexBase = NewOrder("Source", 1)
        Dim target As MitaNexBase = mApp.GetEntityObject(Orders, -1)
        target.SetAddValue("X", "gone")
        target.SetAddValue("Y", "gone too")

        target.Clone(source)

        Assert.Equal(New String() {"Title", "Qty"}, target.Fields.Cast(Of ZalleviaDataFieldBase)().Select(Function(f) f.Name).ToArray())
        Assert.Equal("Source", target.GetValue("Title"))
    End Sub

#End Region

#Region "Save, load and delete"

    <Fact>
    Public Sub SaveCreatesTheRecordAndRefusesATitleTakenAlready()
        Dim title As String = UniqueTitle("Created")
        Dim ge As MitaNexBase = NewOrder(title, 4)
        Dim errorString As String = ""
        ' Other applications hear of the new record as an addition.
        Dim heard As New List(Of String)
        Dim listener As New ZalleviaMessage()
        listener.AddFilter("ZALLEVIA." & Orders)
        AddHandler listener.MessageReceived, Sub(filter, text) heard.Add(text)
        mApp.GlobalMessageCoordinator.RegisterListener(listener)
        Assert.True(ge.Save(False, errorString, ""), ge.LastError)
        Assert.Equal({"ADD." & ge.RecordID & "." & title}, heard)

        Dim rows As DataTable = OrderRows(title)
        Assert.Equal(1, rows.Rows.Count)
        Assert.Equal(ge.RecordID, CLng(rows.Rows(0)("ID")))
        Assert.Equal(4, CInt(rows.Rows(0)("Qty")))
        Assert.False(ge.IsDirty)

        ' The unique title makes the server refuse the second record: the data layer reports it as
        ' a unique key violation, whose message the record keeps as it is, and the record stays new.
        Dim twin As MitaNexBase = NewOrder(title, 5)
        errorString = ""
        Assert.False(twin.Save(False, errorString, ""))
        Assert.StartsWith("Violation of", twin.LastError)
        Assert.Equal(twin.LastError, errorString)
        Assert.Equal(-1L, twin.RecordID)
        Assert.Equal(1, OrderRows(title).Rows.Count)
    End Sub

    <Fact>
    Public Sub SaveWithoutCreatePermissionNamesTheOperationAndTheEntity()
        ' User 2 has no rights on GE Orders.
        Dim cred As UserCredentials = mApp.UserCredentials
        Dim other As New UserCredentials(cred.Server, cred.UsersDatabase, cred.EntitiesDatabase, False, 2, cred.SQLLogin, cred.Password, Nothing, False, cred.CultureID, False)
        Dim ge As MitaNexBase = New ZalleviaApplication(other).GetEntityObject(Orders, -1)
        ge.SetValue("Title", UniqueTitle("Refused"))

        Assert.False(ge.Save(False, "", ""))
        Assert.Equal(GEConstants.PermissionDeniedRecordMessage("Create", Orders), ge.LastError)
    End Sub

    <Fact>
    Public Sub ARecordLoadedFromItsRowIsStoredAndDeletingItIsUndoneWhenALaterStepFails()
        Dim title As String = UniqueTitle("Loaded")
        Assert.True(NewOrder(title, 6).Save())
        Dim ge As MitaNexBase = mApp.GetEntityObject(Orders, -1)

        ge.Load(OrderRows(title).Rows(0))

        Assert.True(ge.RecordID > 0)
        Assert.Equal(title, ge.GetValue("Title"))
        Assert.False(ge.IsDirty)
        ' Saving a change first asks for the record's latest version, through a procedure named in
        ' hidden text, which the stand-in does not serve.
        ge.SetValue("Qty", 7)
        Assert.Throws(Of ZalleviaDataException)(Function() ge.Save(False, "", ""))
        ' The record's delete runs in a transaction; the clean-up of its topic code links comes
        ' after it and fails here (the stand-in serves no hidden procedure), so the delete is rolled
        ' back.
        Assert.False(ge.Delete())
        Assert.NotEqual("", ge.LastError)
        Assert.Equal(1, OrderRows(title).Rows.Count)
    End Sub

#End Region

#Region "Duplicate check"

    ''' <summary>The duplicate check plug-in of GE Orders in the duplicate test: every record has possible duplicates.</summary>
    Public Class PossibleDuplicates
        Implements IZalleviaDuplicateCheck

        Public Shared Found As Long()

        Public Function CheckForDuplicates(ByVal GE As MitaNexBase, ByRef DuplicateIDs() As Long) As DuplicateCheckResult Implements IZalleviaDuplicateCheck.CheckForDuplicates
            DuplicateIDs = Found
            Return DuplicateCheckResult.DupeCheck_OK
        End Function

        Public ReadOnly Property DuplicateMessageObject() As IZalleviaDuplicateMessage Implements IZalleviaDuplicateCheck.DuplicateMessageObject
            Get
                Return Nothing
            End Get
        End Property
    End Class

    <Fact>
    Public Sub PossibleDuplicatesAreShownAndTheUserMaySaveAnyway()
        Dim first As MitaNexBase = NewOrder(UniqueTitle("Original"), 1)
        Assert.True(first.Save())
        PossibleDuplicates.Found = {first.RecordID}
        Dim data As New DataAction(mApp.UserCredentials)
        data.ExecuteNonQuery("INSERT INTO EntityPlugIns (ID, EntityID, PlugInTypeID, PlugInTypeName, AssemblyName, ClassName) VALUES (210, 21, 3, 'Duplicate Check', '" &
                             GetType(PossibleDuplicates).Assembly.GetName().Name & "', '" & GetType(PossibleDuplicates).FullName & "')")
        ' The user answers the duplicate message with Save Record, and closes the message that
        ' follows.
        Dim shown As New List(Of String)
        Dim answer As New Timer With {.Interval = 50}
        AddHandler answer.Tick, Sub()
                                    For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
                                        If Not f.Modal Then Continue For
                                        shown.Add(f.Text)
                                        If TypeOf f Is DuplicateMessageForm Then
                                            CType(f.Controls.Find("btnSaveRecord", False)(0), Button).PerformClick()
                                        Else
                                            f.Close()
                                        End If
                                    Next
                                End Sub
        Try
            answer.Start()
            Dim title As String = UniqueTitle("Twin")
            Dim twin As MitaNexBase = NewOrder(title, 2)

            Assert.False(twin.Save(True))

            ' Saved anyway, the record is written; the possible duplicates are then noted by a
            ' procedure named in hidden text, which the stand-in does not serve, so the whole save
            ' is rolled back.
            Assert.Equal("Orders Duplicate Check", shown(0))
            Assert.Equal(GEConstants.LogDuplicatesFailureMessage(Orders), twin.LastError)
            Assert.Equal(-1L, twin.RecordID)
            Assert.Equal(0, OrderRows(title).Rows.Count)
        Finally
            answer.Stop()
            data.ExecuteNonQuery("DELETE FROM EntityPlugIns WHERE ID = 210")
        End Try
    End Sub

#End Region

#Region "Transactions"

    <Fact>
    Public Sub ASaveInsideATransactionIsKeptByCommitAndUndoneByRollback()
        Dim kept As String = UniqueTitle("Kept"), undone As String = UniqueTitle("Undone")
        Dim ge As MitaNexBase = NewOrder(kept, 1)
        Dim tx As String = ge.BeginTransaction()
        Assert.NotEqual("", tx)
        Assert.True(ge.Save(False))
        Assert.Equal(tx, ge.CurrentTransactionID)
        Assert.True(ge.CommitTransaction())
        Assert.Equal("", ge.CurrentTransactionID)
        Assert.Equal(1, OrderRows(kept).Rows.Count)

        Dim other As MitaNexBase = NewOrder(undone, 2)
        other.BeginTransaction()
        Assert.True(other.Save(False))
        Assert.True(other.RecordID > 0)
        other.RollbackTransaction()
        ' The row is gone, and the object is the new record it was before, with its values.
        Assert.Equal(0, OrderRows(undone).Rows.Count)
        Assert.Equal(-1L, other.RecordID)
        Assert.Equal(undone, other.GetValue("Title"))
        Assert.Equal("", other.CurrentTransactionID)
    End Sub

#End Region

#Region "Extenders"

    <Fact>
    Public Sub AnExtenderRecordIsSavedWithItsParentAndLinkedToIt()
        Dim ge As MitaNexBase = NewOrder(UniqueTitle("Extended"), 1)
        Assert.Equal(1, ge.ExtenderObjects.Count)
        Dim extender As MitaNexBase = ge.ExtenderObjects(0).ExtenderGE
        Assert.Equal(Notes, extender.EntityName)
        extender.SetValue("Note", "deliver before noon")

        Assert.True(ge.Save(False), ge.LastError)

        Dim data As New DataAction(mApp.UserCredentials)
        Assert.Equal("deliver before noon", data.ExecuteScalar("SELECT Note FROM vwGEOrderNotes WHERE OrderID = " & ge.RecordID))
        Assert.True(extender.RecordID > 0)
    End Sub

#End Region

#Region "Sub-types"

    <Fact>
    Public Sub SubTypeRecordsAreFoundWithTheSearchDialogsComparisonsAndSorted()
        Dim orderLines As ZalleviaSubTypeBase = mApp.GetEntityObject(Orders, -1).SubTypes(Lines)
        For Each item As String In New String() {"Chips", "Fish", "Mushy peas"}
            Dim line As MitaNexBase = orderLines.Add()
            line.SetValue("Item", item)
            line.SetValue("Qty", item.Length)
        Next
        Dim position As Integer

        ' The search dialog hands back its own names for the comparisons (Starts With is Like,
        ' [ ] is Contains); the sub-type searches with them.
        Assert.True(orderLines.FindPosition("Item", "fi", ZalleviaCompare.Like, position, True))
        Assert.Equal(1, position)
        Assert.True(orderLines.FindPosition("Item", "peas", ZalleviaCompare.Contains, position))
        Assert.Equal(2, position)
        Assert.True(orderLines.FindPosition("Qty", "5", ZalleviaCompare.GreaterThan, position))
        Assert.Equal(2, position)

        orderLines.Sort("Qty", ZalleviaSortDirection.adDescending)
        Assert.Equal(New String() {"Mushy peas", "Chips", "Fish"}, orderLines.Cast(Of MitaNexBase)().Select(Function(l) CStr(l.GetValue("Item"))).ToArray())
    End Sub

#End Region

End Class
