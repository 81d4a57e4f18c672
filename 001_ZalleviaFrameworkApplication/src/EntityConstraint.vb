''' <summary>
''' Plain data holder pairing a constraint's database and display names with its text and failure
''' message.
''' </summary>
Public Class EntityConstraint
    Public NameInDatabase As String
    Public Name As String
    Public FailureMessage As String
    Public ConstraintText As String
End Class
