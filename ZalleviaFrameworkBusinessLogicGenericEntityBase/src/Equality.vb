''' <summary>
''' Compares two texts the way the entity and find code asks for: optionally without regard to
''' case and to surrounding spaces. Nothing and "" count as the same text unless told otherwise.
''' </summary>
Public NotInheritable Class Equality

    Private Sub New()
    End Sub

    Public Shared Shadows Function Equals(ByVal Value1 As String, ByVal Value2 As String, Optional ByVal IgnoreCase As Boolean = False, Optional ByVal IgnoreSpaces As Boolean = False, Optional ByVal NothingEqualsEmpty As Boolean = True) As Boolean
        If Value1 Is Nothing OrElse Value2 Is Nothing Then
            If Not NothingEqualsEmpty Then Return Value1 Is Value2
            Value1 = If(Value1, "")
            Value2 = If(Value2, "")
        End If
        If IgnoreSpaces Then
            Value1 = Value1.Trim()
            Value2 = Value2.Trim()
        End If
        Return String.Equals(Value1, Value2, If(IgnoreCase, StringComparison.OrdinalIgnoreCase, StringComparison.Ordinal))
    End Function
End Class
