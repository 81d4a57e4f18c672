Imports System.Collections.Specialized
Imports System.Text

''' <summary>
''' Publishes the exceptions that the framework catches and does not rethrow. Each one is written to
''' the trace listeners and kept for the session, so that ShowSessionExceptionViewer can list them.
''' </summary>
Public NotInheritable Class ExceptionManager
    Private Shared ReadOnly mSessionExceptions As New List(Of String)

    Private Sub New()
    End Sub

    Public Shared Sub Publish(ByVal exception As Exception)
        Publish(exception, Nothing)
    End Sub

    Public Shared Sub Publish(ByVal exception As Exception, ByVal additionalInfo As NameValueCollection)
        If exception Is Nothing Then Return
        Dim text As New StringBuilder()
        text.AppendLine(DateTime.Now.ToString("s") & " " & exception.ToString())
        If additionalInfo IsNot Nothing Then
            For Each key As String In additionalInfo.AllKeys
                text.AppendLine(key & ": " & additionalInfo(key))
            Next
        End If
        SyncLock mSessionExceptions
            mSessionExceptions.Add(text.ToString())
        End SyncLock
        Trace.WriteLine(text.ToString(), "Zallevia")
    End Sub

    ''' <summary>
    ''' The exceptions published in this session, oldest first.
    ''' </summary>
    Public Shared ReadOnly Property SessionExceptions() As String()
        Get
            SyncLock mSessionExceptions
                Return mSessionExceptions.ToArray()
            End SyncLock
        End Get
    End Property

    Public Shared Sub ShowSessionExceptionViewer()
        Using viewer As New Form()
            Dim list As New TextBox()
            list.Multiline = True
            list.ReadOnly = True
            list.ScrollBars = ScrollBars.Both
            list.Dock = DockStyle.Fill
            list.Text = String.Join(Environment.NewLine, SessionExceptions)
            viewer.Text = "Session exceptions"
            viewer.Size = New Size(640, 400)
            viewer.Controls.Add(list)
            viewer.ShowDialog()
        End Using
    End Sub
End Class
