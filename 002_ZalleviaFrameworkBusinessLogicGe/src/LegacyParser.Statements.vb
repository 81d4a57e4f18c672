Partial Public Class LegacyParser

    ''' <summary>The code of the token the parse stands on (TokenReader.NextState).</summary>
    Private miCurrentItem As Integer

    ''' <summary>
    ''' Handles the statement that starts at the current token: a field (RunParser_B), a sub-type
    ''' (RunParser_C), or an object (RunParser_E): the record itself at the top, a new record of
    ''' sub-type sName inside one. Other tokens are passed over.
    ''' </summary>
    ''' <returns>False at the end of the input and at the closing tag of the current block.</returns>
    Private Function RunParser_A(ByVal oObject As MitaNexBase, ByVal sName As String) As Boolean
        If miCurrentItem = -1 Then Return False
        If miCurrentItem = 0 Then
            Select Case mlo.NextState()
                Case -1, 2
                    Return False
                Case 8
                    RunParser_B(oObject)
                Case 9
                    RunParser_C(oObject)
                Case 4
                    If sName = "" Then
                        RunParser_E(oObject)
                    Else
                        RunParser_E(oObject.SubTypes.Item(sName).Add())
                    End If
            End Select
        End If
        Return True
    End Function

    ''' <summary>
    ''' Moves past a field's value, which is taken as it stands, to the second token of the closing
    ''' tag after it (code 0 then code 2).
    ''' </summary>
    Private Sub LegacyParser_SkipToValue()
        Dim iPrevious As Integer
        Dim iItem As Integer = 15
        Do
            iPrevious = iItem
            iItem = mlo.NextState()
        Loop Until iItem = -1 OrElse (iPrevious = 0 AndAlso iItem = 2)
    End Sub

    ''' <summary>
    ''' Moves past the rest of an object's opening tag, to its last token (code 1), keeping the
    ''' version number the tag gives.
    ''' </summary>
    Private Sub LegacyParser_Offset_E01()
        Dim iItem As Integer
        Do
            iItem = mlo.NextState()
            If iItem = 16 AndAlso mlo.NextState() = 3 Then
                iItem = mlo.NextState()
                If IsNumeric(mlo._tokenText) Then miVersionNumber = CInt(mlo._tokenText)
            End If
        Loop Until iItem = 1 OrElse iItem = -1
    End Sub

End Class
