''' <summary>
''' The outcome of a duplicate check. The plug-ins and MitaNex use the DupeCheck_* names, the
''' duplicate message uses the others; names that mean the same outcome share one value.
''' </summary>
Public Enum DuplicateCheckResult
    ''' <summary>No duplicates: the save goes on.</summary>
    Success = 0
    DupeCheck_Passed = 0
    ''' <summary>An exact duplicate exists: the save is refused.</summary>
    Duplicate = 1
    DupeCheck_Abort = 1
    ''' <summary>Possible duplicates exist: the user may still save.</summary>
    PotentialDuplicate = 2
    DupeCheck_OK = 2
End Enum

''' <summary>
''' What the user chose in a duplicate message. Names that lead to the same action share one
''' value; 0 (cancel) is also what a message that shows nothing returns.
''' </summary>
Public Enum DuplicateCheckMessageAction
    ActionCancel = 0
    CancelSave = 0
    ''' <summary>Show the duplicate records.</summary>
    ShowResults = 1
    ActionPerformCheck = 1
    ViewDuplicates = 1
    ''' <summary>Save the record in spite of the duplicates.</summary>
    SaveAnyway = 2
    SaveRecord = 2
End Enum

''' <summary>
''' How a sub-type search compares a field with the value. The search dialog returns the short
''' names and FindPosition tests the ao* names, so each pair shares one value.
''' </summary>
Public Enum ZalleviaCompare
    aoEquals = 0
    [Equals] = 0
    ''' <summary>The dialog's "&lt;&gt;" (NotContains) and "Does Not Equal" both mean not equal.</summary>
    aoNotEquals = 1
    NotEquals = 1
    NotContains = 1
    aoStartsWith = 2
    [Like] = 2
    aoWithin = 3
    Contains = 3
    aoEndsWith = 4
    aoGreaterThan = 5
    GreaterThan = 5
    aoGreaterThanOrEqualTo = 6
    GreaterThanEqualTo = 6
    aoLessThan = 7
    LessThan = 7
    aoLessThanOrEqualTo = 8
    LessThanEqualTo = 8
    aoIsNull = 9
    IsNull = 9
    aoIsNotNull = 10
    IsNotNull = 10
End Enum

Public Enum ZalleviaSortDirection
    adAscending = 0
    adDescending = 1
End Enum

''' <summary>
''' How MoveObject treats the record at the current position: move it, delete it, or swap it
''' with the record at the new position.
''' </summary>
Public Enum ZalleviaMoveObjectOptions
    aoReference = 0
    aoDelete = 1
    aoSwap = 2
End Enum
