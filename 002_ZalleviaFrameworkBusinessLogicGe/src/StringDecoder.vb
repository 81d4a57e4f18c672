''' <summary>
''' Shifts each character code down by a fixed offset, wrapping within 16 bits, and returns the
''' interned result.
''' </summary>
Friend NotInheritable Class StringDecoder

    Private Sub New()
    End Sub

    Friend Shared Function Decode(ByVal value As String) As String
        Dim chars As Char() = value.ToCharArray()
        For i As Integer = chars.Length - 1 To 0 Step -1
            chars(i) = ChrW((AscW(chars(i)) - 5225) And &HFFFF)
        Next
        Return String.Intern(New String(chars))
    End Function

End Class
