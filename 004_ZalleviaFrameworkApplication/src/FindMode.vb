''' <summary>
''' ShowResults is 0, so an unset FindMode means ShowResults. The find has two modes, and the
''' other names are the callers' names for them: a find that lets the user pick a record
''' (ShowResults) and one that only builds the SQL of the search (GenerateSQL).
''' </summary>
Public Enum FindMode
    ShowResults = 0
    GenerateSQL = 1
    ''' <summary>
    ''' Pick a record: the find dialog shows its Select button and returns the chosen ID and
    ''' name. Advanced is the search control's default, which builds no SQL of its own.
    ''' </summary>
    FindMode = ShowResults
    FindNormal = ShowResults
    FindRecord = ShowResults
    RetrieveID = ShowResults
    SelectOnly = ShowResults
    Advanced = ShowResults
    ''' <summary>
    ''' Build the SQL only: the dialogs return OK with the SQL and no selection.
    ''' </summary>
    FindShowSQLOnly = GenerateSQL
    ReturnValue = GenerateSQL
    Search = GenerateSQL
    Simple = GenerateSQL
End Enum
