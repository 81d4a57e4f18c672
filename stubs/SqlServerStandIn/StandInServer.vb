' A stand-in for SQL Server for tests and tries on this machine. It listens on a loopback port,
' speaks the TDS protocol that System.Data.SqlClient speaks, and runs every statement on SQLite
' (Mono.Data.Sqlite) after a few rewrites of plain T-SQL. It holds no canned answers.
'   mono SqlServerStandIn.exe --port 14330 --data /tmp/standin-data --schema database
' (the defaults: port 14330, data <temp>/standin-data, schema ./database).
' Databases are files <data>/<name>.db; a new one runs <schema>/<name>.sql; logins come from the
' logins table of master (database/master.sql).

Public Class StandInServer
    Private Shared Listener As TcpListener
    Private Shared ReadOnly Clients As New List(Of TcpClient)

    ''' <summary>Starts the server on 127.0.0.1 (port 0: any free port) and gives the port.</summary>
    Public Shared Function Start(port As Integer, dataDir As String, schemaDir As String) As Integer
        If Listener IsNot Nothing Then Throw New InvalidOperationException("The stand-in SQL Server is already running.")
        dataDir = Path.GetFullPath(dataDir)
        schemaDir = Path.GetFullPath(schemaDir)
        Directory.CreateDirectory(dataDir)
        Dim l As New TcpListener(IPAddress.Loopback, port)
        l.Start()
        Listener = l
        Dim accept As New Thread(Sub()
                                     Try
                                         Do
                                             Dim c = l.AcceptTcpClient()
                                             c.NoDelay = True
                                             SyncLock Clients
                                                 Clients.Add(c)
                                             End SyncLock
                                             Dim serve As New Thread(Sub()
                                                                         Call New TdsConnection(c, dataDir, schemaDir).Run()
                                                                         SyncLock Clients
                                                                             Clients.Remove(c)
                                                                         End SyncLock
                                                                     End Sub)
                                             serve.IsBackground = True
                                             serve.Start()
                                         Loop
                                     Catch ex As SocketException
                                     Catch ex As ObjectDisposedException
                                     End Try
                                 End Sub)
        accept.IsBackground = True
        accept.Start()
        Return CType(l.LocalEndpoint, IPEndPoint).Port
    End Function

    ''' <summary>Stops listening and closes the open connections.</summary>
    Public Shared Sub [Stop]()
        If Listener Is Nothing Then Return
        Listener.Stop()
        Listener = Nothing
        SyncLock Clients
            For Each c In Clients
                c.Close()
            Next
            Clients.Clear()
        End SyncLock
    End Sub

    Public Shared Sub Main(args As String())
        Dim port = 14330
        Dim data = Path.Combine(Path.GetTempPath(), "standin-data")
        Dim schema = "database"
        For i = 0 To args.Length - 2
            Select Case args(i)
                Case "--port" : port = CInt(args(i + 1))
                Case "--data" : data = args(i + 1)
                Case "--schema" : schema = args(i + 1)
            End Select
        Next
        port = Start(port, data, schema)
        Console.WriteLine("Stand-in SQL Server listening on 127.0.0.1," & port)
        Thread.Sleep(Timeout.Infinite)
    End Sub
End Class
