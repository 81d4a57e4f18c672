Partial Friend Class TokenReader

    ''' <summary>
    ''' The code of the last token: 0 to 3 for the one-character symbols, the keyword codes from
    ''' ClassifyToken, 15 for any other word and -1 at the end of the input.
    ''' </summary>
    Private miSymbol As Integer
    ''' <summary>One row per character code, the last (256) for every code above 255.</summary>
    Private objects() As Row

    ''' <summary>How the reader treats a character: whether it ends the word before it.</summary>
    Friend Structure Row
        Public EndsWord As Boolean
    End Structure

    ''' <summary>
    ''' Starts reading sInput from its first character. The spaces that NextToken skips and the
    ''' one-character symbols of get_symbol end a word.
    ''' </summary>
    Public Sub InitFSM(ByVal sInput As String)
        msInput = sInput
        miKeyconst = Len(sInput) + 1
        miCursor = 1
        _position = 1
        _tokenText = ""
        For Each sChar As String In New String() {StringDecoder.Decode("ᑶ"), StringDecoder.Decode("ᑳ"), StringDecoder.Decode("ᑲ"), StringDecoder.Decode("ᒉ"),
                                                  StringDecoder.Decode("ᒥ"), StringDecoder.Decode("ᒧ"), StringDecoder.Decode("ᒘ"), StringDecoder.Decode("ᒦ")}
            objects(RowOf(sChar)).EndsWord = True
        Next
        NextChar()
    End Sub

    Private Shared Function RowOf(ByVal sChar As String) As Integer
        Return Math.Min(AscW(sChar), 256)
    End Function

    ''' <summary>
    ''' Reads the next token: a one-character symbol, or a word up to the next space or symbol.
    ''' _tokenText holds its text and _position the position of the character after it.
    ''' </summary>
    ''' <returns>The token's code (miSymbol).</returns>
    Public Function NextState() As Integer
        _tokenText = ""
        NextToken()
        If msCh = "" Then
            miSymbol = -1
        Else
            get_symbol()
            If miSymbol = 15 Then
                Do While msCh <> "" AndAlso Not objects(RowOf(msCh)).EndsWord
                    get_symbol()
                Loop
                ClassifyToken()
            End If
        End If
        ' NextChar has already read the character after the token, unless the input ended.
        _position = If(msCh = "", miCursor, miCursor - 1)
        Return miSymbol
    End Function

End Class
