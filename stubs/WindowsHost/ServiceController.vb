' Stand-in for the object repository's Windows service and the System.ServiceProcess
' ServiceController that commands it: Mono's ServiceController throws NotImplementedException off
' Windows. It is not the service's code. It has only the members 007's ServiceHelper calls, and it
' carries out the requests that 007's DatabaseContext.CommitChangesToCache writes into the
' temporary folder ("ObjectRepository-*.request", one value a line: the action, then its data).
'   - The service always counts as running; Start, Continue, Refresh and WaitForStatus do nothing.
'   - ExecuteCommand carries out every waiting request and deletes it, which ends the client's wait.
'   - Action 1 (commit a downloaded object) moves the file named by the first data line from the
'     temporary folder to the cache folder of the second line. The other actions (registration,
'     package version, preparing a blob download) need Windows and are only acknowledged.

Imports System.IO
Imports System.ServiceProcess

Public Class ServiceController
    Public Sub New(ByVal ServiceName As String)
    End Sub

    Public ReadOnly Property Status() As ServiceControllerStatus
        Get
            Return ServiceControllerStatus.Running
        End Get
    End Property

    Public Sub Start()
    End Sub

    Public Sub [Continue]()
    End Sub

    Public Sub Refresh()
    End Sub

    Public Sub WaitForStatus(ByVal DesiredStatus As ServiceControllerStatus)
    End Sub

    Public Sub ExecuteCommand(ByVal Command As Integer)
        For Each Request As String In Directory.GetFiles(Path.GetTempPath(), "ObjectRepository-*.request")
            Dim Data() As String = File.ReadAllLines(Request)
            Dim Source As String = Path.GetTempPath() & Data(1)
            If Data(0) = "1" AndAlso File.Exists(Source) Then
                Dim Target As String = Data(2) & Data(1)
                Directory.CreateDirectory(Path.GetDirectoryName(Target))
                File.Copy(Source, Target, True)
                File.Delete(Source)
            End If
            File.Delete(Request)
        Next
    End Sub

    Public Sub Close()
    End Sub
End Class
