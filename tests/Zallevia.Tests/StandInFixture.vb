Imports System.Data.SqlClient
Imports System.IO
Imports SqlServerStandIn
Imports Xunit
Imports Zallevia.Framework.DataServices

''' <summary>
''' The stand-in SQL Server (stubs/SqlServerStandIn) started in this process on a free port, with a
''' fresh data directory and the schema files of database/; stopped when the tests are done.
''' </summary>
Public Class StandInFixture
    Implements IDisposable

    Public Const Login As String = "zallevia"
    Public Const Password As String = "Zallevia-Test-1"
    Public ReadOnly Port As Integer
    Private ReadOnly DataDir As String = Path.Combine(Path.GetTempPath(), "standin-" & Guid.NewGuid().ToString("N"))

    Public Sub New()
        Dim dir = New DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory)
        Do Until dir Is Nothing OrElse File.Exists(Path.Combine(dir.FullName, "database", "master.sql"))
            dir = dir.Parent
        Loop
        If dir Is Nothing Then Throw New DirectoryNotFoundException("database/master.sql was not found above the test assembly.")
        Port = StandInServer.Start(0, DataDir, Path.Combine(dir.FullName, "database"))
    End Sub

    ''' <summary>Credentials of the SQL login on the stand-in, with this entities database.</summary>
    Public Function Credentials(ByVal EntitiesDatabase As String) As UserCredentials
        Return New UserCredentials("127.0.0.1," & Port, "ZalleviaUsers", EntitiesDatabase, False, 1, Login, Password, Nothing, False, 1, False)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        SqlConnection.ClearAllPools()
        StandInServer.Stop()
        Try
            Directory.Delete(DataDir, True)
        Catch ex As IOException
        End Try
    End Sub
End Class

<CollectionDefinition("StandIn")>
Public Class StandInCollection
    Implements ICollectionFixture(Of StandInFixture)
End Class
