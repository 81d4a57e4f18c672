''' <summary>
''' Culture string names, default texts, column names and SQL pieces of the record history form.
''' The column names are those of the result of spGetEntityRecordHistory.
''' </summary>
Public NotInheritable Class ConstantsPart2
    Public Const ID As String = "ID"
    Public Const RecordIDColumn As String = "RecordID"
    Public Const CurrentFieldName As String = "Restorable"
    Public Const VersionText As String = "VersionNum"
    Public Const ChangeDateText As String = "DateUpdated"
    Public Const EditorText As String = "WhoUpdatedDisplay"
    Public Const ChangesText As String = "Changes"
    Public Const CommentText As String = "Comments"

    Public Const ChangeDateCaption As String = "Date Updated"
    Public Const ChangeDateCultureKey As String = "EntityRecordHistoryForm.DateUpdated"
    Public Const EditorCaption As String = "Updated By"
    Public Const EditorCultureKey As String = "EntityRecordHistoryForm.UpdatedBy"
    Public Const ChangesCultureKey As String = "EntityRecordHistoryForm.Changes"
    Public Const CommentCultureKey As String = "EntityRecordHistoryForm.Comments"
    Public Const ViewDataText As String = "View Data"
    Public Const ViewDataCultureKey As String = "EntityRecordHistoryForm.ViewData"
    Public Const RestoreText As String = "Restore"
    Public Const RestoreCultureKey As String = "EntityRecordHistoryForm.Restore"
    Public Const CloseText As String = "Close"
    Public Const CloseCultureKey As String = "EntityRecordHistoryForm.Close"

    ''' <summary>
    ''' The caption is formatted with the entity display name, the record ID and the record name.
    ''' </summary>
    Public Const RecordHistoryFormCaptionMessage As String = "Record History - "
    Public Const MsgSimpleMsgWithMessageParam As String = "{0} {1} {2}"
    Public Const RecordHistoryMsgBoxCaptionKey As String = "EntityRecordHistoryForm.MsgBoxCaption"
    Public Const RecordHistoryRestoreSingleMsg As String = "EntityRecordHistoryForm.RestoreVersion"
    Public Const RecordHistoryRestoreMsg As String = "Restore the record to the version saved on {0}?"
    Public Const RecordHistoryRestoreNotAllowedKey As String = "EntityRecordHistoryForm.RestoreNotAllowed"
    Public Const MsgPermissionNotGrantedMsg As String = "You do not have permission to restore this record."
    Public Const SingleSpace As String = " "

    ''' <summary>
    ''' The parameter names of spGetEntityRecordHistory.
    ''' </summary>
    Public Const EntityFieldName As String = "@EntityID"
    Public Const RecordFieldName As String = "@RecordID"

    ''' <summary>
    ''' SelectCommandText, the entities database, RecordText, VersionText, EqualsText and the
    ''' version make the query of one version's saved content.
    ''' </summary>
    Public Const SelectCommandText As String = "SELECT RecordXML FROM "
    Public Const RecordText As String = "..EntityRecordVersions WHERE "
    Public Const EqualsText As String = "="
    ''' <summary>
    ''' The prefix that tells MitaNexBase.Load a string of XML from a file name.
    ''' </summary>
    Public Const XMLContentType As String = "<"
End Class
