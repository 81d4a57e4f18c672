Imports System.IO
Imports System.Reflection
Imports Xunit
Imports Zallevia.Framework.DataServices
Imports Zallevia.Framework.ObjectRepository

''' <summary>
''' The object repository (007) against the stand-in SQL Server and the stand-in of its Windows
''' service (stubs/WindowsHost). 007's only plain SQL is its two object metadata procedures; its other
''' calls name their procedures in hidden text, which the stand-in does not serve.
''' </summary>
<Collection("StandIn")>
Public Class ObjectRepositoryTests
    Private ReadOnly mServer As StandInFixture

    Public Sub New(ByVal Server As StandInFixture)
        mServer = Server
    End Sub

    Private Shared Sub Run(ByVal Data As DataAction, ByVal SQL As String, ByVal ParamArray NamesAndValues() As Object)
        Dim params As New List(Of IDataParameter)
        For i As Integer = 0 To NamesAndValues.Length - 1 Step 2
            params.Add(Data.GetDataParameter(CStr(NamesAndValues(i)), NamesAndValues(i + 1)))
        Next
        Data.ExecuteNonQueryParametrized(SQL, CommandType.Text, params.ToArray())
    End Sub

    ''' <summary>An object whose file lies on the server share \\Location\Resource.</summary>
    Private Shared Sub AddObject(ByVal Data As DataAction, ByVal ID As Integer, ByVal LocalName As String, ByVal Folder As String, ByVal Location As String, ByVal Resource As String)
        Run(Data, "INSERT INTO ObjectRepositoryObjects (ID, Name, ObjectPackageID, Access, ObjectAccessMethodID, Bytes, LocalName, DownloadPath, ServerLocation, ServerResource)" &
            " VALUES (@ID, @Name, 1, 'FILE', 5, 5, @LocalName, @Folder, @Location, @Resource)",
            "@ID", ID, "@Name", LocalName, "@LocalName", LocalName, "@Folder", Folder, "@Location", Location, "@Resource", Resource)
    End Sub

    <Fact>
    Public Sub RetrieveObjectCopiesTheFileFromItsShareIntoTheCache()
        ' Zallevia user 0: the client looks up no per-user context, whose procedure is hidden.
        Dim creds As New UserCredentials("127.0.0.1," & mServer.Port, "ZalleviaUsers", "ZalleviaEntities", False, 0, StandInFixture.Login, StandInFixture.Password, Nothing, False, 1, False)
        Dim data As New DataAction(creds)
        Dim root As String = Path.Combine(Path.GetTempPath(), "objects-" & Guid.NewGuid().ToString("N"))
        Dim cache As String = Path.Combine(root, "cache")
        Dim resource As String = Guid.NewGuid().ToString("N") & ".txt"
        ' Off Windows the share \\<root without its leading slash>\resource is the file in root when
        ' MONO_IOMAP=all maps backslashes, as .ci/run sets it.
        Dim location As String = root.TrimStart("/"c)
        Dim share As String = "\\" & location & "\" & resource
        Directory.CreateDirectory(cache)
        File.WriteAllText(share, "hello")
        Try
            Run(data, "INSERT INTO ObjectPackages (ID, Name) VALUES (1, @Name)", "@Name", "Tools")
            AddObject(data, 71, "first.txt", cache, location, resource)
            Dim repository As New ZalleviaObjectRepository(creds)

            ' A local copy of the wrong size is replaced: metadata from the catalogue procedure.
            File.WriteAllText(cache & "\first.txt", "old")
            Assert.Equal(cache & "\first.txt", repository.RetrieveObject(71))
            Assert.Equal("hello", File.ReadAllText(cache & "\first.txt"))

            ' An object added after the catalogue was read comes from the single-object procedure.
            AddObject(data, 72, "second.txt", cache, location, resource)
            Assert.Equal(cache & "\second.txt", repository.RetrieveObject(72))
            Assert.Equal("hello", File.ReadAllText(cache & "\second.txt"))

            ' Once fetched, the cached file is returned without going to the share again.
            File.Delete(share)
            Assert.Equal(cache & "\first.txt", repository.RetrieveObject(71))
        Finally
            File.Delete(share)
            Directory.Delete(root, True)
        End Try
    End Sub

    <Fact>
    Public Sub ObjectFileBrowserOpensOverAFormAndCloses()
        ' Its public constructors first read the objects entity's metadata, whose SQL is hidden; the
        ' designer's constructor builds the same form with its resources.
        Dim browserType As Type = GetType(ZalleviaObjectRepository).Assembly.GetType("Zallevia.Framework.ObjectRepository.ObjectFileBrowser", True)
        Using owner As New Form()
            owner.Show()
            Dim browser As Form = CType(Activator.CreateInstance(browserType, True), Form)
            browser.Show(owner)
            Application.DoEvents()
            Assert.True(browser.Visible)
            Dim upButton As Button = CType(browserType.GetProperty("btnUp", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(browser, Nothing), Button)
            Assert.Equal(5, upButton.ImageList.Images.Count)
            browser.Close()
            Assert.True(browser.IsDisposed)
        End Using
    End Sub
End Class
