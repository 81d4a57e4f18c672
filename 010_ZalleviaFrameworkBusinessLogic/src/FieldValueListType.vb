''' <summary>
''' StaticList is 0 and the default. Values follow declaration order. FieldValues, the list kept
''' in the field's own value rows, is the static list.
''' </summary>
Public Enum FieldValueListType
    StaticList
    SQLStatement
    EntityLink
    FieldValues = StaticList
End Enum
