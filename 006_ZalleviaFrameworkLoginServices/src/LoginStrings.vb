''' <summary>
''' The resource keys of the texts LoginDialog shows for a blank field and before it saves a
''' password; each names an entry of LoginConstantsResource, read through GetLocalizedString.
''' </summary>
Friend NotInheritable Class LoginStrings
    Public Const SERVER_BLANK_MSG As String = LoginConstants.MISSING_SERVER_MESSAGE
    Public Const USERS_DB_BLANK_MSG As String = LoginConstants.MISSING_USERS_DATABASE_MESSAGE
    Public Const ENTITIES_DB_BLANK_MSG As String = LoginConstants.MISSING_ENTITIES_DATABASE_MESSAGE
    Public Const USERNAME_BLANK_MSG As String = LoginConstants.MISSING_USER_MESSAGE
    Public Const PASSWORD_BLANK_MSG As String = LoginConstants.MISSING_PASSWORD_MESSAGE
    ''' <summary>
    ''' A format text: {0}, {1} and {2} take line breaks.
    ''' </summary>
    Public Const WARNING_SAVING_PASSWORD_MSG As String = LoginConstants.SAVE_PASSWORD_TO_FILE_WARNING_PROMPT

    Private Sub New()
    End Sub
End Class
