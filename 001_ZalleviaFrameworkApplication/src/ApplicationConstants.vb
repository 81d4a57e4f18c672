''' <summary>
''' The constants that the application classes use without qualification: command strings, SQL
''' pieces, licence asset names and the column names of the view definition.
''' </summary>
Friend Module ApplicationConstants
    ' Command strings (CommandParser): "Orders.RECD:42", "Orders.ENTTY:42",
    ' "Orders.PARAMS(a=1.b=2)" and "Orders.RECD:42.PARAMS(a=1)". The parser reads the keyword and
    ' its separator as 5, 6 and 7 characters.
    Friend Const CMD_RECORD As String = "RECD"
    Friend Const CMD_ENTITY As String = "ENTTY"
    Friend Const CMD_PARAM As String = "PARAMS"
    Friend Const MSI_COMMAND_SEPARATOR As String = "."
    Friend Const MSI_PARAMETER_SEPARATOR As String = ":"
    Friend Const PARAM_START_CHAR As String = "("
    Friend Const PARAM_EQUALS_CHAR As String = "="
    Friend Const PARAM_END_CHAR As String = ")"

    ' EntityInfo
    Friend Const EMPTY_STRING As String = Constants.EMPTY_STRING
    Friend Const PERIOD As String = Constants.PERIOD
    Friend Const SELECT_KEYWORD As String = Constants.SELECT_KEYWORD
    Friend Const FROM_KEYWORD As String = Constants.FROM_KEYWORD
    Friend Const WHERE_KEYWORD As String = Constants.WHERE_KEYWORD
    Friend Const AND_KEYWORD As String = "AND"
    Friend Const COUNT_FUNCTION As String = "COUNT"
    Friend Const FIELD_ALL As String = "(*)"
    ''' <summary>
    ''' The record form name is the entity name, this token and the record ID joined by periods.
    ''' </summary>
    Friend Const PARAM_TOKEN As String = "ID"
    ''' <summary>
    ''' The ID column of every base view, also the name of the parameter that carries it.
    ''' </summary>
    Friend Const RECORDID_PARAM As String = "ID"
    Friend Const ENTITYPERMISSIONS_VIEW As String = "spGetEntityPermissions"
    Friend Const ENTITY_PARAM As String = "@EntityID"
    Friend Const USERLISTID_PARAM As String = "@UserListID"
    ''' <summary>
    ''' The licence asset key of an entity action is the entity ID, the entity name and one of
    ''' these, joined by periods.
    ''' </summary>
    Friend Const LOBJ_VIEWER_ACT_FULLNAME As String = "Viewer"
    Friend Const LOBJ_CREATE_ACT_FULLNAME As String = "Create"
    Friend Const LOBJ_EDIT_ACT_FULLNAME As String = "Edit"
    Friend Const LOBJ_DELETE_ACT_NAME As String = "Delete"
    ''' <summary>
    ''' Compared with the trimmed, upper-cased InPlaceEditingStartLocation.
    ''' </summary>
    Friend Const LOBJ_INPLACEEDITINGPLOCATION_GRID As String = "GRID"
    Friend Const LICENSING_ASSEMBLY As String = "ZalleviaFrameworkLicensing"
    Friend Const LICENSING_MANAGER_CLASS As String = "Zallevia.Framework.Licensing.Licensing5Manager"

    ' ViewField
    Friend Const ENTITY_ATTRIBUTES_TABLE As String = "EntityAttributes"
    Friend Const ENTITY_PASSWORD_COLUMN As String = "Password"
    ''' <summary>
    ''' Compared with the upper-cased entity name.
    ''' </summary>
    Friend Const ENTITY_PERSONS As String = "PERSONS"

    ' ViewInfo: the view entity, the definition procedure and its five result tables.
    Friend Const ENTITY_VIEWS As String = "Views"
    Friend Const ENTITY_VIEW_EMAIL_RECIPIENTS As String = "vwViewEmailRecipients"
    Friend Const STORED_PROC_SPROC_GET_VIEW_DEFINITION As String = "..spGetViewDefinition"
    Friend Const PARAM_VIEW_ID As String = "@ViewID"
    ''' <summary>
    ''' The view entity object's function that gives the WHERE text.
    ''' </summary>
    Friend Const PROPERTY_NAME_VIEW_DEFINITION_WHERE_SQL As String = "GetWhereSQL"
    ''' <summary>
    ''' A view whose SQL holds both markers prompts for its parameters.
    ''' </summary>
    Friend Const TEXT_STORED_PROC_PARAMETER_START As String = "{?"
    Friend Const TEXT_STORED_PROC_PARAMETER_END As String = "?}"
    ' Values compared with trimmed, upper-cased column text.
    Friend Const TYPE_TO_RECIPIENT As String = "TO"
    Friend Const TYPE_CC_RECIPIENT As String = "CC"
    Friend Const TYPE_BCC_RECIPIENT As String = "BCC"
    Friend Const VIEW_OUTPUT_MODE_EMAIL As String = "EMAIL"
    Friend Const VIEW_OUTPUT_MODE_FILE As String = "FILE"
    Friend Const VIEW_OUTPUT_MODE_PRINT As String = "PRINT"
    Friend Const VIEW_OUTPUT_TYPE_EXCEL As String = "EXCEL"
    Friend Const VIEW_OUTPUT_TYPE_REPORT As String = "REPORT"
    Friend Const VIEW_OUTPUT_TYPE_VIEW As String = "VIEW"
    Friend Const VIEW_AUTO_REFRESH_NONE As String = "NONE"
    Friend Const VIEW_AUTO_REFRESH_INTERVAL_BASED As String = "INTERVAL BASED"
    Friend Const VIEW_AUTO_REFRESH_LOCAL_DATA_CHANGES As String = "LOCAL DATA CHANGES"
    ' Columns of the recipients view.
    Friend Const FIELD_VIEW_EMAIL_RECIPIENTS_VIEW_ID As String = "ViewID"
    Friend Const FIELD_VIEW_EMAIL_RECIPIENTS_EMAIL_ADDRESS As String = "EmailAddress"
    Friend Const FIELD_VIEW_EMAIL_RECIPIENTS_RECIPIENT_TYPE As String = "RecipientType"
    ' Columns of result tables 2 (SQL pieces), 3 (sort fields) and 4 (sub-views).
    Friend Const FIELD_VIEW_FIELDS_VIEW_FIELD As String = "ViewField"
    Friend Const FIELD_VIEW_FIELDS_VIEW_FIELD_ID As String = "ViewFieldID"
    Friend Const FIELD_VIEW_SORT_FIELDS_VIEW_FIELD As String = "ViewField"
    Friend Const FIELD_VIEW_SORT_FIELDS_SORT_DESCENDING As String = "SortDescending"
    Friend Const FIELD_SUBVIEWS_ALLOW_DELETE As String = "AllowDelete"
    Friend Const FIELD_SUBVIEWS_ALLOW_EDIT As String = "AllowEdit"
    Friend Const FIELD_SUBVIEWS_APPEND_TO_PARENT_QUERY As String = "AppendToParentQuery"
    Friend Const FIELD_SUBVIEWS_ENTITY As String = "Entity"
    Friend Const FIELD_SUBVIEWS_ENTITY_ID As String = "EntityID"
    Friend Const FIELD_SUBVIEWS_FOREIGN_KEY_FIELD_NAME As String = "ForeignKeyFieldName"
    Friend Const FIELD_SUBVIEWS_SUBVIEW_ENTITY_BASE_ENTITY_NAME As String = "SubViewEntityBaseEntityName"
    Friend Const FIELD_SUBVIEWS_SUBVIEW_FIELD As String = "SubViewField"
    Friend Const FIELD_SUBVIEWS_VIEW As String = "View"
    Friend Const FIELD_SUBVIEWS_VIEW_ENTITY_BASE_VIEW_NAME As String = "ViewEntityBaseViewName"
    ' Columns of result table 0 (the view).
    Friend Const FIELD_VIEWS_ALT_ROW_BACK_COLOR As String = "AltRowBackColor"
    Friend Const FIELD_VIEWS_APPEND_DATE_TO_FILE_NAME As String = "AppendDateToFileName"
    Friend Const FIELD_VIEWS_AUTO_REFRESH_INTERVAL As String = "AutoRefreshInterval"
    Friend Const FIELD_VIEWS_AUTO_REFRESH_MODE As String = "AutoRefreshMode"
    Friend Const FIELD_VIEWS_BASE_DATABASE As String = "BaseDatabase"
    Friend Const FIELD_VIEWS_BASE_VIEW As String = "BaseView"
    Friend Const FIELD_VIEWS_ENTITY As String = "Entity"
    Friend Const FIELD_VIEWS_ENTITY_ID As String = "EntityID"
    Friend Const FIELD_VIEWS_FIELD_LEVEL_FORMATTING_ENABLED As String = "FieldLevelFormattingEnabled"
    Friend Const FIELD_VIEWS_FONT_BOLD As String = "FontBold"
    Friend Const FIELD_VIEWS_FONT_ITALIC As String = "FontItalic"
    Friend Const FIELD_VIEWS_FONT_NAME As String = "FontName"
    Friend Const FIELD_VIEWS_FONT_SIZE As String = "FontSize"
    Friend Const FIELD_VIEWS_FONT_UNDERLINE As String = "FontUnderline"
    Friend Const FIELD_VIEWS_FORM_TEMPLATE_ID As String = "FormTemplateID"
    Friend Const FIELD_VIEWS_GROUPING_CAPTION As String = "GroupingCaption"
    Friend Const FIELD_VIEWS_GROUPING_ENABLED As String = "GroupingEnabled"
    Friend Const FIELD_VIEWS_GROUPING_STRATEGY As String = "GroupingStrategy"
    Friend Const FIELD_VIEWS_GROUPING_SUBTOTAL As String = "GroupingSubtotal"
    Friend Const FIELD_VIEWS_GROUP_BY_FIELD As String = "GroupByField"
    Friend Const FIELD_VIEWS_IS_SCHEDULED As String = "IsScheduled"
    Friend Const FIELD_VIEWS_OUTPUT_FILE_DIRECTORY As String = "OutputFileDirectory"
    Friend Const FIELD_VIEWS_OUTPUT_FILE_NAME As String = "OutputFileName"
    Friend Const FIELD_VIEWS_OUTPUT_MODE As String = "OutputMode"
    Friend Const FIELD_VIEWS_OUTPUT_PRINTER As String = "OutputPrinter"
    Friend Const FIELD_VIEWS_OUTPUT_TYPE As String = "OutputType"
    Friend Const FIELD_VIEWS_PAGING_ENABLED As String = "PagingEnabled"
    Friend Const FIELD_VIEWS_PAGING_SIZE As String = "PagingSize"
    Friend Const FIELD_VIEWS_RECORD_TEMPLATE_ID As String = "RecordTemplateID"
    Friend Const FIELD_VIEWS_REPORT As String = "Report"
    Friend Const FIELD_VIEWS_ROW_BACK_COLOR As String = "RowBackColor"
    Friend Const FIELD_VIEWS_ROW_HEIGHT As String = "RowHeight"
    Friend Const FIELD_VIEWS_SCHEDULED_TASK_ID As String = "ScheduledTaskID"
    Friend Const FIELD_VIEWS_SHOW_PREVIEW_PANE As String = "ShowPreviewPane"
    Friend Const FIELD_VIEWS_SHOW_REFRESH_INTERVAL_TIMER As String = "ShowRefreshIntervalTimer"
    Friend Const FIELD_VIEWS_TEXT_COLOR As String = "TextColor"
    Friend Const FIELD_VIEWS_USE_CUSTOM_FORMATTING As String = "UseCustomFormatting"
    Friend Const FIELD_VIEWS_VIEW As String = "Name"
    Friend Const FIELD_VIEWS_VIEW_ENTITY_BASE_VIEW_NAME As String = "EntityBaseViewName"
    Friend Const FIELD_VIEWS_VIEW_TYPE As String = "ViewType"
    Friend Const FIELD_VIEWS_VIEW_TYPE_ID As String = "ViewTypeID"
    Friend Const FIELD_VIEWS_WRAP_CAPTION As String = "WrapCaption"
End Module

''' <summary>
''' The extended types of entity fields that ViewField tells apart; a field's ExtendedType text is
''' compared with the name.
''' </summary>
Friend Enum ExtendedType
    Image
End Enum
