Imports Zallevia.Framework.DataServices
Imports Zallevia.Framework.BusinessLogic
Imports Zallevia.Framework.BusinessLogic.GenericEntity
Imports Zallevia.Framework.ExceptionManagement
Imports System.Xml
Imports C1.Win.C1FlexGrid


''' <summary>
''' Implementation of Generic Find
''' </summary>
''' <remarks></remarks>
Public Class GenericFind
    Inherits GenericFindBase

    Private m_UC As UserCredentials
    Private m_strEntity As String
    Private m_Mode As FindMode
    Private mobjApp As ZalleviaApplication
    Private mEntityMD As EntityLevelMetaData

    Private mlngID As Long = -1
    Private mstrName As String = ""
    Private mstrSQL As String = ""
    Private mSearchFilters As List(Of SearchFilter)

    ''' <summary>
    ''' Structure used to store information about full text search filters 
    ''' </summary>
    Public Structure FullTextFilterInfo
        Public Name As String
        Public SearchOperator As SearchOperator
        Public IndexedView As String
        Public SearchFields As String
        Public EntityFields As String

    End Structure

    ''' <summary>
    ''' Sets the configuration or options used by the class internally
    ''' </summary>
    ''' <param name="UserCredentials"></param>
    ''' <param name="EntityName"></param>
    ''' <param name="Mode"></param>
    ''' <remarks></remarks>
    Public Overrides Sub Config(ByVal UserCredentials As Framework.DataServices.UserCredentials, ByVal EntityName As String, ByVal Mode As FindMode)
        ' Don't really do anything but hold this info for later calls to the ShowDialog.
        'throw exceptions if UC or name invalid or user not permissioned
        If UserCredentials Is Nothing Then Throw New ArgumentNullException("UserCredentials")
        m_UC = UserCredentials
        m_strEntity = EntityName
        mobjApp = New ZalleviaApplication(UserCredentials)
        'throw exception if invalid entity name.
        If mobjApp.Entity(EntityName) Is Nothing Then Throw New ZalleviaApplicationInvalidEntityException(EntityName)
        'throw exception if user has no read permission
        If mobjApp.Entity(EntityName).GetPermissions.Read <> EntityPermissionType.True Then Throw New ZalleviaEntityPermissionDeniedException(EntityName, m_UC.ZalleviaUserID, StringShifter.ShiftChars("ᒻᓎᓊᓍ"))

        'load entity.fields collection.
        mEntityMD = MetadataSingleton.Instance.EntityMetaData(EntityName, mobjApp.UserCredentials)

        m_Mode = Mode
    End Sub

    ''' <summary>
    ''' Presents a simple dialog to the user to perform a find by name
    ''' </summary>
    ''' <param name="NameToFind">Supplies the name of the record to find by</param>
    ''' <param name="DisplayNameResult">Returns the display name of the record found or displayed in the find dialog</param>
    ''' <param name="HiddenWhereClause">The where clause to use in addition to the NameToFind when searching for the record</param>
    ''' <returns>Returns the record ID found by the search</returns>
    ''' <remarks></remarks>
    Public Overrides Function FindByName(ByVal NameToFind As String, ByRef DisplayNameResult As String, ByVal HiddenWhereClause As String) As Long
        Return FindByName(NameToFind, DisplayNameResult, HiddenWhereClause, Nothing, SearchType.Unspecified)
    End Function

    ''' <summary>Presents a simple dialog to the user to perform a find by name</summary>
    ''' <param name="NameToFind">Supplies the name of the record to find by</param>
    ''' <param name="DisplayNameResult">Returns the display name of the record found or displayed in the find dialog</param>
    ''' <param name="HiddenWhereClause">The where clause to use in addition to the NameToFind when searching for the record</param>
    ''' <param name="ParentForm">Supplies the optional parent form that will own the modal dialog</param>
    ''' <param name="SearchType">Enumeration value that specifies the type of search dialog to use</param>
    ''' <returns>Returns the record ID found by the search</returns>
    ''' <remarks></remarks>
    Public Overrides Function FindByName(ByVal NameToFind As String, ByRef DisplayNameResult As String, ByVal HiddenWhereClause As String, ByVal ParentForm As System.Windows.Forms.Form, ByVal SearchType As SearchType) As Long
        Dim lngResult As Long
        Dim strNameFieldName As String = Nothing, strNameFieldType As String = Nothing
        If m_UC Is Nothing OrElse m_strEntity = "" Then
            Throw New GenericFindConfigurationException(m_UC, m_strEntity)
        End If

        If SearchType = SearchType.Unspecified Then
            'get the search type from the entity attribute
            SearchType = DetermineSearchType(m_strEntity)
        End If
        If SearchType = SearchType.SimpleSearch Then
            'in simple search mode, just show the simple find dialog
            Dim dlg As New SimpleFindDialog
            Try
                dlg.Config(Me, m_UC, m_strEntity, FindMode.FindNormal, HiddenWhereClause)
                ' Set name to find
                dlg.simpleSearchCtl.SearchText = """" & NameToFind & """"
                Dim lngResult2 As DialogResult
                lngResult2 = dlg.ShowFindDialog(ParentForm, True, True)
                If lngResult2 = DialogResult.OK Then
                    DisplayNameResult = dlg.SelectedName
                    lngResult = dlg.SelectedID
                ElseIf lngResult2 = DialogResult.Cancel Then
                    DisplayNameResult = ""
                    lngResult = 0
                ElseIf lngResult2 = DialogResult.Ignore Then
                    DisplayNameResult = ""
                    lngResult = -1
                End If
            Catch
                Throw
            Finally
                dlg.Close()
                dlg.Dispose()
            End Try
        Else
            Dim oData As DataAction
            Dim dlg As New FindDialog()
            Dim strSQL As String
            Dim strWhere As String
            Dim oDT As DataTable
            Try
                If NameToFind Is Nothing Then NameToFind = ""
                If HiddenWhereClause Is Nothing Then HiddenWhereClause = ""

                'Need to build SQL and check for match
                GetNameFieldInfo(strNameFieldName, strNameFieldType)
                Select Case UCase(strNameFieldType)
                    Case StringShifter.ShiftChars("ᒿᒪᒻᒬᒱᒪᒻᒑᒶᒪᓁᒒ"), StringShifter.ShiftChars("ᒷᒿᒪᒻᒬᒱᒪᒻᒑᒶᒪᓁᒒ"), "CHAR", "VARCHAR", StringShifter.ShiftChars("ᒷᒬᒱᒪᒻ"), "NVARCHAR"
                        strWhere = strNameFieldName & StringShifter.ShiftChars("ᒉᒵᒲᒴᒮᒉᒷᒐ") & Replace(NameToFind, "'", "''") & "%'"
                    Case StringShifter.ShiftChars("ᒭᒪᒽᒮᒽᒲᒶᒮ"), StringShifter.ShiftChars("ᒼᒶᒪᒵᒵᒭᒪᒽᒮᒽᒲᒶᒮ"), "TEXT", StringShifter.ShiftChars("ᒷᒽᒮᓁᒽ"), StringShifter.ShiftChars("ᒭᒪᒽᒮ"), StringShifter.ShiftChars("ᒽᒲᒶᒮ")
                        strWhere = strNameFieldName & StringShifter.ShiftChars("ᒉᒦᒉᒐ") & Replace(NameToFind, "'", "''") & "'"
                    Case Else
                        If IsNumeric(NameToFind) Then
                            strWhere = strNameFieldName & StringShifter.ShiftChars("ᒉᒦᒉ") & NameToFind
                        Else
                            strWhere = strNameFieldName & StringShifter.ShiftChars("ᒉᒦᒉᒐ") & Replace(NameToFind, "'", "''") & "'"
                        End If
                End Select

                'If a numeric value, add the value as an ID search
                If IsNumeric(NameToFind) Then strWhere = strWhere & " OR ID=" & NameToFind

                'add the hidden where clause if specified
                If Trim(HiddenWhereClause) <> "" Then strWhere = "(" & strWhere & StringShifter.ShiftChars("ᒒᒉᒪᒷᒭᒉᒑ") & HiddenWhereClause & ")"

                strSQL = GetFindSQL(strWhere)

                oData = New DataAction(m_UC)
                oDT = oData.GetDataTable(strSQL, IZalleviaDataAction.DSLCacheSetting.BypassCache)
                If oDT.Rows.Count = 0 Then
                    'not found, set return values and return
                    DisplayNameResult = ""
                    lngResult = -1
                    'return -1 to indicate no match found
                ElseIf oDT.Rows.Count = 1 Then
                    'set return display value and ID and don't show the find dialog
                    DisplayNameResult = oDT.Rows(0)(strNameFieldName).ToString
                    lngResult = CLng(oDT.Rows(0)("ID"))
                Else
                    Try
                        dlg.Initialize(Me, m_UC, m_strEntity, m_Mode, "")
                        Dim lngDialogResult As DialogResult
                        lngDialogResult = dlg.ShowResults(strNameFieldName, NameToFind, oDT, ParentForm)
                        If lngDialogResult = DialogResult.OK Then
                            DisplayNameResult = dlg.GetSelectedValue
                            lngResult = dlg.GetSelectedId
                        Else
                            DisplayNameResult = ""
                            lngResult = 0
                        End If
                    Catch
                        Throw
                    Finally
                        dlg.Close()
                        dlg.Dispose()
                    End Try
                End If
            Catch Err As System.Exception
                ExceptionManager.Publish(Err)
                DisplayNameResult = ""
                lngResult = -1
            End Try
        End If
        Return lngResult
    End Function

    ''' <summary>
    ''' Presents a find dialog to the user
    ''' </summary>
    ''' <param name="HiddenWhereClause">Optionally supplies the hidden where clause to filter out of the user's view</param>
    ''' <returns>Returns the dialog result of the find dialog</returns>
    ''' <remarks></remarks>
    Public Overrides Function ShowDialog(ByVal HiddenWhereClause As String) As System.Windows.Forms.DialogResult
        Return ShowDialog(HiddenWhereClause, Nothing)
    End Function

    ''' <summary>
    ''' Presents a find dialog
    ''' </summary>
    ''' <param name="HiddenWhereClause">Optionally Supplies the hidden where clause to filter out of the user's view</param>
    ''' <param name="ParentForm">Supplies the optional parent form that will own the modal dialog</param>
    ''' <returns>Returns the dialog result of the find dialog</returns>
    ''' <remarks></remarks>
    Public Overrides Function ShowDialog(ByVal HiddenWhereClause As String, ByVal ParentForm As System.Windows.Forms.Form) As System.Windows.Forms.DialogResult
        Return ShowDialog(HiddenWhereClause, ParentForm, SearchType.Unspecified, ExecuteSearchImmediately.Unspecified)
    End Function

    ''' <summary>
    ''' Presents a find dialog 
    ''' </summary>
    ''' <param name="HiddenWhereClause">Optionally Supplies the hidden where clause to filter out of the user's view</param>
    ''' <param name="SearchType">Specifies whether or not to use the simple or advanced seach dialog</param>
    ''' <param name="ExecuteSearchImmediately">Specifies whether to search immediately or prompt the user to search first</param>
    ''' <param name="ParentForm">Supplies the optional parent form that will own the modal dialog</param>
    ''' <returns>Returns the dialog result of the find dialog</returns>
    ''' <remarks></remarks>
    Public Overrides Function ShowDialog(ByVal HiddenWhereClause As String, ByVal ParentForm As System.Windows.Forms.Form, ByVal SearchType As SearchType, ByVal ExecuteSearchImmediately As ExecuteSearchImmediately) As System.Windows.Forms.DialogResult
        If m_UC Is Nothing OrElse m_strEntity = "" Then
            Throw New GenericFindConfigurationException(m_UC, m_strEntity)
        End If

        Dim bImmediateSearch As Boolean
        Dim fDialog As New FindDialog()
        Dim dlgResult As DialogResult
        Dim lngID As Long
        Dim strName As String
        Dim strSQL As String = ""
        lngID = -1
        strName = ""

        LoadSearchFiltersFromEntityAttribute(m_strEntity)

        If SearchType = SearchType.Unspecified Then
            'get the search type from the entity attribute
            SearchType = DetermineSearchType(m_strEntity)
        End If

        If ExecuteSearchImmediately = ExecuteSearchImmediately.Unspecified Then
            ' Get the search immediately setting to decide if the Find dialog should present results immediately or just let the user choose criteria first.
            ExecuteSearchImmediately = DetermineExecuteSearchImmediately(m_strEntity)
        End If
        bImmediateSearch = (ExecuteSearchImmediately = ExecuteSearchImmediately.True)
        ' If the SHIFT key is pressed, don't search immediately.
        If bImmediateSearch AndAlso Control.ModifierKeys = Keys.Shift Then
            bImmediateSearch = False
        End If

        If SearchType = SearchType.SimpleSearch Then
            'in simple search mode, just show the simple find dialog
            Dim dlgSimple As New SimpleFindDialog
            Try
                dlgSimple.Config(Me, m_UC, m_strEntity, m_Mode, HiddenWhereClause)
                dlgResult = dlgSimple.ShowFindDialog(ParentForm, bImmediateSearch, False)
                strSQL = dlgSimple.SQL
                lngID = dlgSimple.SelectedID
                strName = dlgSimple.SelectedName
            Catch
                Throw
            Finally
                dlgSimple.Close()
                dlgSimple.Dispose()
            End Try
        Else
            Try
                If HiddenWhereClause Is Nothing Then HiddenWhereClause = ""
                fDialog.Initialize(Me, m_UC, m_strEntity, m_Mode, HiddenWhereClause)
                fDialog.SetSearchFilters(SearchFilters)
                dlgResult = fDialog.ShowFindDialogAndSearch(ParentForm, bImmediateSearch)
                strSQL = fDialog.GetSelectedName
                lngID = fDialog.GetSelectedId
                strName = fDialog.GetSelectedValue
            Catch
                Throw
            Finally
                fDialog.Close()
                fDialog.Dispose()
            End Try
        End If

        If dlgResult = DialogResult.OK Then
            'If mode is FindShowSQLOnly, no selection is possible
            If m_Mode = FindMode.FindShowSQLOnly Then
                mstrSQL = strSQL
            Else
                mstrName = strName
                mlngID = lngID
            End If
        End If
        Return dlgResult
    End Function

    ''' <summary>
    ''' Returns the SQL generated by the user 
    ''' </summary>
    ''' <returns>A SQL string </returns>
    ''' <remarks></remarks>
    Public Overrides ReadOnly Property SQL() As String
        Get
            Return mstrSQL
        End Get
    End Property

    Public Overrides ReadOnly Property SelectedID() As Long
        Get
            Return mlngID
        End Get
    End Property

    Public Overrides ReadOnly Property SelectedName() As String
        Get
            Return mstrName
        End Get
    End Property

    Public Overrides ReadOnly Property SearchFilters() As System.Collections.Generic.List(Of SearchFilter)
        Get
            If mSearchFilters Is Nothing Then
                mSearchFilters = New List(Of SearchFilter)
            End If
            Return mSearchFilters
        End Get
    End Property

    Friend Sub GetNameFieldInfo(ByRef strFieldName As String, ByRef strFieldDataType As String)
        'loops through and returns the first name field found
        strFieldName = "ID"
        strFieldDataType = "int"
        For Each oFMD As EntityFieldMetaData In mEntityMD.Fields
            If oFMD.IsNameField Then
                strFieldName = oFMD.Name
                strFieldDataType = oFMD.SQLDataType
                Exit For
            End If
        Next
    End Sub

    Public Overrides Function GetFindSQL(ByVal WhereSQL As String, ByVal Fields As System.Collections.Generic.List(Of String)) As String
        Return GetFindSQL(WhereSQL, "", Fields)
    End Function
    Public Overrides Function GetFindSQL(ByVal WhereSQL As String, ByVal JoinSQL As String, ByVal Fields As System.Collections.Generic.List(Of String)) As String
        'Convenience function to return default SQL used by Find
        Dim strFields As String = GetFindFields(Fields)
        Dim strSQL As String = StringShifter.ShiftChars("ᒼᒮᒵᒮᒬᒽᒉᑶᑳᒉᒉᒉᒉ") & strFields & StringShifter.ShiftChars("ᑶᑳᒯᒻᒸᒶᑶᑳᒉᒉᒉᒉ") & mobjApp.GetEntityBaseDatabase(Me.m_strEntity) & StringShifter.ShiftChars("ᒗᓍᓋᓘᒗ") & mobjApp.GetEntityBaseView(Me.m_strEntity)

        strSQL = strSQL & JoinSQL

        If WhereSQL.Trim <> "" Then strSQL = strSQL & StringShifter.ShiftChars("ᑶᑳᓀᒱᒮᒻᒮᑶᑳᒉᒉᒉᒉ") & WhereSQL
        Return strSQL
    End Function

    Public Overloads Function GetFindSQL(ByVal WhereSQL As String, Optional ByVal flexField As C1.Win.C1FlexGrid.C1FlexGrid = Nothing) As String
        Return GetFindSQL(WhereSQL, "", flexField)
    End Function

    Public Overloads Function GetFindSQL(ByVal WhereSQL As String, ByVal JoinSQL As String, Optional ByVal flexField As C1.Win.C1FlexGrid.C1FlexGrid = Nothing) As String
        Dim lstfields As List(Of String) = Nothing
        'Convenience function to return default SQL used by Find

        If Not flexField Is Nothing Then
            lstfields = ProcessGridFieldsIntoList(flexField)
        End If

        Return GetFindSQL(WhereSQL, JoinSQL, lstfields)
    End Function

    Public Overrides Function GetFindFields(ByVal Fields As System.Collections.Generic.List(Of String)) As String
        'Convenience function to return default fields used by Find

        Dim strBase As String = mobjApp.GetEntityBaseDatabase(m_strEntity) & StringShifter.ShiftChars("ᒗᓍᓋᓘᒗ") & mobjApp.GetEntityBaseView(m_strEntity)
        Dim strList As String
        Dim oFMD As Framework.BusinessLogic.EntityFieldMetaData

        If Fields Is Nothing OrElse Fields.Count = 0 Then
            Fields = New System.Collections.Generic.List(Of String)

            For Each oFMD In mEntityMD.Fields
                If oFMD.Name <> "ID" Then
                    If oFMD.ShowInFind OrElse oFMD.IsNameField Then
                        Fields.Add(oFMD.Name)
                    End If
                End If
            Next
        End If

        strList = ""
        For Each s As String In Fields
            If String.Compare(s, "ID", True) <> 0 Then
                strList = strList & strBase & "." & s & ","
            End If
        Next

        'for convenience, always include the ID field
        If strList = "" Then
            strList = strBase & StringShifter.ShiftChars("ᒗᒲᒭ")
        Else
            strList = strBase & StringShifter.ShiftChars("ᒗᒲᒭᒕ") & Environment.NewLine & Left(strList, Len(strList) - 1)
        End If

        Return strList
    End Function

    Protected Friend Overridable Overloads Function GetFindFields(Optional ByVal flexField As C1.Win.C1FlexGrid.C1FlexGrid = Nothing) As String
        Dim lstfield As List(Of String) = Nothing

        If Not flexField Is Nothing Then
            lstfield = ProcessGridFieldsIntoList(flexField)
        End If

        Return GetFindFields(lstfield)
    End Function

    Protected Overridable Function ProcessGridFieldsIntoList(ByVal flexField As C1.Win.C1FlexGrid.C1FlexGrid) As List(Of String)
        ' flexField is assumed to be initialized with the options settings collection
        ' this function goes through the grid and checks each row for what field to check in the SQL Results

        If flexField Is Nothing Then Return Nothing

        Dim lstfieldis As New List(Of String)

        For iRow As Integer = 0 To flexField.Rows.Count - 1
            If (flexField.GetCellCheck(iRow, 0) = C1.Win.C1FlexGrid.CheckEnum.Checked) Then
                lstfieldis.Add(flexField(iRow, 2).ToString)
            End If
        Next

        Return lstfieldis

    End Function

    ''' <summary>
    ''' Returns the type of the search to use based on the Find Search Type attribute.
    ''' Defaults to simple search.
    ''' </summary>
    ''' <returns>Returns the appropriate SearchType enumeration to use when searching</returns>
    ''' <remarks></remarks>
    Protected Overridable Function DetermineSearchType(ByVal EntityName As String) As SearchType
        Dim result As SearchType = SearchType.Unspecified
        Dim attrValue As String = mobjApp.GetEntityAttribute(EntityName, StringShifter.ShiftChars("ᒯᓒᓗᓍᒼᓎᓊᓛᓌᓑᒽᓢᓙᓎ"))
        If (Not (attrValue) Is Nothing) Then
            If ((attrValue.Length > 0)) Then
                attrValue = attrValue.Trim
                If String.Compare(attrValue, StringShifter.ShiftChars("ᒫᓊᓜᓒᓌ"), True) = 0 Then
                    result = SearchType.SimpleSearch
                ElseIf String.Compare(attrValue, "Advanced", True) = 0 Then
                    result = SearchType.AdvancedSearch
                End If
            End If
        End If
        If result = SearchType.Unspecified Then
            attrValue = mobjApp.GetEntityAttribute(StringShifter.ShiftChars("ᒮᓗᓝᓒᓝᓒᓎᓜ"), StringShifter.ShiftChars("ᒯᓒᓗᓍᒼᓎᓊᓛᓌᓑᒽᓢᓙᓎᒰᓕᓘᓋᓊᓕᒭᓎᓏᓊᓞᓕᓝ"))
            If (Not (attrValue) Is Nothing) Then
                If ((attrValue.Length > 0)) Then
                    attrValue = attrValue.Trim
                    If String.Compare(attrValue, StringShifter.ShiftChars("ᒫᓊᓜᓒᓌ"), True) = 0 Then
                        result = SearchType.SimpleSearch
                    ElseIf String.Compare(attrValue, "Advanced", True) = 0 Then
                        result = SearchType.AdvancedSearch
                    End If
                End If
            End If
        End If
        If result = SearchType.Unspecified Then
            result = SearchType.SimpleSearch
        End If
        If result <> SearchType.AdvancedSearch AndAlso Not mSearchFilters Is Nothing _
        AndAlso mSearchFilters.Count > 0 Then
            ' If we have default search filters set up for this entity, we must use Advanced Search
            result = SearchType.AdvancedSearch
        End If
        Return result
    End Function

    ''' <summary>
    ''' Returns whether the find dialog should execute the search immediately, based on the entity's find attributes.
    ''' Defaults to False.
    ''' </summary>
    ''' <returns>Returns the appropriate ExecuteSearchImmediately enumeration value</returns>
    ''' <remarks></remarks>
    Protected Overridable Function DetermineExecuteSearchImmediately(ByVal EntityName As String) As ExecuteSearchImmediately
        Dim searchImmediately As ExecuteSearchImmediately = ExecuteSearchImmediately.False
        Dim attrValue As String = mobjApp.GetEntityAttribute(EntityName, StringShifter.ShiftChars("ᒯᓒᓗᓍᒮᓡᓎᓌᓞᓝᓎᒼᓎᓊᓛᓌᓑᒲᓖᓖᓎᓍᓒᓊᓝᓎᓕᓢ"))
        If (Not (attrValue) Is Nothing) Then
            If ((attrValue.Length > 0)) Then
                attrValue = attrValue.Trim
                If String.Compare(attrValue, StringShifter.ShiftChars("ᒮᓡᓎᓌᓞᓝᓎᒲᓖᓖᓎᓍᓒᓊᓝᓎᓕᓢ"), True) = 0 Then
                    attrValue = mobjApp.GetEntityAttribute(m_strEntity, StringShifter.ShiftChars("ᒯᓒᓗᓍᒻᓎᓚᓞᓒᓛᓎᓜᒯᓒᓕᓝᓎᓛ"))
                    If Trim(attrValue) = StringShifter.ShiftChars("ᒚ") Then
                        searchImmediately = ExecuteSearchImmediately.False
                    Else
                        searchImmediately = ExecuteSearchImmediately.True
                    End If
                End If
            End If
        End If
        Return searchImmediately
    End Function

    ''' <summary>
    ''' Load default search filters from the find filters custom entity attribute
    ''' </summary>
    ''' <param name="EntityName"></param>
    ''' <remarks></remarks>
    Protected Overridable Sub LoadSearchFiltersFromEntityAttribute(ByVal EntityName As String)
        Dim attr As String = mobjApp.GetEntityAttribute(EntityName, StringShifter.ShiftChars("ᒯᓒᓗᓍᒼᓎᓊᓛᓌᓑᒯᓒᓕᓝᓎᓛᓜ"))
        If attr IsNot Nothing Then
            If attr.Length > 0 Then
                attr = attr.Trim()
                Dim filters As List(Of SearchFilter) = Me.SearchFilters
                Dim xmldoc As New XmlDocument
                xmldoc.XmlResolver = Nothing
                Try
                    xmldoc.LoadXml(attr)
                    If String.Compare(xmldoc.FirstChild.Name, StringShifter.ShiftChars("ᒼᓎᓊᓛᓌᓑᒯᓒᓕᓝᓎᓛᓜ"), True) <> 0 Then
                        Throw New ApplicationException(StringShifter.ShiftChars("ᒽᓑᓎᒉᓟᓊᓕᓞᓎᒉᓏᓘᓛᒉᓝᓑᓎᒉᒯᓒᓗᓍᒼᓎᓊᓛᓌᓑᒯᓒᓕᓝᓎᓛᓜᒉᒮᓗᓝᓒᓝᓢᒉᒪᓝᓝᓛᓒᓋᓞᓝᓎᒉᓘᓗᒉ") & EntityName & StringShifter.ShiftChars("ᓖᓞᓜᓝᒉᓋᓎᒉᓊᓗᒉᓁᒶᒵᒉᒯᓛᓊᓖᓎᓠᓘᓛᓔᒉᓠᓒᓝᓑᒉᓊᒉᓛᓘᓘᓝᒉᓗᓘᓍᓎᒉᓘᓏᒉᒥᒼᓎᓊᓛᓌᓑᒯᓒᓕᓝᓎᓛᓜᒧᒗ"))

                    Else
                        For Each child As XmlNode In xmldoc.FirstChild.ChildNodes
                            If child.Attributes(StringShifter.ShiftChars("ᒷᓊᓖᓎ")) Is Nothing Then
                                ExceptionManagement.ExceptionManager.Publish(New ApplicationException(StringShifter.ShiftChars("ᒷᓊᓖᓎᒉᓒᓜᒉᓊᒉᓛᓎᓚᓞᓒᓛᓎᓍᒉᓊᓝᓝᓛᓒᓋᓞᓝᓎᒉᓘᓏᒉᓝᓑᓎᒉᒼᓎᓊᓛᓌᓑᒯᓒᓕᓝᓎᓛᒉᓎᓕᓎᓖᓎᓗᓝᒉᓍᓎᓏᓒᓗᓎᓍᒉᓒᓗᒉᓝᓑᓎᒉᒯᓒᓗᓍᒼᓎᓊᓛᓌᓑᒯᓒᓕᓝᓎᓛᓜᒉᒮᓗᓝᓒᓝᓢᒉᒪᓝᓝᓛᓒᓋᓞᓝᓎᒉᓏᓘᓛᒉᓝᓑᓎᒉ") & EntityName & StringShifter.ShiftChars("ᒉᒮᓗᓝᓒᓝᓢᒗ")))

                            ElseIf child.Attributes("Operator") Is Nothing Then
                                ExceptionManagement.ExceptionManager.Publish(New ApplicationException(StringShifter.ShiftChars("ᒸᓙᓎᓛᓊᓝᓘᓛᒉᓒᓜᒉᓊᒉᓛᓎᓚᓞᓒᓛᓎᓍᒉᓊᓝᓝᓛᓒᓋᓞᓝᓎᒉᓘᓏᒉᓝᓑᓎᒉᒼᓎᓊᓛᓌᓑᒯᓒᓕᓝᓎᓛᒉᓎᓕᓎᓖᓎᓗᓝᒉᓍᓎᓏᓒᓗᓎᓍᒉᓒᓗᒉᓝᓑᓎᒉᒯᓒᓗᓍᒼᓎᓊᓛᓌᓑᒯᓒᓕᓝᓎᓛᓜᒉᒮᓗᓝᓒᓝᓢᒉᒪᓝᓝᓛᓒᓋᓞᓝᓎᒉᓏᓘᓛᒉᓝᓑᓎᒉ") & EntityName & StringShifter.ShiftChars("ᒉᒮᓗᓝᓒᓝᓢᒗ")))

                            ElseIf child.Attributes("FilterType") Is Nothing Then
                                ExceptionManagement.ExceptionManager.Publish(New ApplicationException(StringShifter.ShiftChars("ᒯᓒᓕᓝᓎᓛᒽᓢᓙᓎᒉᓒᓜᒉᓊᒉᓛᓎᓚᓞᓒᓛᓎᓍᒉᓊᓝᓝᓛᓒᓋᓞᓝᓎᒉᓘᓏᒉᓝᓑᓎᒉᒼᓎᓊᓛᓌᓑᒯᓒᓕᓝᓎᓛᒉᓎᓕᓎᓖᓎᓗᓝᒉᓍᓎᓏᓒᓗᓎᓍᒉᓒᓗᒉᓝᓑᓎᒉᒯᓒᓗᓍᒼᓎᓊᓛᓌᓑᒯᓒᓕᓝᓎᓛᓜᒉᒮᓗᓝᓒᓝᓢᒉᒪᓝᓝᓛᓒᓋᓞᓝᓎᒉᓏᓘᓛᒉᓝᓑᓎᒉ") & EntityName & StringShifter.ShiftChars("ᒉᒮᓗᓝᓒᓝᓢᒗ")))
                            Else
                                Dim sName As String = child.Attributes(StringShifter.ShiftChars("ᒷᓊᓖᓎ")).Value
                                Dim sOperator As String = child.Attributes("Operator").Value
                                Dim eFilterType As SearchFilter.FilterTypeInfo = ParseFilterType(child.Attributes("FilterType").Value)
                                Dim eOperator As SearchOperator = ParseSearchOperator(eFilterType, sOperator)
                                Dim sValue As New SearchFilterValue()
                                If child.Attributes("Value") Is Nothing Then
                                    sValue.ValueNotSet = True
                                Else
                                    sValue.Value = child.Attributes("Value").Value
                                End If

                                filters.Add(New SearchFilter(sName, eFilterType, eOperator, sValue))
                            End If
                        Next
                    End If
                Catch e As Exception
                    ExceptionManagement.ExceptionManager.Publish(e)
                End Try
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns the FilterType enumeration value for a given string.  Defaults to NonFullText.
    ''' </summary>
    ''' <param name="filterType">The name of the filter type</param>
    ''' <returns>Returns the SearchFilter.FilterTypeInfo enumeration value for the given argument</returns>
    ''' <remarks></remarks>
    Friend Function ParseFilterType(ByVal filterType As String) As SearchFilter.FilterTypeInfo
        Dim result As SearchFilter.FilterTypeInfo = SearchFilter.FilterTypeInfo.NonFullText
        Select Case filterType.Trim.ToLower
            Case StringShifter.ShiftChars("ᓏᓞᓕᓕᓝᓎᓡᓝᓒᓗᓍᓎᓡ")
                'They have a full text filter
                result = SearchFilter.FilterTypeInfo.FullText
            Case Else
                result = SearchFilter.FilterTypeInfo.NonFullText
        End Select

        Return result
    End Function

    ''' <summary>
    ''' Returns the SearchOperator given the text that represents the operator and the type of filter (full text, standard, etc)
    ''' </summary>
    ''' <param name="filterType">The type of the filter (full text or nonfull text)</param>
    ''' <param name="operatorText">The corresponding operator text</param>
    ''' <returns>Returns the SearchOperator enumeration value for the given arguments</returns>
    ''' <remarks></remarks>
    Friend Function ParseSearchOperator(ByVal filterType As SearchFilter.FilterTypeInfo, ByVal operatorText As String) As SearchOperator
        Dim result As SearchOperator = SearchOperator.NotSet
        Dim oper As String = operatorText.Trim
        If oper = StringShifter.ShiftChars("ᒮᓡᓊᓌᓝᓕᓢᒉᒶᓊᓝᓌᓑᓎᓜ") OrElse oper = GEBaseConstants.GetOperatorText(StringShifter.ShiftChars("ᒮᓡᓊᓌᓝᓕᓢᒉᒶᓊᓝᓌᓑᓎᓜ")) Then
            result = SearchOperator.ExactlyMatches
        ElseIf oper = StringShifter.ShiftChars("ᒫᓎᓐᓒᓗᓜᒉᓀᓒᓝᓑ") Then
            result = SearchOperator.BeginsWith
        ElseIf oper = StringShifter.ShiftChars("ᒬᓘᓗᓝᓊᓒᓗᓜ") OrElse oper = StringShifter.ShiftChars("ᒬᓘᓗᓝᓊᓒᓗᓜᒉᒑᒯᓞᓕᓕᒉᒽᓎᓡᓝᒒ") Then
            If filterType = SearchFilter.FilterTypeInfo.NonFullText Then
                result = SearchOperator.Contains
            Else
                result = SearchOperator.FullTextContains
            End If
        ElseIf oper = StringShifter.ShiftChars("ᒯᓛᓎᓎᒽᓎᓡᓝ") OrElse oper = StringShifter.ShiftChars("ᒯᓛᓎᓎᒽᓎᓡᓝᒉᒑᒯᓞᓕᓕᒉᒽᓎᓡᓝᒒ") Then
            result = SearchOperator.FullTextFreeText
        ElseIf oper = StringShifter.ShiftChars("ᒮᓗᓍᓜᒉᓀᓒᓝᓑ") Then
            result = SearchOperator.EndsWith
        ElseIf oper = StringShifter.ShiftChars("ᒲᓜᒉᒽᓛᓞᓎ") Then
            result = SearchOperator.IsTrue
        ElseIf oper = StringShifter.ShiftChars("ᒲᓜᒉᒯᓊᓕᓜᓎ") Then
            result = SearchOperator.IsFalse
        ElseIf oper = StringShifter.ShiftChars("ᒮᓚᓞᓊᓕᓜ") OrElse oper = "=" Then
            result = SearchOperator.EqualTo
        ElseIf oper = StringShifter.ShiftChars("ᒰᓛᓎᓊᓝᓎᓛᒉᒽᓑᓊᓗ") OrElse oper = StringShifter.ShiftChars("ᒧ") Then
            result = SearchOperator.GreaterThan
        ElseIf oper = StringShifter.ShiftChars("ᒰᓛᓎᓊᓝᓎᓛᒉᒽᓑᓊᓗᒉᒸᓛᒉᒮᓚᓞᓊᓕᓜ") OrElse oper = StringShifter.ShiftChars("ᒰᓛᓎᓊᓝᓎᓛᒉᒽᓑᓊᓗᒉᓘᓛᒉᒮᓚᓞᓊᓕᓜ") OrElse oper = StringShifter.ShiftChars("ᒧᒦ") Then
            result = SearchOperator.GreaterThanOrEqualTo
        ElseIf oper = StringShifter.ShiftChars("ᒵᓎᓜᓜᒉᒽᓑᓊᓗ") OrElse oper = StringShifter.ShiftChars("ᒥ") Then
            result = SearchOperator.LessThan
        ElseIf oper = StringShifter.ShiftChars("ᒵᓎᓜᓜᒉᒽᓑᓊᓗᒉᒸᓛᒉᒮᓚᓞᓊᓕᓜ") OrElse oper = StringShifter.ShiftChars("ᒵᓎᓜᓜᒉᒽᓑᓊᓗᒉᓘᓛᒉᒮᓚᓞᓊᓕᓜ") OrElse oper = StringShifter.ShiftChars("ᒥᒦ") Then
            result = SearchOperator.LessThanOrEqualTo
        ElseIf oper = StringShifter.ShiftChars("ᒭᓘᓎᓜᒉᒷᓘᓝᒉᒮᓚᓞᓊᓕ") OrElse oper = StringShifter.ShiftChars("ᒥᒧ") OrElse oper = StringShifter.ShiftChars("ᒊᒦ") Then
            result = SearchOperator.NotEqualTo
        End If

        If result = SearchOperator.NotSet Then

            'attempt to get the operator based on the language of the user
            Dim value As String = operatorText.Trim
            If value = GEBaseConstants.GetOperatorText(StringShifter.ShiftChars("ᒮᓡᓊᓌᓝᓕᓢᒉᒶᓊᓝᓌᓑᓎᓜ")) Then
                result = SearchOperator.ExactlyMatches
            ElseIf value = GEBaseConstants.GetOperatorText(StringShifter.ShiftChars("ᒫᓎᓐᓒᓗᓜᒉᓀᓒᓝᓑ")) Then
                result = SearchOperator.BeginsWith
            ElseIf value = GEBaseConstants.GetOperatorText(StringShifter.ShiftChars("ᒬᓘᓗᓝᓊᓒᓗᓜ")) OrElse _
            value = GEBaseConstants.GetOperatorText(StringShifter.ShiftChars("ᒬᓘᓗᓝᓊᓒᓗᓜᒉᒑᒯᓞᓕᓕᒉᒽᓎᓡᓝᒒ")) Then
                'Set contains operator based on filter type
                If filterType = SearchFilter.FilterTypeInfo.NonFullText Then
                    result = SearchOperator.Contains
                Else
                    result = SearchOperator.FullTextContains
                End If
            ElseIf value = GEBaseConstants.GetOperatorText(StringShifter.ShiftChars("ᒯᓛᓎᓎᒽᓎᓡᓝᒉᒑᒯᓞᓕᓕᒉᒽᓎᓡᓝᒒ")) Then
                result = SearchOperator.FullTextFreeText
            ElseIf value = GEBaseConstants.GetOperatorText(StringShifter.ShiftChars("ᒮᓗᓍᓜᒉᓀᓒᓝᓑ")) Then
                result = SearchOperator.EndsWith
            ElseIf value = GEBaseConstants.GetOperatorText(StringShifter.ShiftChars("ᒲᓜᒉᒽᓛᓞᓎ")) Then
                result = SearchOperator.IsTrue
            ElseIf value = GEBaseConstants.GetOperatorText(StringShifter.ShiftChars("ᒲᓜᒉᒯᓊᓕᓜᓎ")) Then
                result = SearchOperator.IsFalse
            ElseIf value = GEBaseConstants.GetOperatorText("=") Then
                result = SearchOperator.EqualTo
            ElseIf value = GEBaseConstants.GetOperatorText(StringShifter.ShiftChars("ᒧ")) Then
                result = SearchOperator.GreaterThan
            ElseIf value = GEBaseConstants.GetOperatorText(StringShifter.ShiftChars("ᒧᒦ")) Then
                result = SearchOperator.GreaterThanOrEqualTo
            ElseIf value = GEBaseConstants.GetOperatorText(StringShifter.ShiftChars("ᒥ")) Then
                result = SearchOperator.LessThan
            ElseIf value = GEBaseConstants.GetOperatorText(StringShifter.ShiftChars("ᒥᒦ")) Then
                result = SearchOperator.LessThanOrEqualTo
            ElseIf value = GEBaseConstants.GetOperatorText(StringShifter.ShiftChars("ᒥᒧ")) Then
                result = SearchOperator.NotEqualTo
            End If
        End If

        If result = SearchOperator.NotSet Then
            If filterType = SearchFilter.FilterTypeInfo.NonFullText Then
                result = SearchOperator.BeginsWith
            Else
                result = SearchOperator.FullTextContains
            End If
        End If
        Return result
    End Function


    ''' <summary>
    ''' Returns the SQL join used to filter out records based on the full text index filter with the given name.
    ''' </summary>
    ''' <param name="textIndexFilterName">The name of the full text index filter to use.</param>
    ''' <param name="searchOperatorText">The text that specifies the search operator that should be applied</param>
    ''' <param name="value">The value that should be searched for</param>
    ''' <param name="maxRows">The number appended to the alias of the full text table</param>
    ''' <param name="appendAsAnd">Specify True to join using INNER JOIN or False to join using LEFT JOIN</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function BuildFullTextFilter(ByVal textIndexFilterName As String, ByVal searchOperatorText As String, ByVal value As String, ByVal maxRows As Integer, ByVal appendAsAnd As Boolean) As String
        Dim filterInfo As New FullTextFilterInfo
        Dim idxFilter As Zallevia.Framework.BusinessLogic.EntityFullTextIndexFilterMetaData
        filterInfo.SearchFields = "*"
        filterInfo.EntityFields = "ID"
        filterInfo.SearchOperator = Me.ParseSearchOperator(SearchFilter.FilterTypeInfo.FullText, searchOperatorText)

        For Each idxFilter In GetEntityMetaData().FullTextIndexFilters

            If String.Compare(idxFilter.DisplayName, textIndexFilterName, True) = 0 Then
                filterInfo.IndexedView = idxFilter.IndexedViewDatabase & ".." & idxFilter.IndexedView
                filterInfo.SearchFields = idxFilter.FullTextIndexSearchFields
                filterInfo.EntityFields = idxFilter.RelatedEntityFields
                Exit For
            End If
        Next

        value = BuildFullTextQuery(value)

        Return BuildFullTextClause(filterInfo, value, maxRows, appendAsAnd)
    End Function
    ''' <summary>
    ''' Turns a value into the search condition used in a full text index search.
    ''' </summary>
    ''' <param name="value">The string value to parse and possibly modify</param>
    ''' <returns>Returns the search condition built from the value</returns>
    ''' <remarks></remarks>
    Friend Function BuildFullTextQuery(ByVal value As String) As String
        Dim result As String = ""
        Dim args() As String
        If value.Contains("""") Then
            Dim curs, prevs, nexts As String
            prevs = ""
            Dim inquote As Boolean = False
            Dim last As Integer = 0
            args = New String(0) {}
            For i As Integer = 0 To value.Length - 1
                curs = value.Substring(i, 1)

                If i > 0 Then
                    prevs = value.Substring(i - 1, 1)
                End If

                If i < value.Length - 1 Then
                    nexts = value.Substring(i + 1, 1)
                Else
                    nexts = ""
                End If
                Dim append As Boolean = True
                If curs = StringShifter.ShiftChars("ᒉ") AndAlso Not inquote Then
                    last += 1
                    ReDim Preserve args(last)
                    append = False
                ElseIf curs = """" Then
                    If inquote AndAlso prevs <> """" AndAlso nexts <> """" Then
                        inquote = False
                        append = True
                    ElseIf Not inquote AndAlso prevs <> """" AndAlso nexts <> """" Then
                        inquote = True
                        append = True
                    ElseIf prevs = """" Then
                        append = True
                    End If
                End If
                If append Then
                    If curs = StringShifter.ShiftChars("ᒉ") AndAlso (args(last) Is Nothing OrElse args(last).Length = 0) AndAlso Not inquote Then
                        'do nothing
                    Else
                        args(last) = args(last) & curs
                    End If
                End If
                prevs = curs
            Next

        Else
            args = value.Split(" "c)
        End If

        Dim firstArg As Boolean = True
        For Each s As String In args
            s = s.Trim
            If String.Compare(s, "AND", True) = 0 OrElse s = StringShifter.ShiftChars("ᒏ") Then
                result = result & StringShifter.ShiftChars("ᒏ")
                firstArg = True
            ElseIf String.Compare(s, "OR", True) = 0 OrElse s = "|" Then
                result = result & "|"
                firstArg = True
            ElseIf String.Compare(s, "NOT", True) = 0 Then
                If result.EndsWith(StringShifter.ShiftChars("ᒏ")) Then
                    result = result & "!"
                Else
                    result = result & StringShifter.ShiftChars("ᒏᒊ")
                End If
                firstArg = True
            ElseIf s = StringShifter.ShiftChars("ᒏᒊ") Then
                result = result & StringShifter.ShiftChars("ᒏᒊ")
                firstArg = True
            ElseIf String.Compare(s, StringShifter.ShiftChars("ᒷᓎᓊᓛ"), True) = 0 Then
                result = result & StringShifter.ShiftChars("ᒉᒷᒮᒪᒻᒉ")
                firstArg = True
            Else
                If Not firstArg Then result = result & StringShifter.ShiftChars("ᒏ")
                result = result & s
                firstArg = False
            End If
        Next
        If result.Length > 0 Then
            result = "(" & result & ")"
        End If

        Return result

    End Function
    ''' <summary>
    ''' Builds the full text join for the given full text filter information
    ''' </summary>
    ''' <param name="filterInfo"></param>
    ''' <param name="value"></param>
    ''' <param name="maxRows"></param>
    ''' <param name="appendAsAnd"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function BuildFullTextClause(ByVal filterInfo As FullTextFilterInfo, ByVal value As String, ByVal maxRows As Integer, ByVal appendAsAnd As Boolean) As String

        Dim strSQL As String
        Dim operatorText As String = GetOperatorPhrase(filterInfo.SearchOperator, True)
        Dim strEntity As String
        Dim keyField As String
        If appendAsAnd Then
            strSQL = StringShifter.ShiftChars("ᒉᒲᒷᒷᒮᒻᒉᒳᒸᒲᒷᒉ")
        Else
            strSQL = StringShifter.ShiftChars("ᒉᒵᒮᒯᒽᒉᒳᒸᒲᒷᒉ")
        End If

        strSQL = strSQL & operatorText & "(" & filterInfo.IndexedView & StringShifter.ShiftChars("ᒕᒑ") & filterInfo.SearchFields & StringShifter.ShiftChars("ᒒᒕᒐ") & value.Replace("'", "''") & StringShifter.ShiftChars("ᒐᒒᒉᓏᓝᓒ") & maxRows.ToString & StringShifter.ShiftChars("ᒉᒸᒷᒉ")
        keyField = StringShifter.ShiftChars("ᓏᓝᓒ") & maxRows.ToString & StringShifter.ShiftChars("ᒗᓄᒴᒮᓂᓆ")

        strEntity = mobjApp.GetEntityBaseDatabase(Me.m_strEntity) & StringShifter.ShiftChars("ᒗᓍᓋᓘᒗ") & mobjApp.GetEntityBaseView(Me.m_strEntity)

        If filterInfo.EntityFields.IndexOf(",") >= 0 Then
            Dim fields() As String = filterInfo.EntityFields.Split(","c)
            Dim joinedFields As String = ""
            For Each fld As String In fields
                If joinedFields.Length > 0 Then joinedFields = joinedFields & " OR "

                joinedFields = joinedFields & keyField & "=" & strEntity & "." & fld
            Next
            If joinedFields.Length > 0 Then
                'we joined together all the fields using OR and wrapped in parenthesis
                strSQL = strSQL & "(" & joinedFields & ")"
            End If
        Else
            'only one field in the entity fields list, no need to do any special processing.
            strSQL = strSQL & strEntity & "." & filterInfo.EntityFields & "=" & keyField
        End If

        strSQL = strSQL & Environment.NewLine
        Return strSQL
    End Function
    ''' <summary>
    ''' Returns the SQL phrase for the operator with the given (translated) text.
    ''' </summary>
    ''' <param name="oper"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function GetOperatorTextPhrase(ByVal oper As String, ByVal applyappend As Boolean) As String
        Dim value As String = Nothing
        Select Case oper
            Case GEBaseConstants.GetOperatorText(StringShifter.ShiftChars("ᒮᓡᓊᓌᓝᓕᓢᒉᒶᓊᓝᓌᓑᓎᓜ"), m_UC), GEBaseConstants.GetOperatorText("=", m_UC)
                If applyappend Then
                    value = StringShifter.ShiftChars("ᒦᒷᒐᓤᒙᓦᒐ")
                Else
                    value = StringShifter.ShiftChars("ᒦᓤᒙᓦ")
                End If
            Case GEBaseConstants.GetOperatorText(StringShifter.ShiftChars("ᒫᓎᓐᓒᓗᓜᒉᓀᓒᓝᓑ"), m_UC)
                value = StringShifter.ShiftChars("ᒵᒲᒴᒮᒉᒷᒐᓤᒙᓦᒎᒐ")
            Case GEBaseConstants.GetOperatorText(StringShifter.ShiftChars("ᒮᓗᓍᓜᒉᓀᓒᓝᓑ"), m_UC)
                value = StringShifter.ShiftChars("ᒵᒲᒴᒮᒉᒷᒐᒎᓤᒙᓦᒐ")
            Case GEBaseConstants.GetOperatorText(StringShifter.ShiftChars("ᒬᓘᓗᓝᓊᓒᓗᓜ"), m_UC)
                value = StringShifter.ShiftChars("ᒵᒲᒴᒮᒉᒷᒐᒎᓤᒙᓦᒎᒐ")
            Case GEBaseConstants.GetOperatorText(StringShifter.ShiftChars("ᒧ"), m_UC)
                If applyappend Then
                    value = StringShifter.ShiftChars("ᒧᒐᓤᒙᓦᒐ")
                Else
                    value = StringShifter.ShiftChars("ᒧᓤᒙᓦ")
                End If
            Case GEBaseConstants.GetOperatorText(StringShifter.ShiftChars("ᒧᒦ"), m_UC)
                If applyappend Then
                    value = StringShifter.ShiftChars("ᒧᒦᒐᓤᒙᓦᒐ")
                Else
                    value = StringShifter.ShiftChars("ᒧᒦᓤᒙᓦ")
                End If
            Case GEBaseConstants.GetOperatorText(StringShifter.ShiftChars("ᒥ"), m_UC)
                If applyappend Then
                    value = StringShifter.ShiftChars("ᒥᒐᓤᒙᓦᒐ")
                Else
                    value = StringShifter.ShiftChars("ᒥᓤᒙᓦ")
                End If
            Case GEBaseConstants.GetOperatorText(StringShifter.ShiftChars("ᒥᒦ"), m_UC)
                If applyappend Then
                    value = StringShifter.ShiftChars("ᒥᒦᒐᓤᒙᓦᒐ")
                Else
                    value = StringShifter.ShiftChars("ᒥᒦᓤᒙᓦ")
                End If
            Case GEBaseConstants.GetOperatorText(StringShifter.ShiftChars("ᒥᒧ"), m_UC)
                If applyappend Then
                    value = StringShifter.ShiftChars("ᒥᒧᒐᓤᒙᓦᒐ")
                Else
                    value = StringShifter.ShiftChars("ᒥᒧᓤᒙᓦ")
                End If
            Case GEBaseConstants.GetOperatorText(StringShifter.ShiftChars("ᒬᓘᓗᓝᓊᓒᓗᓜᒉᒑᒯᓞᓕᓕᒉᒽᓎᓡᓝᒒ"), m_UC)
                value = StringShifter.ShiftChars("ᒬᒸᒷᒽᒪᒲᒷᒼᒽᒪᒫᒵᒮ")
            Case GEBaseConstants.GetOperatorText(StringShifter.ShiftChars("ᒯᓛᓎᓎᒽᓎᓡᓝᒉᒑᒯᓞᓕᓕᒉᒽᓎᓡᓝᒒ"), m_UC)
                value = StringShifter.ShiftChars("ᒯᒻᒮᒮᒽᒮᓁᒽᒽᒪᒫᒵᒮ")
        End Select
        Return value
    End Function

    ''' <summary>
    ''' Returns the SQL phrase for the given search operator.
    ''' </summary>
    ''' <param name="oper"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function GetOperatorPhrase(ByVal oper As SearchOperator, ByVal applyappend As Boolean) As String
        Dim value As String = Nothing
        Select Case oper
            Case SearchOperator.ExactlyMatches, SearchOperator.EqualTo
                If applyappend Then
                    value = StringShifter.ShiftChars("ᒦᒷᒐᓤᒙᓦᒐ")
                Else
                    value = StringShifter.ShiftChars("ᒦᓤᒙᓦ")
                End If
            Case SearchOperator.BeginsWith
                value = StringShifter.ShiftChars("ᒵᒲᒴᒮᒉᒷᒐᓤᒙᓦᒎᒐ")
            Case SearchOperator.EndsWith
                value = StringShifter.ShiftChars("ᒵᒲᒴᒮᒉᒷᒐᒎᓤᒙᓦᒐ")
            Case SearchOperator.Contains
                value = StringShifter.ShiftChars("ᒵᒲᒴᒮᒉᒷᒐᒎᓤᒙᓦᒎᒐ")
            Case SearchOperator.GreaterThan
                If applyappend Then
                    value = StringShifter.ShiftChars("ᒧᒐᓤᒙᓦᒐ")
                Else
                    value = StringShifter.ShiftChars("ᒧᓤᒙᓦ")
                End If
            Case SearchOperator.GreaterThanOrEqualTo
                If applyappend Then
                    value = StringShifter.ShiftChars("ᒧᒦᒐᓤᒙᓦᒐ")
                Else
                    value = StringShifter.ShiftChars("ᒧᒦᓤᒙᓦ")
                End If
            Case SearchOperator.LessThan
                If applyappend Then
                    value = StringShifter.ShiftChars("ᒥᒐᓤᒙᓦᒐ")
                Else
                    value = StringShifter.ShiftChars("ᒥᓤᒙᓦ")
                End If
            Case SearchOperator.LessThanOrEqualTo
                If applyappend Then
                    value = StringShifter.ShiftChars("ᒥᒦᒐᓤᒙᓦᒐ")
                Else
                    value = StringShifter.ShiftChars("ᒥᒦᓤᒙᓦ")
                End If
            Case SearchOperator.NotEqualTo
                If applyappend Then
                    value = StringShifter.ShiftChars("ᒥᒧᒐᓤᒙᓦᒐ")
                Else
                    value = StringShifter.ShiftChars("ᒥᒧᓤᒙᓦ")
                End If
            Case SearchOperator.FullTextContains
                value = StringShifter.ShiftChars("ᒬᒸᒷᒽᒪᒲᒷᒼᒽᒪᒫᒵᒮ")
            Case SearchOperator.FullTextFreeText
                value = StringShifter.ShiftChars("ᒯᒻᒮᒮᒽᒮᓁᒽᒽᒪᒫᒵᒮ")
        End Select
        Return value
    End Function

    Friend Function GetEntityMetaData() As EntityLevelMetaData
        Return mEntityMD
    End Function

End Class
