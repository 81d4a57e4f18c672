' Keeps one form template host per UserCredentials for the whole process. On first request, a host
' is created from the assembly and type named in Constants, configured with those credentials and
' stored. ShutDownAll shuts down every cached host and empties the cache, so later requests build
' new ones. m_Lock guards creation, insertion and shutdown. CurrentUserCredentials is a separate
' shared slot that the cache itself never reads.
Imports Zallevia.Framework.DataServices
Imports Zallevia.Framework.WindowsForms

Friend Class FormTemplateHostCache

    Private Shared m_UserCredentials As UserCredentials
    Private Shared m_Hosts As Hashtable
    ''' <summary>
    ''' Initialised when the class loads, so the lock exists before any SyncLock uses it.
    ''' </summary>
    Private Shared m_Lock As Object = New Object

    Public Shared Property CurrentUserCredentials() As UserCredentials
        Get
            Return m_UserCredentials
        End Get
        Set(ByVal value As UserCredentials)
            m_UserCredentials = value
        End Set
    End Property

    Public Shared Function GetFormTemplateHost(ByVal UserCredentials As UserCredentials) As IZalleviaFormTemplateHost
        Dim host As IZalleviaFormTemplateHost
        Dim result As IZalleviaFormTemplateHost

        SyncLock m_Lock
            If m_Hosts Is Nothing Then
                m_Hosts = New Hashtable
            End If
        End SyncLock

        ' The Hashtable matches credentials by their Equals and GetHashCode.
        If m_Hosts.Contains(UserCredentials) Then
            Return CType(m_Hosts(UserCredentials), IZalleviaFormTemplateHost)
        End If

        SyncLock m_Lock
            ' Config runs before the host is stored, so a host whose Config throws is never
            ' cached.
            host = CType(Activator.CreateInstance(Constants.FORM_TEMPLATE_HOST_ASSEMBLY, Constants.FORM_TEMPLATE_HOST_TYPE).Unwrap(), IZalleviaFormTemplateHost)
            host.Config(UserCredentials)
            m_Hosts.Add(UserCredentials, host)
            result = host
        End SyncLock
        Return result
    End Function

    Public Shared Sub ShutDownAll()
        Dim host As IZalleviaFormTemplateHost
        SyncLock m_Lock
            If m_Hosts IsNot Nothing Then
                Dim en As IDictionaryEnumerator = m_Hosts.GetEnumerator()
                While en.MoveNext()
                    host = CType(en.Value, IZalleviaFormTemplateHost)
                    host.ShutDown()
                End While
                ' Cleared after the shutdowns, so the next request builds fresh hosts.
                m_Hosts.Clear()
            End If
        End SyncLock
    End Sub

End Class
