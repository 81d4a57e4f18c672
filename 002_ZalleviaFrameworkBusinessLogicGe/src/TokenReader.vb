' Scans the input one character at a time and builds token text along with an integer symbol code.
' NextChar reads the character at the 1-based miCursor and advances it. NextToken skips characters
' that match any of four constants. get_symbol appends the current character to _tokenText, sets a
' code of 0 to 3 for four specific characters and 15 for any other, then advances. ClassifyToken
' re-codes known keywords.
Partial Friend Class TokenReader

    Private msCh As String
    Private msInput As String
    ''' <summary>
    ''' _tokenText and _position are public because LegacyParser reads them directly.
    ''' </summary>
    Public _tokenText As String
    Public _position As Integer
    Private miCursor As Integer
    Private miKeyconst As Integer

    Public Sub New()
        objects = New Row(256) {}
    End Sub

    Private Sub NextChar()
        ' When the cursor reaches miKeyconst, the cursor is not advanced, so later calls keep
        ' returning the same end marker.
        If miCursor = miKeyconst Then
            msCh = StringDecoder.Decode("")
            Return
        End If

        msCh = Mid(msInput, miCursor, 1)
        miCursor = miCursor + 1
    End Sub

    Private Sub NextToken()

        ' The loop stops at the first character that matches none of the four constants. It
        ' depends on NextChar refreshing msCh on each pass.
        Do While msCh = StringDecoder.Decode("ᑶ") OrElse msCh = StringDecoder.Decode("ᑳ") OrElse msCh = StringDecoder.Decode("ᑲ") OrElse msCh = StringDecoder.Decode("ᒉ")
            NextChar()
        Loop

    End Sub

    Private Sub get_symbol()
        Select Case msCh
            Case StringDecoder.Decode("ᒥ") : _tokenText &= msCh : miSymbol = 0
            Case StringDecoder.Decode("ᒧ") : _tokenText &= msCh : miSymbol = 1
            Case StringDecoder.Decode("ᒘ") : _tokenText &= msCh : miSymbol = 2
            Case StringDecoder.Decode("ᒦ") : _tokenText &= msCh : miSymbol = 3
            Case Else
                _tokenText &= msCh
                miSymbol = 15
        End Select
        NextChar()
    End Sub

    Public Sub ClassifyToken()
        ' UCase makes keyword matching case-insensitive. With no Case Else, unmatched text keeps
        ' the symbol code that was already set.
        Select Case UCase(_tokenText)
            Case StringDecoder.Decode("ᒸᒫᒳᒮᒬᒽ") : miSymbol = 4
            Case StringDecoder.Decode("ᒬᒵᒪᒼᒼ") : miSymbol = 5
            Case StringDecoder.Decode("ᒲᒭ") : miSymbol = 6
            Case StringDecoder.Decode("ᒽᓂᒹᒮ") : miSymbol = 7
            Case StringDecoder.Decode("ᒯᒲᒮᒵᒭ") : miSymbol = 8
            Case StringDecoder.Decode("ᒼᒾᒫᒽᓂᒹᒮ") : miSymbol = 9
            Case StringDecoder.Decode("ᒷᒪᒶᒮ") : miSymbol = 10
            Case StringDecoder.Decode("ᒯᒾᒵᒵ") : miSymbol = 11
            Case StringDecoder.Decode("ᒯᒸᒻᓀᒪᒻᒭᓈᒭᒮᒵᒽᒪ") : miSymbol = 12
            Case StringDecoder.Decode("ᒿᒮᒻᒼᒲᒸᒷ") : miSymbol = 16
        End Select
    End Sub

End Class
