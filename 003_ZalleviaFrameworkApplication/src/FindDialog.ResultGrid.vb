Partial Friend Class FindDialog
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Empties the results of an earlier search and lists the entity's fields on the Fields tab,
    ''' where the user ticks the columns of the results.
    ''' </summary>
    Private Sub InitResultGrid()
        flexResults.DataSource = Nothing
        flexField.Rows.Count = 1
        SetUpFieldFlex()
    End Sub

    ''' <summary>
    ''' The values of a list field that come from a table rather than from its metadata: the rows of
    ''' the entity field procedure, or Nothing when it cannot be read.
    ''' </summary>
    Private Function GetParentTableDataSource(ByVal EntityName As String, ByVal FieldName As String) As DataTable
        Return GetSelectFieldDataTable(EntityName, FieldName)
    End Function

    ''' <summary>
    ''' The text that the type column of the field lists holds for a type name, so that the type of a
    ''' chosen field can be compared with it.
    ''' </summary>
    Private Function GetLocalizedString(ByVal TypeName As String) As String
        Return GetDataType(TypeName)
    End Function

End Class
