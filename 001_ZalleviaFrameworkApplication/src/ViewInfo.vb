' Loads one saved view definition from the database in a single stored procedure call and exposes
' it as read-only settings: output and scheduling, grid formatting, grouping, paging,
' auto-refresh, fields, sub-views, primary sort and the view's SQL. The constructor does nearly
' all the work. It copies the first result table's single row into fields and into a
' case-insensitive name/value table, joins the SQL fragment rows into one statement, and builds
' the field and sub-view collections. Other state fills in on demand: e-mail recipients load on
' the first read of EmailRecipients, and the clause texts are split out by ParseViewSQL the first
' time SelectSQL, FromSQL, WhereSQL or OrderBySQL finds its field unset.
' LoadEmailRecipientsToArrays reads the recipient array directly, so it sees loaded recipients
' only after EmailRecipients has been read.
Imports Zallevia.Framework.DataServices
Imports Zallevia.Framework.BusinessLogic.GenericEntity
Imports System.Reflection
Imports Zallevia.Framework.ExceptionManagement

''' <summary>
''' Each instance is bound to one view ID and to the credentials it was built with. The DataAction
''' and ValroVan objects created in the constructor are reused by every member that queries later:
''' getRecipients, ViewSQLStatement and WhereSQL.
''' </summary>
Public Class ViewInfo
    ''' <summary>
    ''' Also handed to SQLStatement when ViewSQLStatement builds the parsed statement, so parsing
    ''' uses the same credentials as loading.
    ''' </summary>
    Private m_oDA As DataAction ' The DataAction that will execute stored procs
    ''' <summary>
    ''' Shared by getRecipients, which asks it for the views entity's base database, and by
    ''' WhereSQL, which asks it for the view as an entity object.
    ''' </summary>
    Private m_oApp As ValroVan
    ''' <summary>
    ''' Set before the recipient query runs, so getRecipients runs at most once per instance, even
    ''' when that query throws.
    ''' </summary>
    Private m_bRecipientsLoaded As Boolean = False
    ''' <summary>
    ''' Starts with a single default element. getRecipients replaces it with an array one element
    ''' longer than the number of recipient rows, and the last element keeps its default values.
    ''' </summary>
    Private m_aRecipients(0) As ViewEmailRecipient
    Private m_oUserCredentials As UserCredentials
    Private m_dsView As DataSet
    ''' <summary>
    ''' Stays -1 until the constructor stores the requested ID. WhereSQL's reflection fallback runs
    ''' only for IDs above zero.
    ''' </summary>
    Private m_lViewID As Long = -1
    Private m_sViewName As String
    Private m_lEntityID As Long
    Private m_sEntityName As String
    Private m_sBaseDatabase As String
    Private m_sBaseView As String
    Private m_sEntityBaseViewName As String
    ''' <summary>
    ''' The whole statement, assembled once by buildViewSQL from the SQL fragment rows.
    ''' IsPromptedView and ViewSQLStatement are both derived from it.
    ''' </summary>
    Private m_sViewSQL As String
    ''' <summary>
    ''' The parsed form of m_sViewSQL, built on first access and then reused by ParseViewSQL.
    ''' </summary>
    Private m_oViewSQLStatement As SQLStatement
    ''' <summary>
    ''' Nothing means the clauses have not been parsed yet. ParseViewSQL sets this field and the
    ''' five below it together, each to the clause text or to an empty string.
    ''' </summary>
    Private m_sSelectSQL As String
    Private m_sFromSQL As String
    Private m_sWhereSQL As String
    Private m_sGroupBySQL As String
    Private m_sHavingSQL As String
    Private m_sOrderBySQL As String
    Private m_bIsPromptedView As Boolean = False
    Private m_oViewFields As ViewFields
    ''' <summary>
    ''' Taken only from the first row of the sort-field table. It stays an empty string, with
    ''' ascending order, when that table has no rows.
    ''' </summary>
    Private m_sPrimarySortField As String = ""
    Private m_bPrimarySortAsc As Boolean = True
    Private m_oSubViews As SubViews
    ''' <summary>
    ''' Maps each column name of the view row to its value, with case-insensitive lookup. It backs
    ''' the default ValueExists property and Value.
    ''' </summary>
    Private m_htValues As Hashtable
    Private m_bPagingEnabled As Boolean = True
    ''' <summary>
    ''' The 1000 is overwritten in the constructor with the view row's value, through the PagingSize
    ''' setter, which raises anything below 1 to 1.
    ''' </summary>
    Private m_iPagingSize As Integer = 1000
    Private m_bIsScheduled As Boolean = False
    Private m_lScheduledTaskID As Long = -1
    Private m_eOutputType As ViewOutputType = ViewOutputType.View
    Private m_eOutputMode As ViewOutputMode = ViewOutputMode.Email
    Private m_sReport As String
    Private m_sOutputFileDirectory As String
    Private m_sOutputFileName As String
    Private m_bAppendDateToFileName As Boolean
    Private m_sOutputPrinter As String
    Private m_lViewTypeID As Long
    Private m_sViewType As String
    Private m_bCustomFormatting As Boolean
    Private m_bWrapCaption As Boolean = False
    Private m_sFontName As String
    Private m_fFontSize As Single
    Private m_bFontBold As Boolean
    Private m_bFontItalic As Boolean
    Private m_bFontUnderline As Boolean
    ''' <summary>
    ''' The colour fields hold 32-bit ARGB values widened to Long. The colour properties narrow them
    ''' back to Integer for Color.FromArgb.
    ''' </summary>
    Private m_lTextColor As Long
    Private m_lRowBackColor As Long
    Private m_iRowHeight As Integer
    Private m_lAltRowBackColor As Long
    Private m_bFieldLevelFormatting As Boolean
    Private m_eAutoRefreshMode As ViewAutoRefreshMode = ViewAutoRefreshMode.None
    ''' <summary>
    ''' The 5 holds only until construction finishes. The constructor replaces it with the row's
    ''' value, or with 15 when that value can't be converted.
    ''' </summary>
    Private m_fAutoRefreshInterval As Single = 5
    Private m_bShowRefreshIntervalTimer As Boolean = False
    Private m_bShowPreviewPane As Boolean
    ''' <summary>
    ''' Keeps -1 when the row's template ID is null. The same holds for the record template ID
    ''' below.
    ''' </summary>
    Private m_lFormTemplateID As Long = -1
    Private m_lRecordTemplateID As Long = -1
    Private m_bGroupingEnabled As Boolean ' Shows whether the View uses Default Group By Columns
    Private m_sGroupField As String
    ''' <summary>
    ''' True only when the row's grouping strategy equals -1. A null strategy leaves it False.
    ''' </summary>
    Private m_bIsCustomSQL As Boolean
    Private m_sGroupingCaption As String  ' The Group BY caption
    ''' <summary>
    ''' Holds the stored integer cast to the grid's enum member with the same numeric value.
    ''' </summary>
    Private m_eGroupingSubtotalPosition As C1.Win.C1FlexGrid.SubtotalPositionEnum

    ''' <summary>
    ''' This property and Application return the same ValroVan created in the constructor. Only
    ''' their access level differs.
    ''' </summary>
    Friend ReadOnly Property ApplicationObject() As ValroVan
        Get
            Return m_oApp
        End Get
    End Property
    Public ReadOnly Property Application() As ValroVan
        Get
            Return m_oApp
        End Get
    End Property
    Public Enum ViewAutoRefreshMode
        None
        LocalDataChanges
        IntervalBased
    End Enum
    ''' <summary>
    ''' Chosen in the constructor by matching the trimmed, upper-cased mode text. Unmatched text, or
    ''' a failure reading the column, leaves None.
    ''' </summary>
    Public ReadOnly Property AutoRefreshMode() As ViewAutoRefreshMode
        Get
            Return m_eAutoRefreshMode
        End Get
    End Property
    ''' <summary>
    ''' Usually the row's value. It is 15 when the stored value can't be converted to Single.
    ''' </summary>
    Public ReadOnly Property AutoRefreshInterval() As Single
        Get
            Return m_fAutoRefreshInterval
        End Get
    End Property
    ''' <summary>
    ''' True when the stored flag can't be converted, so a missing or bad value shows the timer.
    ''' </summary>
    Public ReadOnly Property ShowRefreshIntervalTimer() As Boolean
        Get
            Return m_bShowRefreshIntervalTimer
        End Get
    End Property
    Public ReadOnly Property IsScheduled() As Boolean
        Get
            Return m_bIsScheduled
        End Get
    End Property
    Public ReadOnly Property ScheduledTaskID() As Long
        Get
            Return m_lScheduledTaskID
        End Get
    End Property
    ''' <summary>
    ''' In the database the recipient type is stored as text. getRecipients compares it, trimmed and
    ''' upper-cased, with the TYPE_* constants.
    ''' </summary>
    Public Enum ViewEmailRecipientType
        ToRecipient
        CCRecipient
        BCCRecipient
    End Enum
    Public Structure ViewEmailRecipient
        Public EmailAddress As String
        Public RecipientType As ViewEmailRecipientType
    End Structure
    Public Enum ViewOutputMode
        Email
        File
        Print
    End Enum
    Public Enum ViewOutputType
        View
        Report
        Excel
    End Enum
    ''' <summary>
    ''' Defaults to View when the row's output type text matches none of the three output type
    ''' constants.
    ''' </summary>
    Public ReadOnly Property OutputType() As ViewOutputType
        Get
            Return m_eOutputType
        End Get
    End Property
    ''' <summary>
    ''' Defaults to Email when the row's output mode text matches none of the three output mode
    ''' constants.
    ''' </summary>
    Public ReadOnly Property OutputMode() As ViewOutputMode
        Get
            Return m_eOutputMode
        End Get
    End Property
    ''' <summary>
    ''' Splits the cached recipients into three arrays by type and replaces whatever arrays the
    ''' caller passed in. It reads m_aRecipients directly, without the lazy load, so read
    ''' EmailRecipients first. Otherwise it walks the initial one-element default array.
    ''' </summary>
    Public Sub LoadEmailRecipientsToArrays(ByRef ToList() As String, ByRef CCList() As String, _
        ByRef BCCList() As String)
        Dim udtRecipient As ViewEmailRecipient
        ' Each list starts with one slot. Every address grows the list by one and is written into
        ' the slot just before the new last one. After n addresses a list therefore holds n+1
        ' elements, with the addresses at 0 to n-1 and Nothing in the last. Example: two To
        ' addresses leave ToList with length 3 and index 2 empty.
        ReDim ToList(0)
        ReDim CCList(0)
        ReDim BCCList(0)

        ' Walks the array in stored order, so within each list the addresses keep the order of the
        ' recipient rows.
        For Each udtRecipient In m_aRecipients
            Select Case udtRecipient.RecipientType
                Case ViewEmailRecipientType.ToRecipient
                    ReDim Preserve ToList(UBound(ToList) + 1)
                    ToList(UBound(ToList) - 1) = udtRecipient.EmailAddress
                Case ViewEmailRecipientType.CCRecipient
                    ReDim Preserve CCList(UBound(CCList) + 1)
                    CCList(UBound(CCList) - 1) = udtRecipient.EmailAddress
                Case ViewEmailRecipientType.BCCRecipient
                    ReDim Preserve BCCList(UBound(BCCList) + 1)
                    BCCList(UBound(BCCList) - 1) = udtRecipient.EmailAddress
            End Select
        Next
    End Sub
    ''' <summary>
    ''' Triggers the one-time recipient load. Later reads return the same array instance, so a
    ''' change a caller makes to its elements is seen by every other caller.
    ''' </summary>
    Public ReadOnly Property EmailRecipients() As ViewEmailRecipient()
        Get
            ' This hides all of the ado functionality
            ' and exposes the contents of the recordset to the user as a structure

            If Not m_bRecipientsLoaded Then getRecipients()
            Return m_aRecipients
        End Get
    End Property
    ''' <summary>
    ''' Queries the recipient table in the views entity's base database for this view's ID, with the
    ''' data cache bypassed, and fills m_aRecipients in row order.
    ''' </summary>
    Private Sub getRecipients() ' Should be invoked internally
        m_bRecipientsLoaded = True
        Dim dt As DataTable
        Dim rowtemp As DataRow
        Dim intCounter As Integer
        Dim strDB As String = m_oApp.GetEntityBaseDatabase(ENTITY_VIEWS)
        Dim strSQL As String

        ' The table is named as database..table, which leaves the schema to the server's default.
        ' The view ID is a Long, so it is concatenated as plain digits.
        strSQL = "SELECT * FROM " & strDB & ".." & ENTITY_VIEW_EMAIL_RECIPIENTS & " WHERE " & FIELD_VIEW_EMAIL_RECIPIENTS_VIEW_ID & "=" & m_lViewID
        dt = m_oDA.GetDataTable(strSQL, IZalleviaDataAction.DSLCacheSetting.BypassCache)
        ' ReDim takes an upper bound, so giving it the row count creates Count+1 elements. The
        ' loop fills indexes 0 to Count-1.
        ReDim m_aRecipients(dt.Rows.Count)
        For Each rowtemp In dt.Rows
            m_aRecipients(intCounter) = New ViewEmailRecipient
            With m_aRecipients(intCounter)
                .EmailAddress = rowtemp.Item(FIELD_VIEW_EMAIL_RECIPIENTS_EMAIL_ADDRESS).ToString.Trim
                ' A type text that matches none of the three constants leaves RecipientType at its
                ' default, ToRecipient, because the enum field of a new structure is 0.
                Select Case rowtemp.Item(FIELD_VIEW_EMAIL_RECIPIENTS_RECIPIENT_TYPE).ToString.Trim.ToUpper
                    Case TYPE_TO_RECIPIENT
                        .RecipientType = ViewEmailRecipientType.ToRecipient
                    Case TYPE_CC_RECIPIENT
                        .RecipientType = ViewEmailRecipientType.CCRecipient
                    Case TYPE_BCC_RECIPIENT
                        .RecipientType = ViewEmailRecipientType.BCCRecipient
                End Select
            End With
            intCounter += 1
        Next
    End Sub
    Public ReadOnly Property Report() As String
        Get
            Return m_sReport
        End Get
    End Property
    Public ReadOnly Property OutputFileDirectory() As String
        Get
            Return m_sOutputFileDirectory
        End Get
    End Property
    Public ReadOnly Property OutputFileName() As String
        Get
            Return m_sOutputFileName
        End Get
    End Property
    Public ReadOnly Property AppendDateToFileName() As Boolean
        Get
            Return m_bAppendDateToFileName
        End Get
    End Property
    Public ReadOnly Property OutputPrinter() As String
        Get
            Return m_sOutputPrinter
        End Get
    End Property
    Public ReadOnly Property ViewTypeID() As Long
        Get
            Return m_lViewTypeID
        End Get
    End Property
    Public ReadOnly Property ViewType() As String
        Get
            Return m_sViewType
        End Get
    End Property
    Public ReadOnly Property CustomFormatting() As Boolean
        Get
            Return m_bCustomFormatting
        End Get
    End Property
    Public ReadOnly Property WrapCaption() As Boolean
        Get
            WrapCaption = m_bWrapCaption
        End Get
    End Property
    Public ReadOnly Property FontName() As String
        Get
            FontName = m_sFontName
        End Get
    End Property
    Public ReadOnly Property FontSize() As Single
        Get
            FontSize = m_fFontSize
        End Get
    End Property
    Public ReadOnly Property FontBold() As Boolean
        Get
            FontBold = m_bFontBold
        End Get
    End Property
    Public ReadOnly Property FontItalic() As Boolean
        Get
            FontItalic = m_bFontItalic
        End Get
    End Property
    Public ReadOnly Property FontUnderline() As Boolean
        Get
            FontUnderline = m_bFontUnderline
        End Get
    End Property
    ''' <summary>
    ''' FromArgb(Integer) reads alpha from the top byte. A stored -1, with all bits set, gives
    ''' opaque white, and 0 gives fully transparent black. The other two colour properties convert
    ''' the same way.
    ''' </summary>
    Public ReadOnly Property TextColor() As System.Drawing.Color
        Get
            TextColor = System.Drawing.Color.FromArgb(CType(m_lTextColor, Integer))
        End Get
    End Property
    Public ReadOnly Property RowBackColor() As System.Drawing.Color
        Get
            RowBackColor = System.Drawing.Color.FromArgb(CType(m_lRowBackColor, Integer))
        End Get
    End Property
    Public ReadOnly Property RowHeight() As Integer
        Get
            RowHeight = m_iRowHeight
        End Get
    End Property
    Public ReadOnly Property AlternateRowBackColor() As System.Drawing.Color
        Get
            AlternateRowBackColor = System.Drawing.Color.FromArgb(CType(m_lAltRowBackColor, Integer))
        End Get
    End Property
    Public ReadOnly Property FieldLevelFormatting() As Boolean
        Get
            FieldLevelFormatting = m_bFieldLevelFormatting
        End Get
    End Property

    ''' <summary>
    ''' This is the default property, so view("Name") tests whether a column exists. Lookup ignores
    ''' case because of how the constructor builds m_htValues.
    ''' </summary>
    Default Public ReadOnly Property ValueExists(ByVal Name As String) As Boolean
        Get
            Return m_htValues.ContainsKey(Name)
        End Get
    End Property
    ''' <summary>
    ''' Returns Nothing for an unknown name. A column holding a database null comes back as
    ''' DBNull.Value, not Nothing.
    ''' </summary>
    Public ReadOnly Property Value(ByVal Name As String) As Object
        Get
            If m_htValues Is Nothing Then Return Nothing
            Return m_htValues.Item(Name)
        End Get
    End Property
    ''' <summary>
    ''' Runs the view definition proc once and reads its five result tables: 0 the view row, 1
    ''' fields, 2 SQL pieces, 3 sort fields, 4 sub-views. The DataAction and ValroVan objects
    ''' are created here from the credentials.
    ''' </summary>
    Friend Sub New(ByVal UserCredentials As UserCredentials, ByVal ViewID As Long, _
        ByVal ViewsDatabase As String)
        Dim dr As DataRow
        Dim parm(0) As IDataParameter
        Dim sv As SubView
        m_oUserCredentials = UserCredentials
        ' Both helpers are created from the same credentials and kept for the life of the
        ' instance. The lazily loaded members depend on them.
        m_oDA = New DataAction(m_oUserCredentials)
        m_oApp = New ValroVan(m_oUserCredentials)

        ' The view ID is the procedure's only parameter. It is passed as BigInt to match the Long.
        parm(0) = m_oDA.GetDataParameter(PARAM_VIEW_ID, SqlDbType.BigInt, ViewID)
        parm(0).Direction = ParameterDirection.Input
        ' The procedure name is appended directly to ViewsDatabase, so that argument must already
        ' end with whatever qualifier and separator the name needs.
        m_dsView = m_oDA.GetDataSetParametrized(ViewsDatabase & STORED_PROC_SPROC_GET_VIEW_DEFINITION, CommandType.StoredProcedure, parm)
        ' An empty first table means the ID is unknown. The exception is raised before any view
        ' field is stored.
        If m_dsView.Tables(0).Rows.Count = 0 Then
            Throw New ValroVanInvalidViewException(ViewID)
        End If
        ' Store key fields into private vars
        ' ViewID
        m_lViewID = ViewID
        dr = m_dsView.Tables(0).Rows(0)
        m_sViewName = Convert.ToString(dr.Item(FIELD_VIEWS_VIEW)).Trim
        m_lEntityID = Convert.ToInt64(dr.Item(FIELD_VIEWS_ENTITY_ID))
        m_sEntityName = Convert.ToString(dr.Item(FIELD_VIEWS_ENTITY))
        m_sBaseDatabase = Convert.ToString(dr.Item(FIELD_VIEWS_BASE_DATABASE))
        m_sBaseView = Convert.ToString(dr.Item(FIELD_VIEWS_BASE_VIEW))
        m_sEntityBaseViewName = Convert.ToString(dr.Item(FIELD_VIEWS_VIEW_ENTITY_BASE_VIEW_NAME))
        ' Store non-key fields
        PagingEnabled = Convert.ToBoolean(dr.Item(FIELD_VIEWS_PAGING_ENABLED))
        PagingSize = Convert.ToInt32(dr.Item(FIELD_VIEWS_PAGING_SIZE))
        m_bIsScheduled = Convert.ToBoolean(dr.Item(FIELD_VIEWS_IS_SCHEDULED))
        m_lScheduledTaskID = Convert.ToInt64(dr.Item(FIELD_VIEWS_SCHEDULED_TASK_ID))
        ' Get the Output Mode
        Dim strValue As String
        ' The text is trimmed and upper-cased before it is matched, so letter case and padding in
        ' the database don't matter.
        strValue = Trim(UCase(CType(dr.Item(FIELD_VIEWS_OUTPUT_MODE), String)))
        Select Case strValue
            Case VIEW_OUTPUT_MODE_EMAIL
                m_eOutputMode = ViewOutputMode.Email
            Case VIEW_OUTPUT_MODE_FILE
                m_eOutputMode = ViewOutputMode.File
            Case VIEW_OUTPUT_MODE_PRINT
                m_eOutputMode = ViewOutputMode.Print
        End Select
        ' Get the Output Type
        strValue = Trim(UCase(CType(dr.Item(FIELD_VIEWS_OUTPUT_TYPE), String)))
        Select Case strValue
            Case VIEW_OUTPUT_TYPE_EXCEL
                m_eOutputType = ViewOutputType.Excel
            Case VIEW_OUTPUT_TYPE_REPORT
                m_eOutputType = ViewOutputType.Report
            Case VIEW_OUTPUT_TYPE_VIEW
                m_eOutputType = ViewOutputType.View
        End Select

        m_sReport = Convert.ToString(dr.Item(FIELD_VIEWS_REPORT))
        m_sOutputFileDirectory = Convert.ToString(dr.Item(FIELD_VIEWS_OUTPUT_FILE_DIRECTORY))
        m_sOutputFileName = Convert.ToString(dr.Item(FIELD_VIEWS_OUTPUT_FILE_NAME))
        m_bAppendDateToFileName = Convert.ToBoolean(dr.Item(FIELD_VIEWS_APPEND_DATE_TO_FILE_NAME))
        m_sOutputPrinter = Convert.ToString(dr.Item(FIELD_VIEWS_OUTPUT_PRINTER))
        m_lViewTypeID = Convert.ToInt64(dr.Item(FIELD_VIEWS_VIEW_TYPE_ID))
        m_sViewType = Convert.ToString(dr.Item(FIELD_VIEWS_VIEW_TYPE))
        m_bCustomFormatting = Convert.ToBoolean(dr.Item(FIELD_VIEWS_USE_CUSTOM_FORMATTING))
        m_bWrapCaption = Convert.ToBoolean(dr.Item(FIELD_VIEWS_WRAP_CAPTION))
        m_sFontName = Convert.ToString(dr.Item(FIELD_VIEWS_FONT_NAME))
        m_fFontSize = Convert.ToSingle(dr.Item(FIELD_VIEWS_FONT_SIZE))
        m_bFontBold = Convert.ToBoolean(dr.Item(FIELD_VIEWS_FONT_BOLD))
        m_bFontItalic = Convert.ToBoolean(dr.Item(FIELD_VIEWS_FONT_ITALIC))
        m_bFontUnderline = Convert.ToBoolean(dr.Item(FIELD_VIEWS_FONT_UNDERLINE))
        ' Read as Int32 and stored in the Long fields. The colour properties turn them back into
        ' colours.
        m_lTextColor = Convert.ToInt32(dr.Item(FIELD_VIEWS_TEXT_COLOR))
        m_lRowBackColor = Convert.ToInt32(dr.Item(FIELD_VIEWS_ROW_BACK_COLOR))
        m_lAltRowBackColor = Convert.ToInt32(dr.Item(FIELD_VIEWS_ALT_ROW_BACK_COLOR))
        ' Reading the column a second time only guards against null. A null template ID leaves the
        ' -1 from the field declaration.
        If Not IsDBNull(dr.Item(FIELD_VIEWS_FORM_TEMPLATE_ID)) And Not IsNothing(dr.Item(FIELD_VIEWS_FORM_TEMPLATE_ID)) Then
            m_lFormTemplateID = Convert.ToInt64(dr.Item(FIELD_VIEWS_FORM_TEMPLATE_ID))
        End If
        If Not IsDBNull(dr.Item(FIELD_VIEWS_RECORD_TEMPLATE_ID)) And Not IsNothing(dr.Item(FIELD_VIEWS_RECORD_TEMPLATE_ID)) Then
            m_lRecordTemplateID = Convert.ToInt64(dr.Item(FIELD_VIEWS_RECORD_TEMPLATE_ID))
        End If
        ' GroupingEnabled property value from the DB View
        If Not IsDBNull(dr.Item(FIELD_VIEWS_GROUPING_ENABLED)) AndAlso Not IsNothing(dr.Item(FIELD_VIEWS_GROUPING_ENABLED)) Then
            m_bGroupingEnabled = CBool(dr.Item(FIELD_VIEWS_GROUPING_ENABLED))
        End If
        ' Default Group By field
        If Not IsDBNull(dr.Item(FIELD_VIEWS_GROUP_BY_FIELD)) AndAlso Not IsNothing(dr.Item(FIELD_VIEWS_GROUP_BY_FIELD)) Then
            m_sGroupField = CStr(dr.Item(FIELD_VIEWS_GROUP_BY_FIELD))
        End If
        If Not IsDBNull(dr.Item(FIELD_VIEWS_GROUPING_STRATEGY)) AndAlso Not IsNothing(dr.Item(FIELD_VIEWS_GROUPING_STRATEGY)) Then
            ' A strategy of -1 makes IIf return 1, which CBool turns into True. Any other value,
            ' such as 2, gives 0 and so False.
            m_bIsCustomSQL = CBool(IIf(CType(dr.Item(FIELD_VIEWS_GROUPING_STRATEGY), Integer) = -1, 1, 0))
        End If
        'Group By Caption
        If Not IsDBNull(dr.Item(FIELD_VIEWS_GROUPING_CAPTION)) AndAlso Not IsNothing(dr.Item(FIELD_VIEWS_GROUPING_CAPTION)) Then m_sGroupingCaption = CStr(dr.Item(FIELD_VIEWS_GROUPING_CAPTION))
        'Group By Subtotal Position
        If Not IsDBNull(dr.Item(FIELD_VIEWS_GROUPING_SUBTOTAL)) AndAlso Not IsNothing(dr.Item(FIELD_VIEWS_GROUPING_SUBTOTAL)) Then
            ' No lookup is involved: the number itself selects the SubtotalPositionEnum member.
            m_eGroupingSubtotalPosition = CType(dr.Item(FIELD_VIEWS_GROUPING_SUBTOTAL), C1.Win.C1FlexGrid.SubtotalPositionEnum)
        End If

        If Not IsDBNull(dr.Item(FIELD_VIEWS_SHOW_PREVIEW_PANE)) And Not IsNothing(dr.Item(FIELD_VIEWS_SHOW_PREVIEW_PANE)) Then
            m_bShowPreviewPane = CBool(dr.Item(FIELD_VIEWS_SHOW_PREVIEW_PANE))
        End If
        m_bFieldLevelFormatting = Convert.ToBoolean(dr.Item(FIELD_VIEWS_FIELD_LEVEL_FORMATTING_ENABLED))
        m_iRowHeight = Convert.ToInt32(dr.Item(FIELD_VIEWS_ROW_HEIGHT))

        ' Each auto-refresh setting is read inside its own Try. A missing or unconvertible column
        ' then falls back to a fixed value instead of stopping construction: None for the mode, 15
        ' for the interval and True for the timer flag.
        Try
            ' A text that matches no constant leaves the mode at its initial None, the same result
            ' as the Catch branch.
            Dim strTemp As String = Convert.ToString(dr.Item(FIELD_VIEWS_AUTO_REFRESH_MODE)).Trim.ToUpper
            Select Case strTemp
                Case VIEW_AUTO_REFRESH_NONE
                    m_eAutoRefreshMode = ViewAutoRefreshMode.None
                Case VIEW_AUTO_REFRESH_INTERVAL_BASED
                    m_eAutoRefreshMode = ViewAutoRefreshMode.IntervalBased
                Case VIEW_AUTO_REFRESH_LOCAL_DATA_CHANGES
                    m_eAutoRefreshMode = ViewAutoRefreshMode.LocalDataChanges
            End Select
        Catch
            m_eAutoRefreshMode = ViewAutoRefreshMode.None
        End Try
        Try
            m_fAutoRefreshInterval = Convert.ToSingle(dr.Item(FIELD_VIEWS_AUTO_REFRESH_INTERVAL))
        Catch
            m_fAutoRefreshInterval = 15
        End Try
        Try
            m_bShowRefreshIntervalTimer = Convert.ToBoolean(dr.Item(FIELD_VIEWS_SHOW_REFRESH_INTERVAL_TIMER))
        Catch
            m_bShowRefreshIntervalTimer = True
        End Try
        ' Sized to the column count and keyed without regard to case, so Value("viewname") and
        ' Value("VIEWNAME") find the same entry. Every column of the view row is copied, including
        ' those already held in typed fields.
        m_htValues = New Hashtable(m_dsView.Tables(0).Columns.Count, New CaseInsensitiveHashCodeProvider, New CaseInsensitiveComparer)
        For intCount As Integer = 0 To m_dsView.Tables(0).Columns.Count - 1
            m_htValues.Add(m_dsView.Tables(0).Columns(intCount).ColumnName, dr.Item(intCount))
        Next

        ' The view row is released here because dr is reused below as the loop variable over the
        ' sub-view table.
        dr = Nothing

        ' Must run before the prompted check below, which searches the finished m_sViewSQL for
        ' both parameter markers.
        buildViewSQL(m_dsView.Tables(2))
        ' The view counts as prompted when both markers appear anywhere in the text. Their order
        ' and pairing are not checked, and text containing only the start marker is not prompted.
        If m_sViewSQL.IndexOf(TEXT_STORED_PROC_PARAMETER_START) >= 0 AndAlso _
            m_sViewSQL.IndexOf(TEXT_STORED_PROC_PARAMETER_END) >= 0 Then
            m_bIsPromptedView = True
        Else
            m_bIsPromptedView = False
        End If

        ' The field collection is built from the second result table and receives this instance as
        ' its owner.
        m_oViewFields = New ViewFields(m_dsView.Tables(1), Me)

        m_oSubViews = New SubViews

        ' Subview is the 5th table so data table index = 4
        For Each dr In m_dsView.Tables(4).Rows
            ' Build SubView object
            If Convert.ToBoolean(dr.Item(FIELD_SUBVIEWS_APPEND_TO_PARENT_QUERY)) Then
                sv = New SubView(Convert.ToString(dr.Item(FIELD_SUBVIEWS_VIEW)), _
                    Convert.ToString(dr.Item(FIELD_SUBVIEWS_VIEW_ENTITY_BASE_VIEW_NAME)), _
                        Convert.ToInt64(dr.Item(FIELD_SUBVIEWS_ENTITY_ID)), _
                            Convert.ToString(dr.Item(FIELD_SUBVIEWS_ENTITY)), _
                                Convert.ToString(dr.Item(FIELD_SUBVIEWS_SUBVIEW_ENTITY_BASE_ENTITY_NAME)), _
                                    Convert.ToString(dr.Item(FIELD_SUBVIEWS_FOREIGN_KEY_FIELD_NAME)), _
                                        Convert.ToBoolean(dr.Item(FIELD_SUBVIEWS_ALLOW_EDIT)), Convert.ToBoolean(dr.Item(FIELD_SUBVIEWS_ALLOW_DELETE)))
            ElseIf IsNumeric(dr.Item(FIELD_VIEW_FIELDS_VIEW_FIELD_ID)) AndAlso Convert.ToInt64(dr.Item(FIELD_VIEW_FIELDS_VIEW_FIELD_ID)) > 0 Then
                ' sv = New subview here without the FIELD_SUBVIEWS_SUBVIEW_FIELD
                sv = New SubView(Convert.ToString(dr.Item(FIELD_SUBVIEWS_VIEW)), _
                   Convert.ToString(dr.Item(FIELD_SUBVIEWS_VIEW_ENTITY_BASE_VIEW_NAME)), _
                       Convert.ToInt64(dr.Item(FIELD_SUBVIEWS_ENTITY_ID)), _
                           Convert.ToString(dr.Item(FIELD_SUBVIEWS_ENTITY)), _
                               Convert.ToString(dr.Item(FIELD_SUBVIEWS_SUBVIEW_ENTITY_BASE_ENTITY_NAME)), _
                                   Convert.ToString(dr.Item(FIELD_SUBVIEWS_FOREIGN_KEY_FIELD_NAME)), _
                                       Convert.ToBoolean(dr.Item(FIELD_SUBVIEWS_ALLOW_EDIT)), Convert.ToBoolean(dr.Item(FIELD_SUBVIEWS_ALLOW_DELETE)), Convert.ToInt64(dr.Item(FIELD_VIEW_FIELDS_VIEW_FIELD_ID)))
            Else
                ' sv = New subview here with the FIELD_SUBVIEWS_SUBVIEW_FIELD
                sv = New SubView(Convert.ToString(dr.Item(FIELD_SUBVIEWS_VIEW)), Convert.ToString(dr.Item(FIELD_SUBVIEWS_VIEW_ENTITY_BASE_VIEW_NAME)), Convert.ToInt64(dr.Item(FIELD_SUBVIEWS_ENTITY_ID)), Convert.ToString(dr.Item(FIELD_SUBVIEWS_ENTITY)), Convert.ToString(dr.Item(FIELD_SUBVIEWS_SUBVIEW_ENTITY_BASE_ENTITY_NAME)), Convert.ToString(dr.Item(FIELD_SUBVIEWS_FOREIGN_KEY_FIELD_NAME)), Convert.ToBoolean(dr.Item(FIELD_SUBVIEWS_ALLOW_EDIT)), Convert.ToBoolean(dr.Item(FIELD_SUBVIEWS_ALLOW_DELETE)), Convert.ToString(dr.Item(FIELD_SUBVIEWS_SUBVIEW_FIELD)))
            End If
            ' Sub-views are added in the order the procedure returned them.
            m_oSubViews.Add(sv)
        Next

        ' Only the first row of the sort table is read. Further sort rows are not used here.
        If m_dsView.Tables(3).Rows.Count = 0 Then
            m_sPrimarySortField = ""
        Else
            m_sPrimarySortField = Convert.ToString(m_dsView.Tables(3).Rows(0).Item(FIELD_VIEW_SORT_FIELDS_VIEW_FIELD)).Trim
            ' A descending flag of True clears PrimarySortAsc. Any other value keeps ascending
            ' order.
            If Convert.ToBoolean(m_dsView.Tables(3).Rows(0).Item(FIELD_VIEW_SORT_FIELDS_SORT_DESCENDING)) Then
                m_bPrimarySortAsc = False
            Else
                m_bPrimarySortAsc = True
            End If
        End If
    End Sub

    Public Property PagingEnabled() As Boolean
        Get
            Return m_bPagingEnabled
        End Get
        Set(ByVal value As Boolean)
            m_bPagingEnabled = value
        End Set
    End Property
    ''' <summary>
    ''' Values below 1 are raised to 1, so 0 or -5 both store 1. Larger values are kept as given.
    ''' </summary>
    Public Property PagingSize() As Integer
        Get
            Return m_iPagingSize
        End Get
        Set(ByVal value As Integer)
            If value < 1 Then
                value = 1
            End If
            m_iPagingSize = value
        End Set
    End Property
    Public ReadOnly Property FormTemplateID() As Long
        Get
            Return m_lFormTemplateID
        End Get
    End Property
    Public ReadOnly Property RecordTemplateID() As Long
        Get
            Return m_lRecordTemplateID
        End Get
    End Property
    Public ReadOnly Property GroupingEnabled() As Boolean
        Get
            Return m_bGroupingEnabled
        End Get
    End Property
    Public ReadOnly Property GroupingCaption() As String
        Get
            Return m_sGroupingCaption
        End Get
    End Property
    Public ReadOnly Property GroupField() As String
        Get
            Return m_sGroupField
        End Get
    End Property
    Public ReadOnly Property GroupingSubtotalPosition() As C1.Win.C1FlexGrid.SubtotalPositionEnum
        Get
            Return m_eGroupingSubtotalPosition
        End Get
    End Property
    Public ReadOnly Property IsCustomSQL() As Boolean
        Get
            Return m_bIsCustomSQL
        End Get
    End Property
    Public ReadOnly Property ViewID() As Long
        Get
            Return m_lViewID
        End Get
    End Property
    Public ReadOnly Property ViewName() As String
        Get
            Return m_sViewName
        End Get
    End Property
    Public ReadOnly Property EntityID() As Long
        Get
            Return m_lEntityID
        End Get
    End Property
    Public ReadOnly Property EntityName() As String
        Get
            Return m_sEntityName
        End Get
    End Property
    Public ReadOnly Property BaseDatabase() As String
        Get
            Return m_sBaseDatabase
        End Get
    End Property
    Public ReadOnly Property BaseView() As String
        Get
            Return m_sBaseView
        End Get
    End Property
    Public ReadOnly Property EntityBaseViewName() As String
        Get
            Return m_sEntityBaseViewName
        End Get
    End Property

    ' Is the view Promped/Prompted
    Public ReadOnly Property IsPromptedView() As Boolean
        Get
            Return m_bIsPromptedView
        End Get
    End Property
    ''' <summary>
    ''' The first read of any lazy clause property parses the whole statement once and fills all six
    ''' clause fields. Later reads return the cached text.
    ''' </summary>
    Public ReadOnly Property SelectSQL() As String
        Get
            If m_sSelectSQL Is Nothing Then
                ParseViewSQL()
            End If

            Return m_sSelectSQL
        End Get
    End Property
    Public ReadOnly Property ViewSQLStatement() As SQLStatement
        Get
            ' The blank test runs on every read. An empty or whitespace ViewSQL gives Nothing.
            ' Otherwise the first SQLStatement built from ViewSQL and m_oDA is cached and returned
            ' on later reads.
            If ViewSQL Is Nothing OrElse ViewSQL.Trim.Length = 0 Then
                m_oViewSQLStatement = Nothing
                Return Nothing
            ElseIf m_oViewSQLStatement Is Nothing Then
                m_oViewSQLStatement = New SQLStatement(ViewSQL, m_oDA)
            End If
            Return m_oViewSQLStatement
        End Get
    End Property
    ''' <summary>
    ''' Copies the six clause texts from ViewSQLStatement. Each missing clause gets an empty string,
    ''' so the Nothing checks in the clause properties don't trigger a second parse. Any exception
    ''' is published through ExceptionManager and then thrown again to the caller. A derived class
    ''' can override how the clause fields are filled.
    ''' </summary>
    Protected Overridable Sub ParseViewSQL()
        ' parse the sql for this datagrid
        Try
            Dim SQLStmt As SQLStatement
            SQLStmt = ViewSQLStatement
            If Not SQLStmt.SELECTClause Is Nothing Then
                m_sSelectSQL = SQLStmt.SELECTClause.Text
            Else
                m_sSelectSQL = ""
            End If

            ' parse FROM
            If Not SQLStmt.FROMClause Is Nothing Then
                m_sFromSQL = SQLStmt.FROMClause.Text
            Else
                m_sFromSQL = ""
            End If

            ' parse WHERE
            If Not SQLStmt.WHEREClause Is Nothing Then
                m_sWhereSQL = SQLStmt.WHEREClause.Text
            Else
                m_sWhereSQL = ""
            End If

            ' parse GROUP BY
            If Not SQLStmt.GROUPBYClause Is Nothing Then
                m_sGroupBySQL = SQLStmt.GROUPBYClause.Text
            Else
                m_sGroupBySQL = ""
            End If

            ' parse HAVING
            If Not SQLStmt.HAVINGClause Is Nothing Then
                m_sHavingSQL = SQLStmt.HAVINGClause.Text
            Else
                m_sHavingSQL = ""
            End If

            ' parse ORDER BY
            If Not SQLStmt.ORDERBYClause Is Nothing Then
                m_sOrderBySQL = SQLStmt.ORDERBYClause.Text
            Else
                m_sOrderBySQL = ""
            End If
        Catch ex As Exception
            ExceptionManager.Publish(ex)
            Throw ex
        End Try
    End Sub
    Public ReadOnly Property FromSQL() As String
        Get
            If m_sFromSQL Is Nothing Then
                ParseViewSQL()
            End If

            Return m_sFromSQL
        End Get
    End Property
    ''' <summary>
    ''' Unlike the other clause properties, this one has a second source for the WHERE text.
    ''' </summary>
    Public ReadOnly Property WhereSQL() As String
        Get
            If m_sWhereSQL Is Nothing Then
                ParseViewSQL()
            End If

            ' Runs only when the WHERE text is still Nothing after parsing. For a positive view
            ' ID, the view is loaded as an entity object and a public parameterless method named
            ' by PROPERTY_NAME_VIEW_DEFINITION_WHERE_SQL is found by reflection and invoked. Its
            ' result's text becomes the WHERE clause.
            If m_sWhereSQL Is Nothing AndAlso m_lViewID > 0 Then
                Dim o As MitaNexBase = m_oApp.GetEntityObject(ENTITY_VIEWS, m_lViewID)
                Dim mi As MethodInfo = o.GetType.GetMethod(PROPERTY_NAME_VIEW_DEFINITION_WHERE_SQL)
                ' When the entity type has no such method, the clause becomes an empty string, so
                ' the lookup is not repeated on the next read.
                If mi Is Nothing Then
                    m_sWhereSQL = String.Empty
                Else
                    Dim ret As Object = mi.Invoke(o, Nothing)
                    m_sWhereSQL = ret.ToString
                End If
            ElseIf m_sWhereSQL Is Nothing Then
                m_sWhereSQL = String.Empty
            End If
            Return m_sWhereSQL
        End Get
    End Property
    Public ReadOnly Property OrderBySQL() As String
        Get
            If m_sOrderBySQL Is Nothing Then
                ParseViewSQL()
            End If

            Return m_sOrderBySQL
        End Get
    End Property
    ''' <summary>
    ''' Fixed once construction finishes. It is an empty string when the fragment table has no rows.
    ''' </summary>
    Public ReadOnly Property ViewSQL() As String
        Get
            Return m_sViewSQL
        End Get
    End Property

    Public ReadOnly Property PrimarySortField() As String
        Get
            Return m_sPrimarySortField
        End Get
    End Property

    Public ReadOnly Property PrimarySortAsc() As Boolean
        Get
            Return m_bPrimarySortAsc
        End Get
    End Property

    Public ReadOnly Property ViewFields() As ViewFields
        Get
            Return m_oViewFields
        End Get
    End Property

    Public ReadOnly Property SubViews() As SubViews
        Get
            Return m_oSubViews
        End Get
    End Property
    Public ReadOnly Property ShowPreviewPane() As Boolean
        Get
            Return m_bShowPreviewPane
        End Get
    End Property

    ''' <summary>
    ''' Joins the trimmed SQL fragment rows, in row order, into one statement. Fragments are joined
    ''' with no separator unless a listed keyword sits at the seam. A space is added when the text
    ''' so far ends in a keyword preceded by a space or an opening parenthesis. Another is added
    ''' when the next fragment starts with a keyword followed by a space or parenthesis, so a seam
    ''' can receive two spaces. Both sides are upper-cased first, so matching ignores case.
    ''' </summary>
    Private Sub buildViewSQL(ByVal dt As DataTable)
        Dim intCount As Integer
        Dim strSQL As String
        Dim strTemp As String
        Dim strLast9 As String
        Dim strFirst9 As String

        strTemp = ""
        For intCount = 0 To dt.Rows.Count - 1
            strSQL = Convert.ToString(dt.Rows(intCount).Item(FIELD_VIEW_FIELDS_VIEW_FIELD)).Trim

            ' No separator is needed before the first non-empty text, so the checks run only once
            ' something has been accumulated.
            If Not strTemp = "" Then
                ' Only the last nine characters are examined, because the longest suffix tested
                ' has eight, " (SELECT" or "(PRIMARY". Example: accumulated text ending "x = 1
                ' and" upper-cases to end in " AND", so a space goes in before the next fragment
                ' "y = 2", giving "x = 1 and y = 2".
                strLast9 = UCase(Right(strTemp, 9))
                If Right(strLast9, 4) = " AND" OrElse Right(strLast9, 4) = "(AND" Then
                    strTemp = strTemp & " "
                ElseIf Right(strLast9, 4) = " NOT" OrElse Right(strLast9, 4) = "(NOT" Then
                    strTemp = strTemp & " "
                ElseIf Right(strLast9, 5) = " LIKE" OrElse Right(strLast9, 5) = "(LIKE" Then
                    strTemp = strTemp & " "
                ElseIf Right(strLast9, 3) = " IN" OrElse Right(strLast9, 3) = "(IN" Then
                    strTemp = strTemp & " "
                ElseIf Right(strLast9, 7) = " EXISTS" OrElse Right(strLast9, 7) = "(EXISTS" Then
                    strTemp = strTemp & " "
                ElseIf Right(strLast9, 7) = " UNIQUE" OrElse Right(strLast9, 7) = "(UNIQUE" Then
                    strTemp = strTemp & " "
                ElseIf Right(strLast9, 6) = " EQUAL" OrElse Right(strLast9, 6) = "(EQUAL" Then
                    strTemp = strTemp & " "
                ElseIf Right(strLast9, 4) = " ALL" OrElse Right(strLast9, 4) = "(ALL" Then
                    strTemp = strTemp & " "
                ElseIf Right(strLast9, 4) = " ANY" OrElse Right(strLast9, 4) = "(ANY" Then
                    strTemp = strTemp & " "
                ElseIf Right(strLast9, 5) = " SOME" OrElse Right(strLast9, 5) = "(SOME" Then
                    strTemp = strTemp & " "
                ElseIf Right(strLast9, 5) = " JOIN" OrElse Right(strLast9, 5) = "(JOIN" Then
                    strTemp = strTemp & " "
                ElseIf Right(strLast9, 5) = " LEFT" OrElse Right(strLast9, 5) = "(LEFT" Then
                    strTemp = strTemp & " "
                ElseIf Right(strLast9, 6) = " RIGHT" OrElse Right(strLast9, 6) = "(RIGHT" Then
                    strTemp = strTemp & " "
                ElseIf Right(strLast9, 6) = " INNER" OrElse Right(strLast9, 6) = "(INNER" Then
                    strTemp = strTemp & " "
                ElseIf Right(strLast9, 6) = " OUTER" OrElse Right(strLast9, 6) = "(OUTER" Then
                    strTemp = strTemp & " "
                ElseIf Right(strLast9, 6) = " CROSS" OrElse Right(strLast9, 6) = "(CROSS" Then
                    strTemp = strTemp & " "
                ElseIf Right(strLast9, 6) = " UNION" OrElse Right(strLast9, 6) = "(UNION" Then
                    strTemp = strTemp & " "
                ElseIf Right(strLast9, 5) = " WHEN" OrElse Right(strLast9, 5) = "(WHEN" Then
                    strTemp = strTemp & " "
                ElseIf Right(strLast9, 5) = " THEN" OrElse Right(strLast9, 5) = "(THEN" Then
                    strTemp = strTemp & " "
                ElseIf Right(strLast9, 5) = " ELSE" OrElse Right(strLast9, 5) = "(ELSE" Then
                    strTemp = strTemp & " "
                ElseIf Right(strLast9, 8) = " (SELECT" OrElse Right(strLast9, 8) = "((SELECT" Then
                    strTemp = strTemp & " "
                ElseIf Right(strLast9, 7) = " CREATE" Then
                    strTemp = strTemp & " "
                ElseIf Right(strLast9, 8) = " PRIMARY" OrElse Right(strLast9, 8) = "(PRIMARY" Then
                    strTemp = strTemp & " "
                ElseIf Right(strLast9, 5) = " FROM" Then
                    strTemp = strTemp & " "
                ElseIf Right(strLast9, 6) = " WHERE" OrElse Right(strLast9, 6) = "(WHERE" Then
                    strTemp = strTemp & " "
                ElseIf Right(strLast9, 6) = " GROUP" OrElse Right(strLast9, 6) = "(GROUP" Then
                    strTemp = strTemp & " "
                ElseIf Right(strLast9, 7) = " HAVING" OrElse Right(strLast9, 7) = "(HAVING" Then
                    strTemp = strTemp & " "
                End If

                ' Example: "SELECT a," followed by "b" matches neither chain and joins as "SELECT
                ' a,b". "SELECT a" followed by "FROM t" matches only "FROM " here and joins as
                ' "SELECT a FROM t".
                strFirst9 = UCase(Left(strSQL, 9))
                If Left(strFirst9, 5) = "AND (" OrElse Left(strFirst9, 4) = "AND(" Then
                    strTemp = strTemp & " "
                ElseIf Left(strFirst9, 4) = "NOT " OrElse Left(strFirst9, 4) = "NOT(" Then
                    strTemp = strTemp & " "
                ElseIf Left(strFirst9, 5) = "LIKE " OrElse Left(strFirst9, 5) = "LIKE(" Then
                    strTemp = strTemp & " "
                ElseIf Left(strFirst9, 3) = "IN " OrElse Left(strFirst9, 3) = "IN(" Then
                    strTemp = strTemp & " "
                ElseIf Left(strFirst9, 7) = "EXISTS " OrElse Left(strFirst9, 7) = "EXISTS(" Then
                    strTemp = strTemp & " "
                ElseIf Left(strFirst9, 7) = "UNIQUE " OrElse Left(strFirst9, 7) = "UNIQUE(" Then
                    strTemp = strTemp & " "
                ElseIf Left(strFirst9, 6) = "EQUAL " OrElse Left(strFirst9, 6) = "EQUAL(" Then
                    strTemp = strTemp & " "
                ElseIf Left(strFirst9, 4) = "ALL " OrElse Left(strFirst9, 4) = "ALL(" Then
                    strTemp = strTemp & " "
                ElseIf Left(strFirst9, 4) = "ANY " OrElse Left(strFirst9, 4) = "ANY(" Then
                    strTemp = strTemp & " "
                ElseIf Left(strFirst9, 5) = "SOME " OrElse Left(strFirst9, 5) = "SOME(" Then
                    strTemp = strTemp & " "
                ElseIf Left(strFirst9, 5) = "JOIN " OrElse Left(strFirst9, 5) = "JOIN(" Then
                    strTemp = strTemp & " "
                ElseIf Left(strFirst9, 5) = "LEFT " OrElse Left(strFirst9, 5) = "LEFT(" Then
                    strTemp = strTemp & " "
                ElseIf Left(strFirst9, 6) = "RIGHT " OrElse Left(strFirst9, 6) = "RIGHT(" Then
                    strTemp = strTemp & " "
                ElseIf Left(strFirst9, 6) = "INNER " OrElse Left(strFirst9, 6) = "INNER(" Then
                    strTemp = strTemp & " "
                ElseIf Left(strFirst9, 6) = "OUTER " OrElse Left(strFirst9, 6) = "OUTER(" Then
                    strTemp = strTemp & " "
                ElseIf Left(strFirst9, 6) = "CROSS " OrElse Left(strFirst9, 6) = "CROSS(" Then
                    strTemp = strTemp & " "
                ElseIf Left(strFirst9, 6) = "UNION " OrElse Left(strFirst9, 6) = "UNION(" Then
                    strTemp = strTemp & " "
                ElseIf Left(strFirst9, 5) = "WHEN " OrElse Left(strFirst9, 5) = "WHEN(" Then
                    strTemp = strTemp & " "
                ElseIf Left(strFirst9, 5) = "THEN " OrElse Left(strFirst9, 5) = "THEN(" Then
                    strTemp = strTemp & " "
                ElseIf Left(strFirst9, 5) = "ELSE " OrElse Left(strFirst9, 5) = "ELSE(" Then
                    strTemp = strTemp & " "
                ElseIf Left(strFirst9, 7) = "(SELECT" OrElse Left(strFirst9, 8) = "((SELECT" Then
                    strTemp = strTemp & " "
                ElseIf Left(strFirst9, 7) = "CREATE " OrElse Left(strFirst9, 7) = "CREATE(" Then
                    strTemp = strTemp & " "
                ElseIf Left(strFirst9, 8) = "PRIMARY " OrElse Left(strFirst9, 8) = "PRIMARY(" Then
                    strTemp = strTemp & " "
                ElseIf Left(strFirst9, 5) = "FROM " OrElse Left(strFirst9, 5) = "FROM(" Then
                    strTemp = strTemp & " "
                End If

            End If
            ' Appended even when empty. An empty fragment adds nothing, and the next seam is
            ' checked against the same accumulated text.
            strTemp = strTemp & strSQL
        Next

        ' Stored once. The prompted flag, the cached SQLStatement and the parsed clause fields are
        ' all derived from this text.
        m_sViewSQL = strTemp
    End Sub

End Class
