Imports System.Configuration
Imports Zallevia.Framework.DataServices
Imports Zallevia.Framework.ExceptionManagement

''' <summary>
''' Names of the connection settings. They are read from the appSettings of the application's
''' configuration file, which stands in for the registry entries of a Windows installation.
''' </summary>
Public NotInheritable Class ConnStateConstants
    ''' <summary>
    ''' The five servers of the server list (ServerListDialog).
    ''' </summary>
    Public Const Server1 As String = "Server1"
    Public Const Server2 As String = "Server2"
    Public Const Server3 As String = "Server3"
    Public Const Server4 As String = "Server4"
    Public Const Server5 As String = "Server5"
    ''' <summary>
    ''' A ZalleviaConnectionState.ZalleviaConnectTypes name.
    ''' </summary>
    Public Const PreferredConnection As String = "PreferredConnection"
    ''' <summary>
    ''' Server names. The setting of the same name followed by "User" holds the SQL login last
    ''' used on that server; none means a trusted connection.
    ''' </summary>
    Public Const MasterServer As String = "MasterServer"
    Public Const LocalInstance As String = "LocalInstance"
    Public Const LastKnownServer As String = "LastKnownServer"

    Private Sub New()
    End Sub

    ''' <summary>
    ''' The value of the setting, or "" when the configuration file does not hold it.
    ''' </summary>
    Public Shared Function GetAttValue(ByVal Name As String) As String
        Return If(ConfigurationManager.AppSettings(Name), "")
    End Function
End Class

''' <summary>
''' A SQL Server the login may connect to: its name with instance (host\instance or host,port) and
''' the SQL login last used on it.
''' </summary>
Public Class ZalleviaServer
    Public Enum ZalleviaServerTypes
        Master
        Local
        LastKnown
        Listed
    End Enum

    Public Enum ZalleviaServerStates
        Unknown
        Found
        NotFound
    End Enum

    Private mServerType As ZalleviaServerTypes
    Private mNameWInstance As String
    Private mUsername As String
    Private mState As ZalleviaServerStates = ZalleviaServerStates.Unknown

    Public Sub New(ByVal ServerType As ZalleviaServerTypes, ByVal NameWInstance As String, ByVal Username As String)
        mServerType = ServerType
        mNameWInstance = NameWInstance
        mUsername = Username
    End Sub

    Public ReadOnly Property ServerType() As ZalleviaServerTypes
        Get
            Return mServerType
        End Get
    End Property

    Public ReadOnly Property NameWInstance() As String
        Get
            Return mNameWInstance
        End Get
    End Property

    Public ReadOnly Property Username() As String
        Get
            Return mUsername
        End Get
    End Property

    Public ReadOnly Property IsTrusted() As Boolean
        Get
            Return mUsername = ""
        End Get
    End Property

    ''' <summary>
    ''' Whether the server answers on its TCP port (the one after the comma, else 1433), as a
    ''' ZalleviaServerStates value. CheapCheck reuses the answer of an earlier call. No login is
    ''' attempted here, whatever AttemptLogin says: this class holds no password.
    ''' </summary>
    Public Function CheckServerState(ByVal CheapCheck As Boolean, ByVal AttemptLogin As Boolean) As Integer
        If Not CheapCheck OrElse mState = ZalleviaServerStates.Unknown Then
            mState = ZalleviaServerStates.NotFound
            Dim parts() As String = mNameWInstance.Split(","c)
            Try
                Using client As New System.Net.Sockets.TcpClient()
                    If client.ConnectAsync(parts(0).Split("\"c)(0), If(parts.Length > 1, CInt(parts(1)), 1433)).Wait(2000) Then
                        mState = ZalleviaServerStates.Found
                    End If
                End Using
            Catch ex As Exception
                ExceptionManager.Publish(ex)
            End Try
        End If
        Return mState
    End Function
End Class

''' <summary>
''' The servers the login knows of and how it prefers to connect, read from the connection
''' settings (ConnStateConstants).
''' </summary>
Public Class ZalleviaConnectionState
    Public Enum ZalleviaConnectTypes
        ExistingConnection
        LastKnownConnection
        NewConnection
    End Enum

    Private mUserCredentials As UserCredentials
    Private mPreferredConnectionType As ZalleviaConnectTypes = ZalleviaConnectTypes.ExistingConnection
    Private mMasterServerName As String = ""
    Private mLocalInstanceName As String = ""
    Private mServers As New Dictionary(Of String, ZalleviaServer)(StringComparer.OrdinalIgnoreCase)
    Private mServersByType As New Dictionary(Of ZalleviaServer.ZalleviaServerTypes, ZalleviaServer)

    Public Sub New()
    End Sub

    ''' <summary>
    ''' LoadServerInfo adds the server of these credentials to the servers.
    ''' </summary>
    Public Sub New(ByVal UserCredentials As UserCredentials)
        mUserCredentials = UserCredentials
    End Sub

    Public ReadOnly Property PreferredConnectionType() As ZalleviaConnectTypes
        Get
            Return mPreferredConnectionType
        End Get
    End Property

    Public ReadOnly Property MasterServerName() As String
        Get
            Return mMasterServerName
        End Get
    End Property

    Public ReadOnly Property LocalInstanceName() As String
        Get
            Return mLocalInstanceName
        End Get
    End Property

    ''' <summary>
    ''' The servers loaded so far, by name.
    ''' </summary>
    Public ReadOnly Property Servers() As Dictionary(Of String, ZalleviaServer)
        Get
            Return mServers
        End Get
    End Property

    Public Sub LoadConnectionPreferences()
        If Not [Enum].TryParse(ConnStateConstants.GetAttValue(ConnStateConstants.PreferredConnection), True, mPreferredConnectionType) Then
            mPreferredConnectionType = ZalleviaConnectTypes.ExistingConnection
        End If
    End Sub

    Public Sub LoadAutomaticConfigInfo()
        mMasterServerName = AddServer(ZalleviaServer.ZalleviaServerTypes.Master, ConnStateConstants.MasterServer)
        mLocalInstanceName = AddServer(ZalleviaServer.ZalleviaServerTypes.Local, ConnStateConstants.LocalInstance)
    End Sub

    Public Sub LoadLastKnownState()
        AddServer(ZalleviaServer.ZalleviaServerTypes.LastKnown, ConnStateConstants.LastKnownServer)
    End Sub

    ''' <summary>
    ''' Loads every server known: master, local, last known, the server list and the server of the
    ''' credentials. With CheckAlive only the servers that answer are kept.
    ''' </summary>
    Public Sub LoadServerInfo(ByVal CheckAlive As Boolean)
        LoadAutomaticConfigInfo()
        LoadLastKnownState()
        For Each sSetting As String In New String() {ConnStateConstants.Server1, ConnStateConstants.Server2, ConnStateConstants.Server3, ConnStateConstants.Server4, ConnStateConstants.Server5}
            AddServer(ZalleviaServer.ZalleviaServerTypes.Listed, sSetting)
        Next
        If mUserCredentials IsNot Nothing AndAlso mUserCredentials.Server <> "" AndAlso Not mServers.ContainsKey(mUserCredentials.Server) Then
            mServers.Add(mUserCredentials.Server, New ZalleviaServer(ZalleviaServer.ZalleviaServerTypes.Listed, mUserCredentials.Server, If(mUserCredentials.Trusted, "", mUserCredentials.SQLLogin)))
        End If
        If CheckAlive Then
            For Each sName As String In mServers.Keys.ToList()
                If mServers(sName).CheckServerState(True, False) <> ZalleviaServer.ZalleviaServerStates.Found Then mServers.Remove(sName)
            Next
        End If
    End Sub

    ''' <summary>
    ''' The server of that type; one with an empty name, which is never found, when none is set.
    ''' </summary>
    Public Function GetServer(ByVal ServerType As ZalleviaServer.ZalleviaServerTypes) As ZalleviaServer
        Dim srv As ZalleviaServer = Nothing
        If Not mServersByType.TryGetValue(ServerType, srv) Then srv = New ZalleviaServer(ServerType, "", "")
        Return srv
    End Function

    ''' <summary>
    ''' Adds the server named by the setting, with the SQL login of its "User" setting, and hands
    ''' back its name ("" when the setting is empty).
    ''' </summary>
    Private Function AddServer(ByVal ServerType As ZalleviaServer.ZalleviaServerTypes, ByVal Setting As String) As String
        Dim sName As String = ConnStateConstants.GetAttValue(Setting)
        If sName <> "" Then
            Dim srv As New ZalleviaServer(ServerType, sName, ConnStateConstants.GetAttValue(Setting & "User"))
            If Not mServersByType.ContainsKey(ServerType) Then mServersByType.Add(ServerType, srv)
            If Not mServers.ContainsKey(sName) Then mServers.Add(sName, srv)
        End If
        Return sName
    End Function
End Class
