Imports System.Data.SqlClient
Imports System.IO
Imports SqlServerStandIn
Imports Xunit
Imports Zallevia.Framework.DataServices

' The framework keeps process-wide state (metadata caches, the object repository's DatabaseContext,
' the licence singleton), so test classes run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The stand-in SQL Server (stubs/SqlServerStandIn) started in this process on a free port, with a
''' fresh data directory and the schema files of database/. One server serves every fixture of the
''' run; the last fixture disposed stops it.
''' </summary>
Public Class StandInFixture
    Implements IDisposable

    Public Const Login As String = "zallevia"
    Public Const Password As String = "Zallevia-Test-1"
    Private Shared mUsers As Integer
    Private Shared mPort As Integer
    Private Shared ReadOnly DataDir As String = Path.Combine(Path.GetTempPath(), "standin-" & Guid.NewGuid().ToString("N"))

    Public Sub New()
        SyncLock GetType(StandInFixture)
            If mUsers = 0 Then
                Dim dir = New DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory)
                Do Until dir Is Nothing OrElse File.Exists(Path.Combine(dir.FullName, "database", "master.sql"))
                    dir = dir.Parent
                Loop
                If dir Is Nothing Then Throw New DirectoryNotFoundException("database/master.sql was not found above the test assembly.")
                mPort = StandInServer.Start(0, DataDir, Path.Combine(dir.FullName, "database"))
            End If
            mUsers += 1
        End SyncLock
    End Sub

    Public ReadOnly Property Port() As Integer
        Get
            Return mPort
        End Get
    End Property

    ''' <summary>Credentials of the SQL login on the stand-in, with this entities database (and culture).</summary>
    Public Function Credentials(ByVal EntitiesDatabase As String, Optional ByVal CultureID As Long = 1) As UserCredentials
        Return New UserCredentials("127.0.0.1," & Port, "ZalleviaUsers", EntitiesDatabase, False, 1, Login, Password, Nothing, False, CultureID, False)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        SyncLock GetType(StandInFixture)
            mUsers -= 1
            If mUsers > 0 Then Return
            SqlConnection.ClearAllPools()
            StandInServer.Stop()
            Try
                Directory.Delete(DataDir, True)
            Catch ex As IOException
            End Try
        End SyncLock
    End Sub
End Class

<CollectionDefinition("StandIn")>
Public Class StandInCollection
    Implements ICollectionFixture(Of StandInFixture)
End Class
