''' <summary>
''' The decoder of this part's hidden strings is missing from the sources, and none is written
''' here: ShiftChars hands its argument back unchanged. A hidden string therefore stays hidden
''' wherever it is used: as a resource key, a column or tab key, or a piece of SQL.
''' </summary>
Friend NotInheritable Class StringShifter

    Private Sub New()
    End Sub

    Friend Shared Function ShiftChars(ByVal Text As String) As String
        Return Text
    End Function
End Class
