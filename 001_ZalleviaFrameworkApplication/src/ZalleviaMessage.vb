''' <summary>
''' A listener for the messages that the application's message coordinator passes on. It hears
''' only the filters added to it, compared without regard to case.
''' </summary>
Public Class ZalleviaMessage
    ''' <summary>
    ''' Separates the parts of a message text: the change, the record ID and the record name, as
    ''' in "MODIFY.42.North".
    ''' </summary>
    Public Shared m_IDDelim As Char = "."c

    Private mFilters As New List(Of String)

    Public Event MessageReceived(ByVal MessageFilter As String, ByVal MessageText As String)

    Public Sub New()
    End Sub

    Public Sub AddFilter(ByVal MessageFilter As String)
        mFilters.Add(MessageFilter)
    End Sub

    Friend Sub Receive(ByVal MessageFilter As String, ByVal MessageText As String)
        For Each f As String In mFilters
            If String.Compare(f, MessageFilter, True) = 0 Then
                RaiseEvent MessageReceived(MessageFilter, MessageText)
                Exit For
            End If
        Next
    End Sub
End Class

''' <summary>
''' The message filters of the entities whose changes are sent as "ZALLEVIA." and the upper-case
''' entity name.
''' </summary>
Public NotInheritable Class MessageFilters
    Public Const m_tblCurrencyTypes As String = "ZALLEVIA.TBL_CURRENCYTYPES"
    Public Const m_vwOrganizations As String = "ZALLEVIA.ORGANIZATIONS"
End Class

''' <summary>
''' Passes each message sent to every registered listener that has its filter.
''' </summary>
Public Class ZalleviaMessageCoordinator
    Private mListeners As New List(Of ZalleviaMessage)

    Public Sub RegisterListener(ByVal Listener As ZalleviaMessage)
        SyncLock mListeners
            If Not mListeners.Contains(Listener) Then mListeners.Add(Listener)
        End SyncLock
    End Sub

    ''' <summary>
    ''' Sender is the listener that sends, which does not hear its own message; Nothing when the
    ''' sender is no listener.
    ''' </summary>
    Public Sub SendMessage(ByVal Sender As ZalleviaMessage, ByVal MessageFilter As String, ByVal MessageText As String)
        Dim listeners() As ZalleviaMessage
        SyncLock mListeners
            listeners = mListeners.ToArray()
        End SyncLock
        For Each l As ZalleviaMessage In listeners
            If l IsNot Sender Then l.Receive(MessageFilter, MessageText)
        Next
    End Sub
End Class
