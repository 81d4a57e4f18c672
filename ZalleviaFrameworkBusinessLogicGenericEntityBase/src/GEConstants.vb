''' <summary>
''' Messages of the generic entity, with the values they name filled in.
''' </summary>
Public NotInheritable Class GEConstants

    ''' <summary>The three data operations on a record.</summary>
    Public Enum CRUDActions
        Create
        Update
        Delete
    End Enum

    Public Const ConflictWizardUnresolvedMessage As String = "The record was changed by another user and the conflict was not resolved, so the record was not saved."
    Public Const IndexOutOfRangeMessage As String = "The index is outside the range of the collection."

    Private Sub New()
    End Sub

    Public Shared Function PermissionDeniedRecordMessage(ByVal Operation As String, ByVal Entity As String) As String
        Return String.Format("You do not have {0} permission for {1} records.", Operation, Entity)
    End Function

    Public Shared Function DeleteFailureDependenciesExistMessage(ByVal EntityDisplayName As String, ByVal RecordID As Long) As String
        Return String.Format("{0} record {1} cannot be deleted because other records depend on it.", EntityDisplayName, RecordID)
    End Function

    Public Shared Function DeleteFailureBeforeRecordDeletedMessage(ByVal EntityDisplayName As String, ByVal RecordID As Long) As String
        Return String.Format("{0} record {1} was not deleted: the before-delete event refused it.", EntityDisplayName, RecordID)
    End Function

    Public Shared Function DisplayDuplicatesCaption(ByVal EntityDisplayName As String) As String
        Return String.Format("Duplicate {0} Records", EntityDisplayName)
    End Function

    Public Shared Function MissingEntityDatabaseObjectMessage(ByVal Action As String, ByVal Entity As String) As String
        Return String.Format("Entity {1} has no stored procedure for {0}.", Action, Entity)
    End Function

    Public Shared Function GESaveSubTypeTransactionErrorMessage(ByVal EntityDisplayName As String) As String
        Return String.Format("The {0} sub-type record is being edited in a transaction and is saved with its parent record.", EntityDisplayName)
    End Function

    Public Shared Function CreateFailedUniqueKeyViolationMessage(ByVal EntityDisplayName As String) As String
        Return String.Format("The {0} record was not created: a record with the same unique values already exists.", EntityDisplayName)
    End Function

    Public Shared Function UpdateFailedUniqueKeyViolationMessage(ByVal EntityDisplayName As String, ByVal RecordID As Long) As String
        Return String.Format("{0} record {1} was not updated: a record with the same unique values already exists.", EntityDisplayName, RecordID)
    End Function

    Public Shared Function LogDuplicatesFailureMessage(ByVal Entity As String) As String
        Return String.Format("The potential duplicates of the {0} record could not be logged.", Entity)
    End Function

    Public Shared Function DuplicateCheckFailureMessage(ByVal Entity As String) As String
        Return String.Format("The {0} record duplicates an existing record.", Entity)
    End Function

    Public Shared Function GenericEntitySQLExceptionMessage(ByVal Entity As String, ByVal Operation As String) As String
        Return String.Format("No SQL could be built to {1} the {0} record.", Entity, Operation)
    End Function

    Public Shared Function GEDatabaseOperationExceptionMessage(ByVal Entity As String, ByVal Operation As String, ByVal SQL As String) As String
        Return String.Format("The {1} of the {0} record failed in the database. SQL: {2}", Entity, Operation, SQL)
    End Function

    Public Shared Function RecordNotFoundMessage(ByVal Entity As String, ByVal RecordID As Long) As String
        Return String.Format("{0} record {1} was not found.", Entity, RecordID)
    End Function

    Public Shared Function GETransactionMismatchExceptionMessage(ByVal GETransactionID As String, ByVal NewTransactionID As String) As String
        Return String.Format("The entity object is in transaction {0} and cannot take part in transaction {1}.", GETransactionID, NewTransactionID)
    End Function

    Public Shared Function DuplicateCheckMessageCaption(ByVal EntityDisplayName As String) As String
        Return String.Format("{0} Duplicate Check", EntityDisplayName)
    End Function

    Public Shared Function ExactDuplicateRecordQueryMessage(ByVal Count As Integer) As String
        Return String.Format("{0} exact duplicate record(s) found. Do you want to see them?", Count)
    End Function

    Public Shared Function PotentialDuplicateRecordQueryMessage(ByVal Count As Integer) As String
        Return String.Format("{0} potential duplicate record(s) found.", Count)
    End Function
End Class

''' <summary>
''' Names and operator texts that the search dialogs share.
''' </summary>
Public NotInheritable Class GEBaseConstants

    Private Sub New()
    End Sub

    ''' <summary>
    ''' The text shown for a search operator: localized for the user's culture when credentials
    ''' are given, else the operator itself.
    ''' </summary>
    Public Shared Function GetOperatorText(ByVal OperatorName As String, Optional ByVal UserCredentials As UserCredentials = Nothing) As String
        If UserCredentials Is Nothing Then Return OperatorName
        Return CultureUtility.GetCultureLocal(GetOperatorName() & " " & OperatorName, OperatorName, UserCredentials)
    End Function

    ''' <summary>The name of the operator column of the search dialogs.</summary>
    Public Shared Function GetOperatorName() As String
        Return "Operator"
    End Function

    ''' <summary>
    ''' The name of a column of the field lists. The dialogs read the cells back under the same
    ''' name, so the name is the column name.
    ''' </summary>
    Public Shared Function GetFieldTextName(ByVal FieldTextName As String) As String
        Return FieldTextName
    End Function

    ''' <summary>
    ''' The search type of a SQL data type: Number, Char, Memo, Date or Boolean. A type name
    ''' already in one of these groups (such as "number" or "Char") gives its group, so a field's
    ''' type can be compared with a group; any other name is returned as it is.
    ''' </summary>
    Public Shared Function GetDataType(ByVal SQLDataType As String) As String
        Select Case LCase(Trim(SQLDataType))
            Case "number", "bigint", "int", "integer", "smallint", "tinyint", "decimal", "numeric", "money", "smallmoney", "float", "real"
                Return "Number"
            Case "char", "nchar", "varchar", "nvarchar", "uniqueidentifier"
                Return "Char"
            Case "memo", "text", "ntext", "varchar(max)", "nvarchar(max)"
                Return "Memo"
            Case "date", "datetime", "smalldatetime", "datetime2", "time"
                Return "Date"
            Case "boolean", "bit"
                Return "Boolean"
            Case Else
                Return SQLDataType
        End Select
    End Function
End Class
