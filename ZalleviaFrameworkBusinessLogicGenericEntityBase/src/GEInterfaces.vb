''' <summary>
''' A duplicate-check plug-in: looks for records that duplicate the entity object.
''' </summary>
Public Interface IZalleviaDuplicateCheck
    Function CheckForDuplicates(ByVal GE As MitaNexBase, ByRef DuplicateIDs() As Long) As DuplicateCheckResult
    ''' <summary>The message to show the user, or Nothing for the default message.</summary>
    ReadOnly Property DuplicateMessageObject() As IZalleviaDuplicateMessage
End Interface

''' <summary>
''' Tells the user about duplicates found by a duplicate check and returns the chosen action.
''' </summary>
Public Interface IZalleviaDuplicateMessage
    Function Display() As DuplicateCheckMessageAction
    WriteOnly Property DuplicateResult() As DuplicateCheckResult
    WriteOnly Property DuplicateIDs() As Long()
    WriteOnly Property GE() As MitaNexBase
End Interface

''' <summary>
''' A verification plug-in, asked before an entity object is saved.
''' </summary>
Public Interface IZalleviaVerify
    Function VerifyRecord(ByVal GE As MitaNexBase, ByRef ErrorString As String) As Boolean
End Interface

''' <summary>
''' Maps record IDs of an entity between a source and a destination database.
''' </summary>
Public Interface IZalleviaTransferMap
    Sub AddMapping(ByVal Entity As String, ByVal MapLocation As DataLocation, ByVal SourceID As Long, ByVal SourceLocation As DataLocation, ByVal DestID As Long, ByVal DestLocation As DataLocation)
    Sub ClearMappings(ByVal MapLocation As DataLocation)
    Function GetMapping(ByVal Entity As String, ByVal MapLocation As DataLocation, ByVal SourceID As Long, ByVal SourceLocation As DataLocation, ByVal DestLocation As DataLocation) As Integer
End Interface

''' <summary>
''' A field name with the parameter name, SQL type and size its stored procedures use.
''' </summary>
Public Structure FieldAndParamName
    Public Field As String
    Public ParamName As String
    Public SQLDataType As String
    Public SQLFieldSize As Integer
End Structure

''' <summary>
''' A field of a sub-type record that takes its value from a field of the parent record.
''' </summary>
Public Structure SubTypeLink
    Public SubTypeField As String
    Public SubTypeFieldParamName As String
    Public ParentLinkedValue As String
End Structure

''' <summary>
''' Attribute names of an entity object's XML form.
''' </summary>
Public NotInheritable Class RecordAttributes
    Public Const RecordVersion As String = "RecordVersion"

    Private Sub New()
    End Sub
End Class
