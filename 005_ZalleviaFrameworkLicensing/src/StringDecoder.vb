''' <summary>
''' This part does not ship the decoder of its hidden strings: Decode hands its argument back
''' unchanged, so every hidden string stays hidden where it is used.
''' </summary>
Friend NotInheritable Class StringDecoder

    Private Sub New()
    End Sub

    Friend Shared Function Decode(ByVal Value As String) As String
        Return Value
    End Function

End Class
