''' <summary>
''' StaticList is 0 and the default. Values follow declaration order.
''' </summary>
Public Enum FieldValueListType
    StaticList
    SQLStatement
    EntityLink
End Enum
