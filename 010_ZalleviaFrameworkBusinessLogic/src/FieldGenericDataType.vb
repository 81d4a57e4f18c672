''' <summary>
''' Six generic field data kinds, numbered 0 to 5 in declaration order.
''' </summary>
Public Enum FieldGenericDataType
    Numeric
    Text
    DateTime
    Time
    FullTextIndex
    LongDateTime
End Enum
