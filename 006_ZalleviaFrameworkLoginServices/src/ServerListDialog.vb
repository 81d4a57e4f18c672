Imports System.Windows.Forms
Imports Zallevia.Framework.DataServices
Imports Zallevia.Framework.ExceptionManagement

Public Class ServerListDialog

    Private m_strSelectedServer As String = ""
    Private m_dictServers As New System.Collections.Generic.Dictionary(Of String, String)

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

#Region " Members for DEVTEAM-1947 "
#Region " Properties "
    Public ReadOnly Property ServerName() As String
        Get
            Return m_strSelectedServer
        End Get
    End Property

    ''' <summary>
    ''' Returns the live dictionary, so a caller's changes show on the next DisplayServers.
    ''' </summary>
    Public ReadOnly Property Servers() As System.Collections.Generic.Dictionary(Of String, String)
        Get
            Return m_dictServers
        End Get
    End Property
#End Region ' Properties

#Region " Methods "
    ''' <summary>Loading the Servers from DB into Server list. </summary>
    ''' <param name="UserCredentials">An instance of UserCredentials object</param>
    Public Sub LoadServersFromDB(ByVal UserCredentials As UserCredentials, Optional ByVal bCheckAlive As Boolean = False)
        Dim oState As ZalleviaConnectionState
        Dim server As String
        Try
            oState = New ZalleviaConnectionState(UserCredentials)
            ' The DB load replaces the list. The config load does not clear, so its entries add to
            ' whatever is already loaded.
            With oState
                .LoadServerInfo(True)
                m_dictServers.Clear()
                For Each server In .Servers.Keys
                    m_dictServers.Add(server, server)
                Next
            End With
            DisplayServers()
        Catch ex As Exception
            ' Errors are published and shown. A failed DB load leaves the dictionary
            ' and the tree with their old servers.
            ExceptionManager.Publish(ex)
            ExceptionManager.ShowSessionExceptionViewer()
        End Try
    End Sub
    Public Sub LoadServersFromConfigFile(Optional ByVal bCheckAlive As Boolean = False)
        Try
            AddServerFromConfig(ConnStateConstants.GetAttValue(ConnStateConstants.Server1))
            AddServerFromConfig(ConnStateConstants.GetAttValue(ConnStateConstants.Server2))
            AddServerFromConfig(ConnStateConstants.GetAttValue(ConnStateConstants.Server3))
            AddServerFromConfig(ConnStateConstants.GetAttValue(ConnStateConstants.Server4))
            AddServerFromConfig(ConnStateConstants.GetAttValue(ConnStateConstants.Server5))
            DisplayServers()
        Catch ex As Exception
            ExceptionManager.Publish(ex)
            ExceptionManager.ShowSessionExceptionViewer()
        End Try
    End Sub

    Private Sub AddServerFromConfig(ByVal strServer As String)
        ' Empty config slots are skipped.
        If strServer = "" Then Return
        ' Dictionary.Add throws on a duplicate key, so a server named in more than one config slot
        ' is added once.
        If m_dictServers.ContainsKey(strServer) = False Then
            ' Config entries store an empty value, while DB entries store the server name.
            m_dictServers.Add(strServer, "")
        End If
    End Sub

    ''' <summary>This click event executes when the cancel button is clicked. </summary>
    ''' <param name="sender">The object being passed</param>
    ''' <param name="e">The event args being passed</param>
    Private Sub OnClickCancel(ByVal sender As Object, ByVal e As EventArgs) Handles cmdCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>Populating the TreeView Control for all Servers </summary>
    ''' <remarks> The tvServerList.Nodes and Server should be cleared before loading!</remarks>
    Public Sub DisplayServers()

        ' Assuming, the servers value are loaded
        Dim m_strSvr As String
        tvServerList.Nodes.Clear()
        For Each m_strSvr In m_dictServers.Keys
            ' The node key and text are both the server name. Image 2 matches the tree's default,
            ' and the selected image comes from the tree.
            tvServerList.Nodes.Add(m_strSvr, m_strSvr, 2)
        Next
        tvServerList.Refresh()
        Me.Refresh()
    End Sub

    ''' <summary>This sub-routine handles the double-click event of a TreeNode. </summary>
    ''' <param name="sender">The Treeview Control</param>
    ''' <param name="e">The mouse click event</param>
    Private Sub OnTreeViewClick(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles tvServerList.NodeMouseDoubleClick
        SetupSelectedServer()
    End Sub


    ''' <summary>This sub-routine handles the click event of the OK button. </summary>
    ''' <param name="sender">The command button</param>
    ''' <param name="e">The event args</param>
    Private Sub OnBtnClick(ByVal sender As Object, ByVal e As EventArgs) Handles cmdOk.Click
        SetupSelectedServer()
    End Sub

    Private Sub SetupSelectedServer()
        If Me.tvServerList.SelectedNode IsNot Nothing Then
            m_strSelectedServer = Me.tvServerList.SelectedNode.Text
        End If
        ' OK is returned even when no node is selected; ServerName then keeps its prior value,
        ' which is empty on a fresh dialog.
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()

    End Sub

#End Region ' Methods
#End Region ' Members for DEVTEAM-1947 

End Class
