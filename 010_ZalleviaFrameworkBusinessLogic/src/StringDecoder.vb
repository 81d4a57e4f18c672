''' <summary>
''' Lowers every UTF-16 code unit by 5225 and returns the interned result, so equal inputs share one
''' instance.
''' </summary>
Friend NotInheritable Class StringDecoder

    Private Sub New()
    End Sub

    Friend Shared Function Decode(ByVal value As String) As String
        Dim chars As Char() = value.ToCharArray()
        Dim index As Integer = chars.Length
        While index > 0
            index -= 1
            chars(index) = ChrW(AscW(chars(index)) - 5225)
        End While
        Return String.Intern(New String(chars))
    End Function
End Class
