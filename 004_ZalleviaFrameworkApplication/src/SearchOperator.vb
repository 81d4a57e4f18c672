''' <summary>
''' Operators are numbered in bands of ten per kind of value: text 1 to 4, boolean 11 to 12, other
''' comparisons 21 to 26, full text 31 to 32.
''' </summary>
Public Enum SearchOperator
    TextBeginsWith = 1
    TextExactlyMatches = 2
    TextEndsWith = 3
    TextContains = 4
    BooleanIsTrue = 11
    BooleanIsFalse = 12
    OtherEquals = 21
    OtherGreaterThan = 22
    OtherGreaterThanOrEquals = 23
    OtherLessThan = 24
    OtherLessThanOrEquals = 25
    OtherNotEquals = 26
    FullTextContains = 31
    FullTextFreeText = 32
    ''' <summary>
    ''' The callers' other names for the same operators; NotSet is no operator. Equals is the
    ''' text operator "exactly matches", EqualTo the comparison "=".
    ''' </summary>
    NotSet = 0
    BeginsWith = TextBeginsWith
    StartsWith = TextBeginsWith
    ExactlyMatches = TextExactlyMatches
    [Equals] = TextExactlyMatches
    EndsWith = TextEndsWith
    Contains = TextContains
    IsTrue = BooleanIsTrue
    IsFalse = BooleanIsFalse
    EqualTo = OtherEquals
    GreaterThan = OtherGreaterThan
    Greater_Than = OtherGreaterThan
    GreaterOrEqual = OtherGreaterThanOrEquals
    GreaterThanOrEqualTo = OtherGreaterThanOrEquals
    LessThan = OtherLessThan
    Less_Than = OtherLessThan
    Less_Than_Equals = OtherLessThanOrEquals
    LessThanOrEqualTo = OtherLessThanOrEquals
    NotEqual = OtherNotEquals
    NotEqualTo = OtherNotEquals
    FreeText = FullTextFreeText
End Enum
