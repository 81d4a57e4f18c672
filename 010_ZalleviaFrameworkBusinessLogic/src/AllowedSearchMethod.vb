''' <summary>
''' Values run from 0 to 3 in declaration order, so reordering members changes them. WildCard and
''' Value are the names the find dialog uses for ExactMatchOnly and ExactMatchPlusBeginsWith.
''' </summary>
Public Enum AllowedSearchMethod
    All
    ExactMatchOnly
    ExactMatchPlusBeginsWith
    None
    WildCard = ExactMatchOnly
    Value = ExactMatchPlusBeginsWith
End Enum
