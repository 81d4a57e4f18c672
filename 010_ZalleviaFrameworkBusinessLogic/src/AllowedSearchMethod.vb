''' <summary>
''' Values run from 0 to 3 in declaration order, so reordering members changes them.
''' </summary>
Public Enum AllowedSearchMethod
    All
    ExactMatchOnly
    ExactMatchPlusBeginsWith
    None
End Enum
