''' <summary>
''' Returns an interned copy of a string with every character code lowered by 5225; the private
''' constructor prevents instances.
''' </summary>
Friend NotInheritable Class StringDecoder

    Private Sub New()
    End Sub

    Friend Shared Function Decode(ByVal value As String) As String
        Dim chars As Char() = value.ToCharArray()
        Dim index As Integer = chars.Length
        Do While index > 0
            index -= 1
            ' Codes below 5225 become negative, which ChrW wraps into the upper code range.
            chars(index) = ChrW(AscW(chars(index)) - 5225)
        Loop
        ' Interned, so equal results share one instance.
        Return String.Intern(New String(chars))
    End Function

End Class
