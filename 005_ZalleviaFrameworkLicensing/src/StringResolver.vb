''' <summary>
''' This part does not ship the decoder of its hidden strings: Resolve hands its argument back
''' unchanged, so every hidden string stays hidden where it is used.
''' </summary>
Friend NotInheritable Class StringResolver

    Private Sub New()
    End Sub

    Friend Shared Function Resolve(ByVal Value As String) As String
        Return Value
    End Function

End Class
