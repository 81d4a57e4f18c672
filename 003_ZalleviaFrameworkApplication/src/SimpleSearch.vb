Imports Zallevia.Framework.BusinessLogic.GenericEntity
Imports System.Xml
Imports System.ComponentModel
Imports Infragistics.Win.UltraWinEditors
Imports Zallevia.Framework.DataServices
Imports Zallevia.Framework.ExceptionManagement
Imports Zallevia.Framework.ApplicationFramework
Imports Zallevia.Framework.BusinessLogic

''' <summary>
''' <para>SimpleSearch provides a stand-alone Search control to execute functional searches.</para>
''' </summary>
<ToolboxBitmap(GetType(SimpleSearch), "Search16.bmp")> _
<ToolboxItem(True)> _
Public Class SimpleSearch
    Inherits UserControl

    ''' <summary>
    ''' Event which gets fired immediately before executing search results.  If the consumer sets Cancel to True, the search is aborted
    ''' </summary>
    Public Event BeforeExecuteSearch(ByVal sender As Object, ByVal e As CancelEventArgs)
    ''' <summary>
    ''' Event which fires after search results have been executed.  This allows the consumer to get the search results.
    ''' </summary>
    Public Event AfterExecuteSearch(ByVal sender As Object, ByVal e As EventArgs)

    ''' <summary>
    ''' Application object behind every entity lookup, localized text and user-credential call in
    ''' this control. It is set only by Config. While it is Nothing, the EntityName and EntityID
    ''' setters and DoLocalization skip their lookups. Searching dereferences it without a check, so
    ''' Config must run before any search.
    ''' </summary>
    Private m_objControl As ZalleviaApplication
    ''' <summary>
    ''' Find engine that parses filter types and operators, builds operator phrases, full-text
    ''' clauses and SQL, and shows the advanced search dialog. It is set only by Config.
    ''' </summary>
    Private m_objFind As GenericFind
    ''' <summary>
    ''' Tooltip text for the search button. DoLocalization replaces it with localized text, and
    ''' OnSearchMouseMove reads it whenever the pointer is over the text box.
    ''' </summary>
    Private m_sSearchButtonTooltip As String = "Search"
    ''' <summary>
    ''' Entity name kept in step with m_llEntityID. Both setters write the pair together, and
    ''' LoadSearchFieldsAndFilters, DoLocalization and the clause builders look the entity up by
    ''' this name.
    ''' </summary>
    Private m_sDisplayName As String
    ''' <summary>
    ''' Holds -1 after either setter clears the entity, but stays 0 until a setter first runs.
    ''' </summary>
    Private m_llEntityID As Long
    ''' <summary>
    ''' Defaults to Advanced. ExecuteSearch only builds SQL when the mode is Simple.
    ''' </summary>
    Private m_eFindMode As FindMode = FindMode.Advanced
    Private m_bShowCaption As Boolean = True
    ''' <summary>
    ''' Raw SQL condition. GenerateWhereClause ANDs it onto every where clause, and
    ''' ShowAdvancedSearch passes it to the dialog.
    ''' </summary>
    Private m_sHiddenFilter As String = ""
    ''' <summary>
    ''' Updated only by a Simple-mode ExecuteSearch or by the advanced dialog returning OK.
    ''' Otherwise it keeps its previous value.
    ''' </summary>
    Private m_strSQL As String = ""
    ''' <summary>
    ''' Stays -1 until the advanced dialog returns OK. The simple search path never changes it.
    ''' </summary>
    Private m_lngSelectedID As Long = -1
    Private m_SelectedName As String = ""
    ''' <summary>
    ''' Plain columns to compare against the search terms. This and the next list are rebuilt by
    ''' each ExecuteSearch and are Nothing before the first search.
    ''' </summary>
    Private m_fieldsToSearch As List(Of FieldInfo)
    Private m_fullTextFiltersToSearch As List(Of GenericFind.FullTextFilterInfo)

    ''' <summary>
    ''' Flag used to indicate that a search is actively being performed.
    ''' </summary>
    Protected m_bSearchInProgress As Boolean = False

    ''' <summary>
    ''' Flag to indicate user has modified the text.
    ''' </summary>
    Protected m_bSearchTextIsDirty As Boolean = False

    ''' <summary>
    ''' Control starts with no application, find engine or entity. Config and EntityName or EntityID
    ''' must follow before a search can run.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' True only while ExecuteSearch runs, including while its Before and After event handlers run.
    ''' The Finally block resets it even when the search throws.
    ''' </summary>
    Public ReadOnly Property SearchInProgress() As Boolean
        Get
            Return m_bSearchInProgress
        End Get
    End Property

    ''' <summary>
    ''' Set by any edit of the text box and cleared only when a search gets past BeforeExecuteSearch
    ''' without being cancelled. A cancelled search leaves it True.
    ''' </summary>
    Public ReadOnly Property SearchTextIsDirty() As Boolean
        Get
            Return m_bSearchTextIsDirty
        End Get
    End Property

    ''' <summary>
    ''' Only stores the two references; it does no validation and no localization. Set EntityName or
    ''' EntityID afterwards, because those setters skip validation and captions while no application
    ''' is stored.
    ''' </summary>
    Public Overridable Sub Config(ByVal genericFind As GenericFindBase, _
  ByVal Application As ZalleviaApplication)

        m_objControl = Application
        m_objFind = genericFind

    End Sub

    ''' <summary>
    ''' The name of the entity associated with the control
    ''' </summary>
    <System.ComponentModel.Browsable(True), System.ComponentModel.Category("Zallevia")> _
     Public Overridable Property EntityName() As String
        Get
            Return m_sDisplayName
        End Get
        Set(ByVal Value As String)
            ' In Visual Basic, Nothing compares equal to "", so assigning either one clears the
            ' entity and sets the ID to -1.
            If Value = "" Then
                m_sDisplayName = ""
                m_llEntityID = -1
            Else
                ' Without an application, a non-empty name is silently ignored and the previous
                ' entity stays in place.
                If Not m_objControl Is Nothing Then
                    Dim lID As Long
                    lID = m_objControl.GetEntityID(Value)
                    ' A result of zero or less from GetEntityID means the name is unknown. The
                    ' setter then throws and leaves the stored name and ID unchanged.
                    If lID > 0 Then
                        m_sDisplayName = Value
                        m_llEntityID = lID
                    Else
                        Throw New ArgumentOutOfRangeException("EntityName", Value & _
                            " doesn't reference a valid entity in the system, or " & _
                            "is not a valid name")
                    End If
                    ' The entity display name appears in the caption and tooltips, so they are
                    ' rebuilt whenever the entity changes.
                    Me.DoLocalization()
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' The ID of the Entity type employed in the control
    ''' </summary>
    <System.ComponentModel.Browsable(True), System.ComponentModel.Category("Zallevia")> _
     Public Property EntityID() As Long
        Get
            Return m_llEntityID
        End Get
        Set(ByVal Value As Long)
            ' Zero or any negative ID clears the entity instead of raising an error.
            If Value <= 0 Then
                m_sDisplayName = ""
                m_llEntityID = -1
            Else
                If Not m_objControl Is Nothing Then
                    Dim sName As String
                    sName = CStr(m_objControl.GetEntityName(Value))
                    ' An empty name from GetEntityName means the ID is invalid. The setter throws
                    ' and leaves the previous entity in place.
                    If sName.Length > 0 Then
                        m_llEntityID = Value
                        m_sDisplayName = sName
                    Else
                        Throw New ArgumentOutOfRangeException("EntityID", CType(Value, String) & _
                            " doesn't reference a valid entity in the system, or " & _
                            "is not a valid ID")
                    End If
                    Me.DoLocalization()
                End If
            End If
        End Set

    End Property

    <System.ComponentModel.Browsable(True), System.ComponentModel.Category("Zallevia")> _
     Public Property SearchText() As String
        Get
            ' Reads and writes the text box directly; ParseSearchTextIntoSearchTerms turns this
            ' text into terms.
            Return txtSearch.Text
        End Get
        Set(ByVal Value As String)
            txtSearch.Text = Value
        End Set
    End Property

    ''' <summary>
    ''' Fragment is wrapped in parentheses before it is ANDed on. For example, "Active = 1" becomes
    ''' "... AND (Active = 1)", or just "(Active = 1)" when there are no other criteria.
    ''' </summary>
    <System.ComponentModel.Browsable(True), System.ComponentModel.Category("Zallevia")> _
     Public Property HiddenFilter() As String
        Get
            Return m_sHiddenFilter
        End Get
        Set(ByVal Value As String)
            m_sHiddenFilter = Value
        End Set
    End Property

    ''' <summary>
    ''' Only Simple makes ExecuteSearch produce SQL. In Advanced mode a search still validates and
    ''' raises AfterExecuteSearch, but it leaves SQL unchanged.
    ''' </summary>
    <System.ComponentModel.Browsable(True), System.ComponentModel.Category("Zallevia")> _
    Public Property FindMode() As FindMode
        Get
            Return m_eFindMode
        End Get

        Set(ByVal Value As FindMode)

            m_eFindMode = Value

        End Set
    End Property

    ''' <summary>
    ''' The setter reruns DoLocalization, because the caption decides whether the text box sits
    ''' beside the link or fills the whole control.
    ''' </summary>
    <System.ComponentModel.Category("Zallevia"), System.ComponentModel.Browsable(True)> _
    Public Property ShowCaption() As Boolean
        Get
            Return m_bShowCaption
        End Get
        Set(ByVal Value As Boolean)
            m_bShowCaption = Value
            DoLocalization()
        End Set
    End Property

    Public ReadOnly Property SQL() As String
        Get
            Return m_strSQL
        End Get
    End Property

    Public ReadOnly Property SelectedID() As Long
        Get
            Return m_lngSelectedID
        End Get
    End Property

    Public ReadOnly Property SelectedName() As String
        Get
            Return m_SelectedName
        End Get
    End Property


    ''' <summary>
    ''' Builds the tooltip title and the link message from culture resources, with built-in English
    ''' defaults. It then lays out the text box. Layout runs even without an application, so
    ''' ShowCaption works before Config.
    ''' </summary>
    Protected Overridable Sub DoLocalization()
        If Not m_objControl Is Nothing Then
            Dim sCaptionToolTipTitle, sCaptionToolTipMsg As String
            sCaptionToolTipTitle = CultureUtility.GetCultureLocal("ToolTipTitle", _
                                                                  "Filters", m_objControl.UserCredentials).Trim()

            sCaptionToolTipMsg = CultureUtility.GetCultureLocal("ToolTipMessage", _
            "Click here to Select a Filter for %EMPNAME%", m_objControl.UserCredentials).Trim()

            ' The %EMPNAME% placeholder is filled with the culture display name of the entity
            ' looked up under the current m_sDisplayName.
            sCaptionToolTipMsg = sCaptionToolTipMsg.Replace("%EMPNAME%", m_objControl.Entity(m_sDisplayName).DisplayNameWCulture)

            ToolTip1.ToolTipTitle = sCaptionToolTipTitle
            If ShowCaption Then

                ' With the caption visible, the link shows the message, so the search button gets
                ' only the title plus "...".
                m_sSearchButtonTooltip = sCaptionToolTipTitle + "..."


                lnklblAdvancedSearch.Text = sCaptionToolTipMsg
                lnklblAdvancedSearch.Refresh()

                ' Text box starts 5 pixels right of the link and leaves a 20-pixel margin. For
                ' example, in a control 400 wide with the link at 0 and 150 wide, Left = 155 and
                ' Width = 400 - (155 + 20) = 225.
                txtSearch.Left = lnklblAdvancedSearch.Left + lnklblAdvancedSearch.Width + 5
                txtSearch.Width = Me.Width - (txtSearch.Left + 20)

                ToolTip1.SetToolTip(lnklblAdvancedSearch, _
                                    CultureUtility.GetCultureLocal("MenuAdvancedSearchText", _
                                                                   "Advanced Search", _
                                                                   m_objControl.UserCredentials).Trim & _
                                                                          "...")
            Else
                ' With the caption hidden, the link message is never seen, so it moves into the
                ' search button tooltip instead.
                m_sSearchButtonTooltip = sCaptionToolTipMsg + "..."
            End If

        End If
        ' Repeats the layout outside the application guard, so the position is right even when no
        ' localized text could be loaded.
        If ShowCaption Then
            txtSearch.Left = lnklblAdvancedSearch.Left + lnklblAdvancedSearch.Width + 5
            txtSearch.Width = Me.Width - (txtSearch.Left + 20)
        Else
            ' Without a caption, the text box covers the control's full width from the left edge.
            txtSearch.Left = 0
            txtSearch.Width = Me.Width
        End If

    End Sub

    ''' <summary>
    ''' Runs the pipeline in a fixed order: set the busy flag, load fields, raise
    ''' BeforeExecuteSearch, parse terms, build the join clause, build the where clause, validate,
    ''' build SQL, raise AfterExecuteSearch. Any exception propagates to the caller after the busy
    ''' flag is reset.
    ''' </summary>
    Public Overridable Sub ExecuteSearch()
        m_bSearchInProgress = True
        Try
            Dim args As New CancelEventArgs
            ' Loads fields and full-text filters before anything reads them. Both clause builders
            ' and the Count check below depend on the lists built here.
            LoadSearchFieldsAndFilters()
            RaiseEvent BeforeExecuteSearch(Me, args)
            If args.Cancel = False Then
                'reset the IsDirty flag
                m_bSearchTextIsDirty = False

                Dim sSearchJoinClause As String
                Dim sSearchWhereClause As String
                ' Returns Nothing when the text is blank; both clause builders accept Nothing.
                Dim arsSearchTerms() As String = ParseSearchTextIntoSearchTerms(Me.SearchText)
                ' Join clause must be built before the where clause.
                ' ParseSearchTermsForWhereClause escapes wildcards inside this same array, so
                ' building in the other order would feed escaped terms into the full-text pattern.
                sSearchJoinClause = GenerateJoinClause(arsSearchTerms)
                sSearchWhereClause = GenerateWhereClause(arsSearchTerms)
                If Me.FullTextFiltersToSearch.Count > 1 Then
                    '=================== Multiple Full Text Indexes to Search ===========================
                    'Not supported yet
                End If
                ' When validation fails, a message is shown, no SQL is built, and
                ' AfterExecuteSearch is not raised.
                If Me.ValidateFilterExists(m_sDisplayName, sSearchWhereClause, sSearchJoinClause) Then
                    Select Case Me.FindMode
                        Case FindMode.Simple
                            ' Simple mode hands both clauses to the find engine, and the result
                            ' becomes the value of the SQL property.
                            m_strSQL = m_objFind.GetFindSQL(sSearchWhereClause, sSearchJoinClause)
                        Case FindMode.Advanced

                    End Select
                    ' Raised in both modes once validation passes, so handlers should not assume
                    ' SQL changed in Advanced mode.
                    RaiseEvent AfterExecuteSearch(Me, New EventArgs)
                End If
            End If
        Finally
            m_bSearchInProgress = False
        End Try
    End Sub

    ''' <summary>
    ''' One searchable column. SQLDataType decides whether a term must look numeric or date-like
    ''' before it is compared, and SearchOperator chooses the operator phrase from the find engine.
    ''' </summary>
    Protected Structure FieldInfo
        Dim Name As String
        Dim SQLDataType As String
        Dim SearchOperator As SearchOperator
    End Structure

    ''' <summary>
    ''' Builds both search lists from the entity's FindSearchXML attribute. A missing or blank
    ''' attribute falls back to ID and the name field. Otherwise each child of a SearchXML root
    ''' becomes either a column (Simple filter type) or a full-text filter (FullText filter type).
    ''' </summary>
    Protected Overridable Sub LoadSearchFieldsAndFilters()
        Dim strSearchXml As String
        m_fieldsToSearch = New List(Of FieldInfo)
        m_fullTextFiltersToSearch = New List(Of GenericFind.FullTextFilterInfo)

        strSearchXml = m_objControl.GetEntityAttribute(EntityName, "FindSearchXML")
        If Not strSearchXml Is Nothing Then
            strSearchXml = strSearchXml.Trim
        Else
            strSearchXml = ""
        End If

        ' For example, an entity whose name field is Title (nvarchar) gets ID as int with Equals,
        ' then Title with Contains. An entity with no name field gets only the ID entry.
        If strSearchXml.Length = 0 Then
            'No search XML exists: use the name field if set, else just use ID field
            Dim sField As FieldInfo
            ' FieldInfo is a structure, so Add stores a copy. Overwriting sField below and adding
            ' it again creates a second, independent entry.
            sField.Name = "ID"
            sField.SQLDataType = "int"
            sField.SearchOperator = SearchOperator.Equals
            m_fieldsToSearch.Add(sField)

            Dim strFieldName As String = ""
            Dim strSQLDataType As String = ""

            GetNameFieldInfo(m_objControl, m_sDisplayName, strFieldName, strSQLDataType)

            ' Case-insensitive compare keeps ID from being added twice when GetNameFieldInfo falls
            ' back to ID.
            If String.Compare(strFieldName, "ID", True) <> 0 Then
                sField.Name = strFieldName
                sField.SQLDataType = strSQLDataType
                sField.SearchOperator = SearchOperator.Contains
                m_fieldsToSearch.Add(sField)
            End If
        Else
            Dim eFilterType As SearchFilter.FilterTypeInfo = SearchFilter.FilterTypeInfo.Simple
            Dim eOpDataType As SearchOperator
            Dim objXML As New XmlDocument
            Dim sXMLFieldData As String
            Dim sSearchType As String
            ' Every exception in this block, including the ArgumentOutOfRangeExceptions thrown
            ' below, is published and swallowed at the Catch. The search then goes on with
            ' whatever entries were added before the failure, and the remaining nodes are not
            ' processed.
            Try
                objXML.LoadXml(strSearchXml)
                ' Checks the document's first node, not its root element. The very first node must
                ' be named SearchXML, in any letter case.
                If String.Compare(objXML.FirstChild.Name, "SearchXML", True) <> 0 Then
                    Throw New ApplicationException("FindSearchXML is corrupt for the " & _
                                                                Me.EntityName & _
                                                                " entity.")
                End If
                For Each objNode As XmlNode In objXML.FirstChild.ChildNodes
                    ' A node missing Name, SearchType or FilterType is published as an error and
                    ' skipped. Later nodes are still processed.
                    If objNode.Attributes("Name") Is Nothing Then
                        ExceptionManager.Publish(New ApplicationException(String.Concat("Missing 'Name' attribute in an XML node of the FindSearchXML for Entity ", Me.EntityName)))
                    ElseIf objNode.Attributes("SearchType") Is Nothing Then
                        ExceptionManager.Publish(New ApplicationException(String.Concat("Missing 'SearchType' attribute in an XML node of the FindSearchXML for Entity ", Me.EntityName)))
                    ElseIf objNode.Attributes("FilterType") Is Nothing Then
                        ExceptionManager.Publish(New ApplicationException(String.Concat("Missing 'FilterType' attribute in an XML node of the FindSearchXML for Entity ", Me.EntityName)))
                    Else
                        sXMLFieldData = objNode.Attributes("Name").Value
                        sSearchType = objNode.Attributes("SearchType").Value
                        eFilterType = m_objFind.ParseFilterType(objNode.Attributes("FilterType").Value)
                        ' Operator parsing depends on the filter type, so the filter type must be
                        ' parsed first.
                        eOpDataType = m_objFind.ParseSearchOperator(eFilterType, sSearchType)
                        If eFilterType = SearchFilter.FilterTypeInfo.Simple Then
                            Dim f As New FieldInfo
                            f.Name = sXMLFieldData.Trim
                            f.SearchOperator = eOpDataType
                            Try
                                ' Column type comes from the entity metadata. Any failure in this
                                ' lookup becomes an ArgumentOutOfRangeException, which the outer
                                ' Catch publishes, stopping the loop.
                                f.SQLDataType = m_objFind.GetEntityMetaData().Fields(sXMLFieldData).SQLDataType
                            Catch ex As Exception
                                Throw New ArgumentOutOfRangeException("FindSearchXML", "Field '" & sXMLFieldData & _
                                                                                  "' is not present within the FindSearchXML for Entity " & EntityName)
                            End Try
                            m_fieldsToSearch.Add(f)
                        ElseIf eFilterType = SearchFilter.FilterTypeInfo.FullText Then
                            ' Full-text filters accept only the FullTextContains and
                            ' FullTextFreeText operators; any other operator aborts the remaining
                            ' nodes.
                            If Not (eOpDataType = SearchOperator.FullTextContains Or _
                                eOpDataType = SearchOperator.FullTextFreeText) Then
                                Throw New ArgumentOutOfRangeException("FindSearchXML", "Full-Text Filter '" & sSearchType & _
                                                                                  "' is not a valid search option within the FindSearchXML for Entity " & EntityName & _
                                                                                  ". Full-Text Filters can only have searchtype 'Contains' or 'DoesNotContain'. Invalid FullText SearchOperator detected: " & sSearchType)
                            End If
                            'The fts filter can be searched using this control.  Get the database, field name(s), etc and add it to a collection
                            Dim strFTIndexedView As String = ""
                            ' These defaults are never used on their own: if no metadata filter
                            ' matches, the empty view name below causes a throw.
                            Dim strFTSearchFields As String = "id"
                            Dim strEntityFields As String = "ID"
                            Dim Filter As Zallevia.Framework.BusinessLogic.EntityFullTextIndexFilterMetaData
                            'find the fts filter in the entities collection of filters
                            For Each Filter In m_objFind.GetEntityMetaData().FullTextIndexFilters
                                'Check the display name of the Filter object to see if it is the name that is referenced
                                If String.Compare(Filter.DisplayName, sXMLFieldData, True) = 0 Then
                                    ' Uses the database..view form, which leaves the schema to the
                                    ' database default. The first filter whose display name
                                    ' matches, in any letter case, wins.
                                    strFTIndexedView = Filter.IndexedViewDatabase & ".." & Filter.IndexedView
                                    strFTSearchFields = Filter.FullTextIndexSearchFields
                                    strEntityFields = Filter.RelatedEntityFields
                                    Exit For
                                End If
                            Next
                            ' An empty view name means no full-text metadata filter has this
                            ' display name.
                            If strFTIndexedView.Length = 0 Then
                                Throw New ArgumentOutOfRangeException("FindSearchXML", "Field '" & sXMLFieldData & _
                                                                              "' is not present within the FindSearchXML for Entity " & EntityName)
                            End If
                            ' Collected for GenerateJoinClause; each entry there becomes one
                            ' numbered full-text join.
                            Dim sFT As New GenericFind.FullTextFilterInfo
                            sFT.Name = sXMLFieldData
                            sFT.IndexedView = strFTIndexedView
                            sFT.SearchFields = strFTSearchFields
                            sFT.EntityFields = strEntityFields
                            sFT.SearchOperator = eOpDataType
                            Me.m_fullTextFiltersToSearch.Add(sFT)
                        End If
                    End If
                Next
            Catch ex As Exception
                ExceptionManager.Publish(ex)
            End Try

        End If

    End Sub

    ''' <summary>
    ''' Nothing until LoadSearchFieldsAndFilters has run, so overrides that read either list must
    ''' only run inside ExecuteSearch or after it.
    ''' </summary>
    Protected ReadOnly Property FieldsToSearch() As List(Of FieldInfo)
        Get
            Return m_fieldsToSearch
        End Get
    End Property

    Protected ReadOnly Property FullTextFiltersToSearch() As List(Of GenericFind.FullTextFilterInfo)
        Get
            Return m_fullTextFiltersToSearch
        End Get
    End Property

    ''' <summary>
    ''' Blocks a search that has no criteria at all only when the entity demands a filter. Both
    ''' clauses are empty only when there are no usable terms, no full-text join and no hidden
    ''' filter.
    ''' </summary>
    Protected Overridable Function ValidateFilterExists(ByVal EntityName As String, ByVal WhereClause As String, ByVal JoinClause As String) As Boolean

        Dim sMsg As String = ""
        Dim strSearchXml As String

        If WhereClause = "" AndAlso JoinClause = "" Then

            strSearchXml = m_objControl.GetEntityAttribute(EntityName, "FindRequiresFilter")
            ' Requirement holds only when the trimmed FindRequiresFilter attribute equals the
            ' value StringShifter.ShiftChars returns for this literal; any other value lets the
            ' search run.
            If Trim(strSearchXml) = StringShifter.ShiftChars("ᒚ") Then
                sMsg = FindConstants.GetFindRequiresFilterCaption()
            End If
        End If
        ' An empty message means no requirement was found, so the search may go ahead.
        If sMsg = "" Then Return True
        Dim mbox As New ZalleviaMessageBox
        ' After showing the localized "filter required" message, the method always returns False,
        ' which stops ExecuteSearch from building SQL.
        mbox.CultureMsgBox("NewConfigureMessage_All", sMsg, m_objControl.UserCredentials, MsgBoxStyle.Information, FindConstants.GetZalleviaFindCaption(), "NewConfigureMessage_Details")
        Return False
    End Function

    ''' <summary>
    ''' Combines column criteria, full-text match counts and the hidden filter. For example, with
    ''' terms, one full-text filter and some columns, the result is "(&lt;columns&gt; OR
    ''' [ftINDEX].[MATCH_COUNT] &gt; 0)", followed by " AND (&lt;hidden&gt;)" when a hidden filter
    ''' is set.
    ''' </summary>
    Protected Overridable Function GenerateWhereClause(ByVal SearchTerms() As String) As String

        Dim sSearchWhereClause As String = ParseSearchTermsForWhereClause(SearchTerms)
        Dim strFullTextIndexFilterJoinCriteria As String = ""

        If Not SearchTerms Is Nothing AndAlso SearchTerms.Length > 0 Then
            ' With one full-text filter and no columns, no match-count test is added here.
            ' GenerateJoinClause passes its invert flag for exactly that case instead.
            If Me.FullTextFiltersToSearch.Count = 1 And Me.FieldsToSearch.Count > 0 Then
                '=================== One Full Text Index to search & Fields to be searched =========
                strFullTextIndexFilterJoinCriteria = "[ftINDEX].[MATCH_COUNT] > 0"
            ElseIf Me.FullTextFiltersToSearch.Count > 1 Then
                '=================== Multiple Full Text Indexes to Search ===========================
                strFullTextIndexFilterJoinCriteria = "[ftINDEX1].[MATCH_COUNT]"
                For i As Integer = 1 To Me.FullTextFiltersToSearch.Count
                    strFullTextIndexFilterJoinCriteria &= "+[ftINDEX" & i.ToString & "].[MATCH_COUNT]"
                    If i <> Me.FullTextFiltersToSearch.Count Then
                        strFullTextIndexFilterJoinCriteria &= "+"
                    End If
                Next
                strFullTextIndexFilterJoinCriteria &= ">0"
            End If
            ' Outer parentheses keep the OR group together when the hidden filter is ANDed on
            ' after it.
            If strFullTextIndexFilterJoinCriteria.Length > 0 Then
                If sSearchWhereClause.Length > 0 Then
                    sSearchWhereClause = "(" & sSearchWhereClause & " OR " & strFullTextIndexFilterJoinCriteria & ")"
                Else
                    sSearchWhereClause = "(" & strFullTextIndexFilterJoinCriteria & ")"
                End If
            Else
                If sSearchWhereClause.Length > 0 Then
                    sSearchWhereClause = "(" & sSearchWhereClause & ")"
                End If
            End If
        End If

        ' Hidden filter is applied even when there are no terms, so a blank search still returns
        ' only rows matching it.
        If Me.HiddenFilter.Length > 0 Then
            If sSearchWhereClause.Length > 0 Then
                sSearchWhereClause &= " AND "
            End If
            sSearchWhereClause &= "(" & Me.HiddenFilter & ")"
        End If
        Return sSearchWhereClause

    End Function

    ''' <summary>
    ''' Joins all terms into one full-text pattern with "%" between them, after each term passes
    ''' through BuildFullTextQuery. It then appends one clause per full-text filter. For example,
    ''' terms {"red", "car"} give "&lt;red&gt;%&lt;car&gt;". No terms, or no filters, gives an empty
    ''' join.
    ''' </summary>
    Protected Overridable Function GenerateJoinClause(ByVal SearchTerms() As String) As String

        Dim sSearchJoinClause As String = ""
        Dim strSearchPattern As String = ""

        If Not SearchTerms Is Nothing Then

            For Each sTerm As String In SearchTerms
                sTerm = m_objFind.BuildFullTextQuery(sTerm)
                strSearchPattern &= sTerm & "%"
            Next
            ' Drops the trailing "%". A pattern of length 1, such as a lone "%" from one empty
            ' term, is left as it is.
            If strSearchPattern.Length > 1 Then
                strSearchPattern = strSearchPattern.Substring(0, strSearchPattern.Length - 1)
            End If

            Dim i As Integer = 0
            Dim blnInvertMatchCounting As Boolean = False
            ' Invert flag is set only for one full-text filter with no columns, which matches the
            ' case where GenerateWhereClause adds no match-count test.
            If Me.FullTextFiltersToSearch.Count = 1 AndAlso Me.FieldsToSearch.Count = 0 Then
                blnInvertMatchCounting = True
            End If
            For Each f As GenericFind.FullTextFilterInfo In Me.FullTextFiltersToSearch
                ' Each filter's clause gets a 1-based position number, in list order.
                i += 1
                sSearchJoinClause &= m_objFind.BuildFullTextClause(f, strSearchPattern, i, blnInvertMatchCounting)
            Next
        End If
        Return sSearchJoinClause

    End Function

    ''' <summary>
    ''' Keeps one OR group per column, in FieldsToSearch order, then ORs the groups together, one
    ''' per line. For example, columns ID (int) and Title (nvarchar) with terms {"42", "red"} give
    ''' ID compared with 42, and Title compared with 42 OR red. "red" is skipped for ID because it
    ''' is not numeric.
    ''' </summary>
    Protected Overridable Function ParseSearchTermsForWhereClause(ByVal SearchTerms() As String) As String

        Dim result As String = ""
        If Not SearchTerms Is Nothing AndAlso SearchTerms.Length > 0 Then
            If Me.FieldsToSearch.Count > 0 Then

                Dim bUnableToSearchCompletely As Boolean = False

                'Loop through each term, adding each expression to the result
                Dim bIsNumericColumn As Boolean
                Dim bHasInvalidDataTypes As Boolean

                'Define a string array to hold each search expression.
                'this forces the final statement to be built in alphabetical ordering,
                ' based on the underlying fields in the selected view.
                Dim sarSearchElementsByOrder() As String
                ' One slot per column. A slot stays Nothing when no term fits that column's type,
                ' and such slots are dropped in the final join.
                ReDim sarSearchElementsByOrder(Me.FieldsToSearch.Count - 1)
                'locate the primary database/view for the entity
                Dim strPrimaryDatabaseView As String = CType(m_objControl.GetEntityBaseDatabase(EntityName) & ".." & m_objControl.GetEntityBaseView(EntityName) & ".", String)

                For iSearch As Integer = 0 To UBound(SearchTerms)
                    ' Nothing and empty terms, which the parser can produce from repeated spaces,
                    ' are skipped. The escape below writes back into the caller's array, because
                    ' arrays are passed by reference even when the parameter is ByVal.
                    If SearchTerms(iSearch) IsNot Nothing AndAlso SearchTerms(iSearch).Length > 0 Then
                        'escape the search wildcard characters
                        SearchTerms(iSearch) = SearchTerms(iSearch).Replace(FindConstants.strPrimarySearchWildCard, _
                                                                            FindConstants.strPrimarySearchWildCard & FindConstants.strPrimarySearchWildCard)
                        For iField As Integer = 0 To UBound(sarSearchElementsByOrder)
                            bHasInvalidDataTypes = False
                            ' Decide whether the supplied value must be treated as an integer or a string.
                            Dim sSqlDataTypeCapitalized As String = UCase(Me.FieldsToSearch.Item(iField).SQLDataType)
                            ' Numeric-like types accept any term that IsNumeric or IsDate accepts.
                            ' DATETIME, handled in the next branch, accepts only terms that IsDate
                            ' accepts. Every other type counts as text and accepts any term.
                            If (sSqlDataTypeCapitalized = "INT" OrElse
                                sSqlDataTypeCapitalized = "ID" OrElse
                                sSqlDataTypeCapitalized = "MONEY" OrElse
                                sSqlDataTypeCapitalized = "DATE" OrElse
                                sSqlDataTypeCapitalized = "BIT") Then

                                bIsNumericColumn = True
                                If Not (IsNumeric(SearchTerms(iSearch)) OrElse IsDate(SearchTerms(iSearch))) Then
                                    bHasInvalidDataTypes = True
                                End If
                            ElseIf (sSqlDataTypeCapitalized = "DATETIME" OrElse
                                    sSqlDataTypeCapitalized = "DATE") Then
                                bIsNumericColumn = True
                                If Not IsDate(SearchTerms(iSearch)) Then
                                    bHasInvalidDataTypes = True
                                End If
                            Else
                                bIsNumericColumn = False
                            End If
                            ' Numeric flag chooses the unquoted form of the operator phrase.
                            ' Single quotes are doubled for the SQL literal, so O'Brien becomes
                            ' O''Brien.
                            If Not bHasInvalidDataTypes Then
                                ' Now generate the comparison, depending on what type of value was supplied.
                                Dim strFormatString As String = m_objFind.GetOperatorPhrase(Me.FieldsToSearch.Item(iField).SearchOperator, bIsNumericColumn)
                                If sarSearchElementsByOrder(iField) IsNot Nothing AndAlso _
                                    sarSearchElementsByOrder(iField).Length > 0 Then
                                    sarSearchElementsByOrder(iField) &= " OR "
                                End If
                                sarSearchElementsByOrder(iField) &= strPrimaryDatabaseView & _
                                                                    Me.FieldsToSearch.Item(iField).Name & " " & _
                                                                    String.Format(strFormatString, _
                                                                                  SearchTerms(iSearch).Replace("'", "''"))
                            Else
                                ' Notes that at least one term was skipped for at least one column
                                ' because its type did not fit.
                                If Not bUnableToSearchCompletely Then
                                    bUnableToSearchCompletely = True
                                End If
                            End If
                        Next iField
                    End If
                Next iSearch

                'format the final result statement
                For iSearch As Integer = 0 To UBound(sarSearchElementsByOrder)
                    ' Each non-empty group is parenthesized and ends with a newline, so a column's
                    ' internal ORs stay grouped against the other columns.
                    If sarSearchElementsByOrder(iSearch) IsNot Nothing AndAlso sarSearchElementsByOrder(iSearch).Length > 0 Then
                        If result.Length > 0 Then
                            result &= " OR "
                        End If
                        result &= "(" & sarSearchElementsByOrder(iSearch) & ")" & Environment.NewLine
                    End If
                Next

                ' If terms were skipped and nothing at all could be built, the no-match constant
                ' is returned instead of an empty string. An empty string would add no criteria.
                If bUnableToSearchCompletely = True Then
                    'If no term could be searched against any field, return the no-match expression
                    If result.Length = 0 Then
                        result = FindConstants.strNoMatchingResultsError
                    End If
                End If
            End If
        End If
        Return result

    End Function

    ''' <summary>
    ''' Splits the trimmed text into terms and returns Nothing when the text is blank. Text
    ''' containing a quote character takes the character scanner. Otherwise, text with spaces is
    ''' split on single spaces, and anything else becomes one term.
    ''' </summary>
    Protected Overridable Function ParseSearchTextIntoSearchTerms(ByVal SearchText As String) As String()

        Dim sSearchTerms() As String
        Dim bHasWhiteSpaceSeparators As Boolean = False
        Dim bHasQuotedTerm As Boolean = False
        SearchText = SearchText.Trim
        If SearchText.Length > 0 Then
            'check for whitespaces and quotes
            If SearchText.Contains(" ") Then
                bHasWhiteSpaceSeparators = True
                If SearchText.Contains(FindConstants.chQuote) Then
                    bHasQuotedTerm = True
                End If
            Else
                If SearchText.Contains(FindConstants.chQuote) Then
                    bHasQuotedTerm = True
                End If
            End If
            ' Scanner treats a space outside quotes as the start of a new term. A quote with no
            ' quote neighbour opens or closes a quoted term and is kept in the term. For example,
            ' red "big car" gives {red, "big car"}.
            If bHasQuotedTerm Then
                Dim iCurrTermPosition As Integer = 0
                Dim bIsNewTerm As Boolean = False
                Dim sPrevChar As String = ""
                Dim sCurrChar As String = ""
                Dim sNextChar As String = ""
                Dim bHasCharToAdd As Boolean = False
                Dim sCurrTerm As String = ""

                ReDim sSearchTerms(0)
                For i As Integer = 0 To (SearchText.Length - 1)
                    sCurrTerm = ""
                    sCurrChar = SearchText.Substring(i, 1)
                    If i > 0 Then
                        sPrevChar = SearchText.Substring(i - 1, 1)
                    End If
                    If i < (SearchText.Length - 1) Then
                        sNextChar = SearchText.Substring(i + 1, 1)
                    Else
                        sNextChar = ""
                    End If
                    bHasCharToAdd = True
                    ' Each space outside quotes moves to a new slot, so consecutive spaces leave
                    ' empty elements in the array.
                    If sCurrChar = " " AndAlso bIsNewTerm = False Then
                        iCurrTermPosition += 1
                        ReDim Preserve sSearchTerms(iCurrTermPosition)
                        bHasCharToAdd = False
                    ElseIf sCurrChar = FindConstants.chQuote Then
                        If bIsNewTerm = True AndAlso _
                            Not sPrevChar = FindConstants.chQuote AndAlso Not sNextChar = FindConstants.chQuote Then
                            bIsNewTerm = False
                            bHasCharToAdd = True
                        ElseIf bIsNewTerm = False AndAlso Not sPrevChar = FindConstants.chQuote AndAlso Not sNextChar = FindConstants.chQuote Then
                            bIsNewTerm = True
                            bHasCharToAdd = True
                        ElseIf sPrevChar = FindConstants.chQuote Then
                            bHasCharToAdd = True
                        End If

                    End If

                    ' A space is dropped when it would open an empty term outside quotes. Inside
                    ' quotes, spaces are always kept.
                    If bHasCharToAdd Then
                        'leading spaces exist, throw them away.
                        If Not (sCurrChar = " " AndAlso _
                            (sSearchTerms(iCurrTermPosition) Is Nothing OrElse sSearchTerms(iCurrTermPosition).Length = 0) AndAlso _
                            bIsNewTerm = False) Then
                            sSearchTerms(iCurrTermPosition) &= sCurrChar
                        End If
                    End If

                    sPrevChar = sCurrChar
                Next i

                'take care of quotes if they are unmatched.  We will allow partial searches, since the index already enables this.  Strips them out
                If bIsNewTerm = True Then
                    If sSearchTerms(iCurrTermPosition).EndsWith(FindConstants.chQuote) Then
                        sSearchTerms(iCurrTermPosition) = sSearchTerms(iCurrTermPosition).Substring(0, sSearchTerms(iCurrTermPosition).Length - 1)
                    Else
                        sSearchTerms(iCurrTermPosition) &= FindConstants.chQuote
                    End If
                End If
            ElseIf bHasWhiteSpaceSeparators Then
                ' Split on a single space keeps empty elements for runs of spaces. TrimStart then
                ' has no further effect on elements split this way.
                sSearchTerms = Split(SearchText, " ")
                For i As Integer = 0 To sSearchTerms.Length - 1
                    sSearchTerms(i) = sSearchTerms(i).TrimStart
                Next
            Else
                ' Text was already trimmed, so this single term holds the whole input.
                ReDim sSearchTerms(0)
                sSearchTerms(0) = SearchText.TrimStart   'if the term is right justified, we must trim off trailing whitespaces
            End If

        End If
        Return sSearchTerms
    End Function

    ''' <summary>
    ''' Writes the entity's name column and its SQL type through the ByRef parameters. It defaults
    ''' to ID and int, and the first field flagged IsNameField in metadata order wins.
    ''' </summary>
    Protected Overridable Sub GetNameFieldInfo(ByVal AppObject As ZalleviaApplication, ByVal EntityName As String, ByRef NameField As String, ByRef NameDataType As String)
        If AppObject Is Nothing Then
            Throw New ArgumentNullException("AppObject")
        End If
        ' Nothing, an empty name, or a name the application does not recognize raises
        ' ArgumentOutOfRangeException before either output is assigned.
        If EntityName Is Nothing OrElse EntityName.Length = 0 OrElse _
            AppObject.GetEntityID(EntityName) <= 0 Then
            Throw New ArgumentOutOfRangeException("EntityName", "'" & EntityName & _
                "' is not a valid entity name, or is not able to be set for " & _
                "this control.")
        End If
        NameField = "ID"
        NameDataType = "int"
        For Each f As Zallevia.Framework.BusinessLogic.EntityFieldMetaData In AppObject.Entity(EntityName).EntityMetaData.Fields
            If f.IsNameField Then
                NameField = f.Name
                NameDataType = f.SQLDataType
                Exit For
            End If
        Next
    End Sub

    ''' <summary>Handles click event for the search button of the search criteria text box.</summary>
    Private Sub OnEditorButtonClick(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinEditors.EditorButtonEventArgs) Handles txtSearch.EditorButtonClick
        ' Attempt an immediate search.
        Me.ExecuteSearch()
    End Sub

    ''' <summary>
    ''' Handles mouse move event from the search text area, to dynamically update the tooltip on the search button if just rendered
    ''' </summary>
    Private Sub OnSearchMouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles txtSearch.MouseMove
        ' Reads the element last entered inside the text box. An enabled button keyed "Search"
        ' gets the search tooltip, and any other enabled button clears it. A disabled button, or
        ' no element at all, falls back to the search tooltip. Each branch compares before
        ' setting, so the tooltip is reassigned only when its text changes.
        Dim element As Infragistics.Win.UIElement = txtSearch.UIElement.LastElementEntered
        If Not element Is Nothing Then
            Dim button As Infragistics.Win.UltraWinEditors.EditorButtonBase = TryCast(element.GetContext(GetType(Infragistics.Win.UltraWinEditors.EditorButtonBase)), Infragistics.Win.UltraWinEditors.EditorButtonBase)

            'check button state
            If Not button Is Nothing AndAlso button.Enabled Then
                If button.Key = "Search" Then
                    'set tooltip to Search
                    If ToolTip1.GetToolTip(txtSearch) <> m_sSearchButtonTooltip Then
                        ToolTip1.SetToolTip(txtSearch, m_sSearchButtonTooltip)
                    End If
                ElseIf ToolTip1.GetToolTip(txtSearch) <> "" Then
                    'clear tooltip
                    ToolTip1.SetToolTip(txtSearch, "")
                End If
            Else
                If ToolTip1.GetToolTip(txtSearch) <> m_sSearchButtonTooltip Then
                    ToolTip1.SetToolTip(txtSearch, m_sSearchButtonTooltip)
                End If
            End If
        Else
            If ToolTip1.GetToolTip(txtSearch) <> m_sSearchButtonTooltip Then
                ToolTip1.SetToolTip(txtSearch, m_sSearchButtonTooltip)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Handles the advanced search link.  If clicked, the advanced search dialog is displayed.
    ''' </summary>
    Private Sub lnklblAdvancedSearch_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnklblAdvancedSearch.LinkClicked
        ' Link click and the Advanced Search menu item both go through the overridable
        ' ShowAdvancedSearch.
        ShowAdvancedSearch()
    End Sub

    ''' <summary>
    ''' Launches the advanced search dialog when called, and updates the search control according to the selected values in the advanced dialog.
    ''' </summary>
    Protected Overridable Sub ShowAdvancedSearch()
        ' Needs a parent form. The parent is hidden while the modal advanced dialog runs.
        ' Assigning its DialogResult afterwards closes the parent if it was shown with ShowDialog,
        ' passing the dialog's result on.
        Me.ParentForm.Hide()
        Dim result As System.Windows.Forms.DialogResult
        With m_objFind
            ' Hidden filter carries over, so the advanced dialog is restricted the same way as a
            ' simple search.
            result = .ShowDialog(HiddenFilter, Me.ParentForm, SearchType.Advanced)
            If result = DialogResult.OK Then
                ' Selection and SQL are copied only when the user accepts with OK; Cancel keeps
                ' the earlier values.
                m_lngSelectedID = .SelectedID
                m_SelectedName = .SelectedName
                m_strSQL = .SQL
            End If
            Me.ParentForm.DialogResult = result
        End With
    End Sub

    ''' <summary>Searches when pressing enter.</summary>
    Private Sub OnSearchKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) _
      Handles txtSearch.KeyDown
        ' Enter runs a search from KeyDown in every case. Marking the key handled stops the
        ' default beep.
        Select Case e.KeyCode
            Case System.Windows.Forms.Keys.Enter
                e.Handled = True ' Avoid Windows' default alert sound.
                ' Immediately execute the search.
                ExecuteSearch()
        End Select

    End Sub

    ''' <summary>Searches when pressing enter on a form that has an accept button.</summary>
    Private Sub OnSearchKeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) _
      Handles txtSearch.KeyPress
        ' This second Enter path runs only when the parent form has an accept button; Keys.Return
        ' and Enter share character code 13.
        If Not Me.ParentForm Is Nothing AndAlso Not Me.ParentForm.AcceptButton Is Nothing AndAlso _
            e.KeyChar = ChrW(Keys.Return) Then
            e.Handled = True ' Avoid Windows' default alert sound.
            ' Immediately execute the search.
            ExecuteSearch()
        End If

    End Sub

    ''' <summary>Handles Advanced Search actions from the Context menu.</summary>
    Private Sub mnuAdvancedSearch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAdvancedSearch.Click
        'show advanced search window
        ShowAdvancedSearch()
    End Sub

    ''' <summary>Handles Standard Search actions from the Context menu.</summary>
    Private Sub mnuSearch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSearch.Click
        'do a search
        ExecuteSearch()
    End Sub

    ''' <summary>Gives the search text box focus when the control gains focus, so a user can tab to the search control or click in its 'free space.'</summary>
    Private Sub SimpleSearch_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Enter
        ' Handles the Enter event rather than GotFocus, so tabbing into the control or clicking
        ' its empty area puts the caret in the text box.
        Me.txtSearch.Focus()
    End Sub

    ''' <summary>Removes the advanced search link from the tab order.</summary>
    Private Sub SimpleSearch_Load(ByVal sender As Object, ByVal evt As EventArgs) Handles MyBase.Load
        'avoid always setting focus to first hyperlink when control is loaded
        ' by setting TabStop to False on the advanced search link
        lnklblAdvancedSearch.TabStop = False
    End Sub

    ''' <summary>
    ''' When control is resized, its height is kept equal to the height of the search text box
    ''' </summary>
    Private Sub SimpleSearch_Resize(ByVal s As Object, ByVal e As EventArgs) Handles MyBase.Resize
        ' Height follows the text box in both directions. Resizing the control snaps it back, and
        ' resizing the text box resizes the control.
        Me.Height = txtSearch.Height
    End Sub

    Private Sub txtSearch_Resize(ByVal s As Object, ByVal e As EventArgs) Handles txtSearch.Resize
        Me.Height = txtSearch.Height
    End Sub

    ''' <summary>
    ''' Any change to the text, whether typed or set through SearchText, marks the search as stale
    ''' until the next search that is not cancelled.
    ''' </summary>
    Private Sub txtSearch_ValueChanged(ByVal s As Object, ByVal e As EventArgs) Handles txtSearch.ValueChanged
        'Note that text in the search box has been modified.
        m_bSearchTextIsDirty = True
    End Sub

End Class
