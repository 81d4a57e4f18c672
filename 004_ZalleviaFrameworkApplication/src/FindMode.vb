''' <summary>
''' ShowResults is 0, so an unset FindMode means ShowResults.
''' </summary>
Public Enum FindMode
    ShowResults = 0
    GenerateSQL = 1
End Enum
