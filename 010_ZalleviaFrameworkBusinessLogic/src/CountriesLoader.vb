Imports Zallevia.Framework.DataServices

''' <summary>
''' Encapsulates logic for loading countries metadata
''' </summary>
''' <remarks>This class is not intended for direct instantiation. Instead use 
''' CountryMetadataSingleton
''' </remarks>
''' <exclude/>
Friend NotInheritable Class CountriesLoader

    Friend Function LoadCountriesMetadata(ByVal UserCredentials As UserCredentials) As DataTable
        Try
            Dim da As New DataAction(UserCredentials)
            ' The database name goes into the three-part object name as is, without brackets or
            ' escaping.
            Dim SQL As String = "SELECT * FROM " & UserCredentials.EntitiesDatabase & ".dbo.vwCountries"

            Dim zalleviaCountries As DataTable = da.GetDataTable(SQL)
            Dim PrimaryKeysData(0) As DataColumn
            ' The key on ID allows Rows.Find. It also rejects a result with duplicate or null IDs.
            PrimaryKeysData(0) = zalleviaCountries.Columns("ID")
            zalleviaCountries.PrimaryKey = PrimaryKeysData
            Return zalleviaCountries
        Catch ex As Exception
            ' Rethrown unchanged so LoadTable's Finally still runs and its caller sees the
            ' original error.
            Throw 'This will be caught by the caller of CountryMetadataSingleton.LoadTable
        End Try
    End Function
End Class
