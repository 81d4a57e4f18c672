' Fills a MitaNexBase entity from text by stepping a TokenReader through the input, skipping fixed
' numbers of tokens with NextState. InitParser must run first, because every other method reads
' the shared reader in mlo and the source text in msASCII. RunParser moves to the first token and
' then loops while RunParser_A returns true, advancing once per pass. Name/value pairs are read by
' RunParser_B, which takes the name from token text and the value as a raw slice of msASCII.
' Nested blocks in RunParser_C and RunParser_E call RunParser recursively and then consume their
' closing tokens.
Imports Zallevia.Framework.BusinessLogic
Imports Zallevia.Framework.DataServices
Imports Zallevia.Framework.ExceptionManagement

''' <summary>
''' Custom class for parsing a text stream into a generic entity object.
''' The object only needs to understand "simple" statements for load/save.
''' </summary>
Partial Public Class LegacyParser
    Private msASCII As String
    Private mlo As TokenReader
    Private msWord As String
    ''' <summary>
    ''' miStart and miEnd mark the ends of a raw value slice: LegacyParser_Offset_B01 sets miStart
    ''' and LegacyParser_Offset_B02 sets miEnd.
    ''' </summary>
    Private miStart, miEnd, miVersionNumber As Integer

    ''' <summary>
    ''' Public function to assign item to parse and initialize parser
    ''' </summary>
    ''' <param name="sInput"></param>
    ''' <remarks></remarks>
    Public Sub InitParser(ByVal sInput As String)
        msASCII = sInput
        mlo = New TokenReader
        Call mlo.InitFSM(msASCII)
    End Sub

    Public Function GetVersionNumber() As Integer
        Return miVersionNumber
    End Function

    Public Sub RunParser(ByVal oObject As MitaNexBase)
        RunParser(oObject, StringDecoder.Decode(""))
    End Sub

    Private Sub RunParser(ByVal oObject As MitaNexBase, Optional ByVal sName As String = "")
        miCurrentItem = mlo.NextState()

        Do While RunParser_A(oObject, sName)
            miCurrentItem = mlo.NextState()
        Loop
    End Sub

    Private Sub RunParser_B(ByVal k As MitaNexBase)
        Dim pValue As String
        Dim sName As String

        ' The order matters. B01 records miStart after the name, then the reader skips ahead, and
        ' B02 takes the current position as the end.
        sName = LegacyParser_Offset_B01()
        LegacyParser_SkipToValue()
        pValue = LegacyParser_Offset_B02()
        ' SetAddValue is tried first and SetValue is the fallback. Both failures are only
        ' published, so one bad pair does not stop the parse.
        Try
            'first attempt setvalueadd
            k.SetAddValue(sName, pValue)
        Catch ex As Exception
            ExceptionManager.Publish(ex)
            'second chance, try setvalue
            Try
                k.SetValue(sName, pValue)
            Catch exx As Exception
                ExceptionManager.Publish(exx)
            End Try
        End Try

    End Sub

    Private Function LegacyParser_Offset_B01() As String
        ' The fourth token's text becomes the name. One more advance leaves _position at the first
        ' character of the value.
        mlo.NextState()
        mlo.NextState()
        mlo.NextState()

        Dim loLegacyPart_V As String
        loLegacyPart_V = mlo._tokenText

        mlo.NextState()
        miStart = mlo._position
        Return loLegacyPart_V

    End Function

    Private Function LegacyParser_Offset_B02() As String
        Dim loLegacyPart_V As String

        ' The end sits two characters before the reader position. Mid then takes miEnd - miStart
        ' characters: with miStart 10 and _position 20, miEnd is 18 and Mid returns the 8
        ' characters at positions 10 to 17.
        miEnd = mlo._position - 2
        loLegacyPart_V = Mid(msASCII, miStart, miEnd - miStart)

        ' Steps past two tokens after the value so the caller's loop continues from the next
        ' statement.
        mlo.NextState()
        mlo.NextState()
        Return loLegacyPart_V
    End Function

    Private Sub RunParser_E(ByVal k As MitaNexBase)

        ' Consumes the opening tokens, parses the block's contents into the same object, then
        ' consumes two closing tokens.
        LegacyParser_Offset_E01()

        Call RunParser(k, StringDecoder.Decode(""))

        LegacyParser_Offset_E02()

    End Sub

    Private Sub LegacyParser_Offset_E02()
        mlo.NextState()
        mlo.NextState()

    End Sub

    Private Sub RunParser_C(ByVal k As MitaNexBase)
        Dim sName As String

        sName = LegacyParser_Offset_C01()
        ' Clearing an existing sub-collection makes the loaded items replace its contents instead
        ' of adding to them.
        If k.SubTypes.IndexOf(sName) <> -1 Then k.SubTypes.Item(sName).Clear()
        ' Passes the collection name down so the nested pass runs in that collection's context.
        Call RunParser(k, sName)
        Call LegacyParser_Offset_C03()
    End Sub

    Private Function LegacyParser_Offset_C01() As String
        ' As in B01, three tokens are skipped and the fourth token's text is taken as the name.
        mlo.NextState()
        mlo.NextState()
        mlo.NextState()
        Dim loLegacyPart_V As String
        loLegacyPart_V = mlo._tokenText
        mlo.NextState()
        Return loLegacyPart_V
    End Function

    Private Sub LegacyParser_Offset_C03()
        mlo.NextState()
        mlo.NextState()
    End Sub

End Class
