Imports Zallevia.Framework.BusinessLogic
Imports Zallevia.Framework.BusinessLogic.GenericEntity
Imports Zallevia.Framework.DataServices
Imports Zallevia.Framework.ExceptionManagement

Partial Friend Class FindDialog
    Inherits System.Windows.Forms.Form

#Region " Private Methods "


    ''' <summary>
    ''' Returns a DataTable obtained by executing the entity field stored procedure
    ''' for the specified EntityName and FieldName
    ''' </summary>
    ''' <param name="EntityName">Name of the Entity whose Fields will be selected</param>
    ''' <param name="strField">Field Name to be selected for the given Entity</param>
    Private Function GetSelectFieldDataTable(ByVal EntityName As String, ByVal strField As String) As DataTable
        Dim dt As DataTable
        ' p(1) declares two slots, 0 and 1, one for each parameter below.
        Dim p(1) As IDataParameter

        ' Both names go in as NVarChar(128) parameters. A longer value does not fit that declared
        ' size.
        p(0) = _dataAction.GetDataParameter(StringShifter.ShiftChars("ᒩᒮᓗᓝᓒᓝᓢᒷᓊᓖᓎ"), System.Data.SqlDbType.NVarChar, 128, EntityName)
        p(1) = _dataAction.GetDataParameter(StringShifter.ShiftChars("ᒩᒯᓒᓎᓕᓍᒷᓊᓖᓎ"), System.Data.SqlDbType.NVarChar, 128, strField)

        ' Only the user's entities database name is joined into the command text, between two
        ' fixed pieces. The entity and field names reach the server through the parameters.
        Dim strSQL As String = StringShifter.ShiftChars("ᒮᓁᒮᒬᒉ") & _zalleviaApplication.UserCredentials.EntitiesDatabase & StringShifter.ShiftChars("ᒗᓍᓋᓘᒗᓜᓙᒰᓎᓝᒮᓗᓝᒯᓒᓎᓕᓍᒿᓊᓕᒫᓢᒷᓊᓖᓎᒉᒩᒮᓗᓝᓒᓝᓢᒷᓊᓖᓎᒕᒉᒩᒯᓒᓎᓕᓍᒷᓊᓖᓎ")
        Try
            ' Any failure is published and then turned into Nothing. Callers such as
            ' GetParentTableDataSource must therefore cope with a Nothing table rather than an
            ' exception.
            dt = _dataAction.GetDataTableParametrized(strSQL, CommandType.Text, p)
        Catch ex As Exception
            ExceptionManager.Publish(ex)
            dt = Nothing
        End Try

        Return dt
    End Function

    ''' <summary>
    ''' Returns true if the field selected in the given combo is a character based field,
    ''' otherwise returns false
    ''' </summary>
    ''' <param name="combo">The UltraCombo reprensenting the field's name</param>
    Private Function IsCharField(ByVal combo As Infragistics.Win.UltraWinGrid.UltraCombo) As Boolean
        ' When no row is selected or there is no find object, the function falls through and
        ' returns False, the default value of a Boolean function.
        If combo.SelectedRow IsNot Nothing AndAlso _genericFind IsNot Nothing Then
            ' combo.Value comes from the ValueMember column that LoadFieldList fills. For a field
            ' row that is the field Name. For a full-text filter row it is the filter's
            ' DisplayName, which is then used as the key into Fields.
            Dim sDataType As String = _genericFind.GetEntityMetaData().Fields(CStr(combo.Value)).SQLDataType.ToUpper
            ' The type is upper-cased first, so the match ignores case. Any type whose name
            ' contains either fixed text counts as character data.
            If sDataType.Contains(StringShifter.ShiftChars("ᒽᒮᓁᒽ")) OrElse sDataType.Contains(StringShifter.ShiftChars("ᒶᒪᓁ")) Then
                Return True
            End If
        End If
    End Function

    ''' <summary>
    ''' Names and captions the first five columns of flexField, then adds one row for each field the
    ''' user may view, leaving out the id field.
    ''' </summary>
    Private Sub SetUpFieldFlex()
        Dim efmd As EntityFieldMetaData
        Try
            ' Drawing is turned off while the columns and rows are built. Finally turns it back on
            ' even when a step throws.
            flexField.Redraw = False

            ' Set up columns
            Dim chkCol As C1.Win.C1FlexGrid.Column = _
                flexField.Cols.Item(0)
            ' The column names set here are the keys the row assignments below index by, so the
            ' two must stay the same.
            chkCol.Name = StringShifter.ShiftChars("ᒬᓑᓎᓌᓔ")
            chkCol.Caption = CultureUtility.GetCultureLocal(StringShifter.ShiftChars("ᒰᓕᓘᓋᓊᓕᒗᒼᓑᓘᓠ"), GEBaseConstants.GetFieldTextName(StringShifter.ShiftChars("ᒼᓑᓘᓠ")), _userCredentials)
            chkCol.DataType = GetType(Boolean)
            ' Descending on a Boolean column puts True before False. That is the order the sort at
            ' the end of this method uses.
            chkCol.Sort = C1.Win.C1FlexGrid.SortFlags.Descending
            ' Only the check column can be edited. The user ticks fields there, and the other four
            ' columns stay read-only.
            chkCol.AllowEditing = True
            chkCol = Nothing

            Dim col As C1.Win.C1FlexGrid.Column = _
                flexField.Cols.Item(1)

            col.Name = StringShifter.ShiftChars("ᒭᓒᓜᓙᓕᓊᓢᒷᓊᓖᓎ")
            col.Caption = CultureUtility.GetCultureLocal(StringShifter.ShiftChars("ᒰᓕᓘᓋᓊᓕᒗᒭᓒᓜᓙᓕᓊᓢᒷᓊᓖᓎ"), GEBaseConstants.GetFieldTextName(StringShifter.ShiftChars("ᒭᓒᓜᓙᓕᓊᓢᒉᒷᓊᓖᓎ")), _userCredentials)
            col.DataType = GetType(String)
            col.AllowEditing = False
            col = Nothing

            col = flexField.Cols.Item(2)
            col.Name = StringShifter.ShiftChars("ᒷᓊᓖᓎ")
            col.Caption = CultureUtility.GetCultureLocal(StringShifter.ShiftChars("ᒰᓕᓘᓋᓊᓕᒗᒷᓊᓖᓎ"), GEBaseConstants.GetFieldTextName(StringShifter.ShiftChars("ᒷᓊᓖᓎ")), _userCredentials)
            col.DataType = GetType(String)
            col.AllowEditing = False
            col = Nothing

            col = flexField.Cols.Item(3)
            col.Name = StringShifter.ShiftChars("ᒽᓢᓙᓎ")
            col.Caption = CultureUtility.GetCultureLocal(StringShifter.ShiftChars("ᒰᓕᓘᓋᓊᓕᒗᒽᓢᓙᓎ"), GEBaseConstants.GetFieldTextName(StringShifter.ShiftChars("ᒽᓢᓙᓎ")), _userCredentials)
            col.DataType = GetType(String)
            col.AllowEditing = False
            col = Nothing

            col = flexField.Cols.Item(4)
            col.Name = StringShifter.ShiftChars("ᒭᓎᓜᓌᓛᓒᓙᓝᓒᓘᓗ")
            col.Caption = CultureUtility.GetCultureLocal(StringShifter.ShiftChars("ᒰᓕᓘᓋᓊᓕᒗᒭᓎᓜᓌᓛᓒᓙᓝᓒᓘᓗ"), GEBaseConstants.GetFieldTextName(StringShifter.ShiftChars("ᒭᓎᓜᓌᓛᓒᓙᓝᓒᓘᓗ")), _userCredentials)
            col.DataType = GetType(String)
            col.AllowEditing = False
            col = Nothing


            ' Fields that CanViewField rejects get no row, so they can never be chosen as result
            ' columns.
            For Each efmd In _genericFind.GetEntityMetaData().Fields
                If CanViewField(efmd) Then
                    'Note change Id  from column if condition.   It is  possible that user  will add the condition on id column.
                    If efmd.Name <> StringShifter.ShiftChars("ᒲᒭ") Then
                        Dim newRow As C1.Win.C1FlexGrid.Row
                        newRow = flexField.Rows.Add
                        newRow(StringShifter.ShiftChars("ᒭᓒᓜᓙᓕᓊᓢᒷᓊᓖᓎ")) = efmd.DisplayNameWithCulture(_zalleviaApplication.UserCredentials.CultureID, _zalleviaApplication.UserCredentials)
                        newRow(StringShifter.ShiftChars("ᒷᓊᓖᓎ")) = efmd.Name
                        newRow(StringShifter.ShiftChars("ᒽᓢᓙᓎ")) = GetDataType(efmd.SQLDataType)
                        newRow(StringShifter.ShiftChars("ᒭᓎᓜᓌᓛᓒᓙᓝᓒᓘᓗ")) = efmd.Description
                        ' A field is ticked at first when the metadata marks it ShowInFind or as a
                        ' name field.
                        If efmd.Name = StringShifter.ShiftChars("ᒲᒭ") OrElse efmd.ShowInFind OrElse efmd.IsNameField Then
                            newRow(StringShifter.ShiftChars("ᒬᓑᓎᓌᓔ")) = True
                        Else
                            newRow(StringShifter.ShiftChars("ᒬᓑᓎᓌᓔ")) = False
                        End If
                        newRow = Nothing
                    End If
                End If
            Next
            ' UseColSort sorts by column 0's own Descending flag, so the ticked fields rise to the
            ' top of the list.
            flexField.Sort(C1.Win.C1FlexGrid.SortFlags.UseColSort, 0)
            ' Every column is sized to its content plus 10 extra pixels.
            flexField.AutoSizeCols(0, flexField.Cols.Count - 1, 10)
        Catch
            ' Rethrowing here keeps the original exception, and the Finally still runs first.
            Throw
        Finally
            flexField.Redraw = True
        End Try
    End Sub


    Private Function GetDataType(ByVal sSQLDataType As String) As String
        ' Gives the text that the type column shows for an SQL data type, the same text
        ' LoadFieldList puts in the combos.
        Return GEBaseConstants.GetDataType(sSQLDataType)

    End Function

    Private Sub btnSelect_Click(ByVal sender As Object, _
        ByVal e As System.EventArgs) Handles btnSelect.Click

        ' Row 0 is the header, so only a data row can be selected. If none is, the user gets a
        ' message and the dialog result is not set.
        If (flexResults.Row > 0) And (flexResults.Row < flexResults.Rows.Count) Then
            ' Column 0 must hold a numeric id. If it does not, DialogResult None keeps the dialog
            ' open.
            If IsNumeric(flexResults.Item(flexResults.Row, 0)) Then
                _selectedId = CLng(flexResults.Item(flexResults.Row, 0))
                ' _displayText names a result column. Its value in the chosen row is returned
                ' alongside the id.
                If _displayText <> "" Then
                    _selectedValue = flexResults.Item(flexResults.Row, flexResults.Cols.Item(_displayText).Index).ToString
                End If
                Me.DialogResult = DialogResult.OK
            Else
                Me.DialogResult = DialogResult.None
            End If
        Else
            ZalleviaMessageBox.CultureMsgBox(StringShifter.ShiftChars("ᒪᓙᓝᓒᓏᓢᒰᓎᓗᓎᓛᓒᓌᒯᓒᓗᓍᒗᒯᓒᓗᓍᒬᓘᓗᓜᓝᓊᓗᓝᓜᒗᒯᒲᒷᒭᓈᒼᒮᒵᒮᒬᒽᓈᒶᒮᒼᒼᒪᒰᒮ"), FindConstants.FindSelectMessage(), _userCredentials, MsgBoxStyle.Information, FindConstants.GetZalleviaFindCaption(), StringShifter.ShiftChars("ᒪᓙᓝᓒᓏᓢᒰᓎᓗᓎᓛᓒᓌᒯᓒᓗᓍᒗᒯᓒᓗᓍᒬᓘᓗᓜᓝᓊᓗᓝᓜᒗᒪᒹᒽᒲᒯᓂᓈᒯᒲᒷᒭᓈᒬᒪᒹᒽᒲᒸᒷ"), Nothing)
        End If

    End Sub

    Private Sub btnCancel_Click(ByVal sender As Object, _
        ByVal e As System.EventArgs) Handles btnCancel.Click

        ' -1 and an empty string are the "nothing chosen" values that callers read after a cancel.
        _selectedId = -1
        _selectedValue = ""

    End Sub

    Private Sub flexResults_DoubleClick(ByVal sender As Object, _
        ByVal e As System.EventArgs) Handles flexResults.DoubleClick
        ' Select is enabled only after a search has listed its results, so a double-click before
        ' that does nothing.
        If btnSelect.Enabled Then

            ' The row and column bounds skip clicks on the header row and outside the cells.
            If (flexResults.MouseRow > 0) AndAlso (flexResults.MouseRow < flexResults.Rows.Count) Then
                If (flexResults.MouseCol >= 0) AndAlso (flexResults.MouseCol < flexResults.Cols.Count) Then
                    btnSelect_Click(sender, e)
                End If
            End If
        End If
    End Sub

#Region " Combo handlers "

    ''' <summary>
    ''' Choosing a field refreshes the operators of that condition row. The number passed picks the
    ''' row, 1 to 5.
    ''' </summary>
    Private Sub cboField1_RowSelected(ByVal sender As Object, _
        ByVal e As Infragistics.Win.UltraWinGrid.RowSelectedEventArgs) _
        Handles cboField1.RowSelected
        RefreshRowOperator(1)
    End Sub

    Private Sub cboField2_RowSelected(ByVal sender As Object, _
        ByVal e As Infragistics.Win.UltraWinGrid.RowSelectedEventArgs) _
        Handles cboField2.RowSelected
        RefreshRowOperator(2)
    End Sub

    Private Sub cboField3_RowSelected(ByVal sender As Object, _
        ByVal e As Infragistics.Win.UltraWinGrid.RowSelectedEventArgs) _
        Handles cboField3.RowSelected
        RefreshRowOperator(3)
    End Sub

    Private Sub cboField4_RowSelected(ByVal sender As Object, _
        ByVal e As Infragistics.Win.UltraWinGrid.RowSelectedEventArgs) _
        Handles cboField4.RowSelected
        RefreshRowOperator(4)
    End Sub

    ''' <summary>
    ''' This handler serves the fifth field combo, even though its name differs from the other four.
    ''' </summary>
    Private Sub StringLookup(ByVal sender As Object, _
        ByVal e As Infragistics.Win.UltraWinGrid.RowSelectedEventArgs) _
        Handles cboField5.RowSelected
        RefreshRowOperator(5)
    End Sub

    ''' <summary>
    ''' Choosing an operator reloads the value list of the same row.
    ''' </summary>
    Private Sub cboOperator1_RowSelected(ByVal sender As Object, _
        ByVal e As Infragistics.Win.UltraWinGrid.RowSelectedEventArgs) _
        Handles cboOperator1.RowSelected
        LoadValueList(1)
    End Sub

    Private Sub cboOperator2_RowSelected(ByVal sender As Object, _
        ByVal e As Infragistics.Win.UltraWinGrid.RowSelectedEventArgs) _
        Handles cboOperator2.RowSelected
        LoadValueList(2)
    End Sub

    Private Sub cboOperator3_RowSelected(ByVal sender As Object, _
        ByVal e As Infragistics.Win.UltraWinGrid.RowSelectedEventArgs) _
        Handles cboOperator3.RowSelected
        LoadValueList(3)
    End Sub

    Private Sub cboOperator4_RowSelected(ByVal sender As Object, _
        ByVal e As Infragistics.Win.UltraWinGrid.RowSelectedEventArgs) _
        Handles cboOperator4.RowSelected
        LoadValueList(4)
    End Sub

    Private Sub cboOperator5_RowSelected(ByVal sender As Object, _
        ByVal e As Infragistics.Win.UltraWinGrid.RowSelectedEventArgs) _
        Handles cboOperator5.RowSelected
        LoadValueList(5)
    End Sub

#End Region

#End Region

    ''' <summary>
    ''' In FindRecord mode the search runs here and a single match is picked at once. In the other
    ''' mode only the SQL is built and handed back in _filterText.
    ''' </summary>
    Protected Overridable Sub ExecuteSearch()
        Dim strSQL As String
        Dim dt As DataTable
        Dim col As C1.Win.C1FlexGrid.Column

        If _findMode = FindMode.FindRecord Then
            If ValidateFilters() Then
                Try
                    ' GetWhereSQL and GetJoinSQL rebuild their text from the combos each time they
                    ' are called. They ran once already inside ValidateFilters.
                    strSQL = _genericFind.GetFindSQL(GetWhereSQL(), GetJoinSQL(), flexField)
                    ' The cache is bypassed, so every search reads current data.
                    dt = _dataAction.GetDataTable(strSQL, IZalleviaDataAction.DSLCacheSetting.BypassCache)
                    ' A single match is selected and the dialog closes with OK, without showing
                    ' the results tab.
                    If dt.Rows.Count = 1 Then
                        _selectedId = CLng(dt.Rows(0)(StringShifter.ShiftChars("ᒲᒭ")))
                        If _displayText <> "" Then
                            _selectedValue = dt.Rows(0)(_displayText).ToString
                        End If
                        Me.DialogResult = DialogResult.OK
                    ElseIf dt.Rows.Count = 0 Then
                        ' With nothing found, the results tab is disabled. If it is the current
                        ' tab, the view moves back to the filter tab, and Select is switched off.
                        uTabFind.Tabs(StringShifter.ShiftChars("ᒻᓎᓜᓞᓕᓝ")).Enabled = False
                        If uTabFind.SelectedTab.Key = StringShifter.ShiftChars("ᒻᓎᓜᓞᓕᓝ") Then
                            uTabFind.SelectedTab = uTabFind.Tabs(StringShifter.ShiftChars("ᒯᓒᓕᓝᓎᓛ"))
                        End If
                        btnSelect.Enabled = False
                        ZalleviaMessageBox.CultureMsgBox(StringShifter.ShiftChars("ᒪᓙᓝᓒᓏᓢᒰᓎᓗᓎᓛᓒᓌᒯᓒᓗᓍᒗᒯᓒᓗᓍᒬᓘᓗᓜᓝᓊᓗᓝᓜᒗᒯᒲᒷᒭᓈᒷᒸᓈᒻᒮᒬᒸᒻᒭᒼᓈᒯᒸᒾᒷᒭ"), FindConstants.GetNoRecordsFoundMessage(), _userCredentials, MsgBoxStyle.Information, FindConstants.GetZalleviaFindCaption(), StringShifter.ShiftChars("ᒪᓙᓝᓒᓏᓢᒰᓎᓗᓎᓛᓒᓌᒯᓒᓗᓍᒗᒯᓒᓗᓍᒬᓘᓗᓜᓝᓊᓗᓝᓜᒗᒪᒹᒽᒲᒯᓂᓈᒯᒲᒷᒭᓈᒬᒪᒹᒽᒲᒸᒷ"), Nothing)
                    Else
                        uTabFind.Tabs(StringShifter.ShiftChars("ᒻᓎᓜᓞᓕᓝ")).Enabled = True
                        flexResults.DataSource = dt
                        ' Binding may leave no current data row. Select is enabled only when a
                        ' data row is current, matching the check in btnSelect_Click.
                        If (flexResults.Row > 0) And (flexResults.Row < flexResults.Rows.Count) Then
                            btnSelect.Enabled = True
                        End If
                        uTabFind.SelectedTab = uTabFind.Tabs(StringShifter.ShiftChars("ᒻᓎᓜᓞᓕᓝ"))
                        Me.ActiveControl = flexResults
                    End If
                    ' Each result column named after an entity field gets that field's display
                    ' name in the user's culture. Unnamed columns and columns with no matching
                    ' field keep their captions.
                    For Each col In flexResults.Cols
                        If Not String.IsNullOrEmpty(col.Name) AndAlso Not IsNothing(_genericFind.GetEntityMetaData().Fields(col.Name)) Then
                            col.Caption = _genericFind.GetEntityMetaData().Fields(col.Name).DisplayNameWithCulture(_userCredentials.CultureID, _userCredentials)
                        End If
                    Next
                    flexResults.Cols(0).Caption = CultureUtility.GetCultureLocal(flexResults.Cols(0).Caption, _userCredentials.CultureID, _userCredentials)
                Catch ex As Exception
                    ExceptionManager.Publish(ex)
                    ZalleviaMessageBox.CultureMsgBox(StringShifter.ShiftChars("ᒪᓙᓝᓒᓏᓢᒰᓎᓗᓎᓛᓒᓌᒯᓒᓗᓍᒗᒯᓒᓗᓍᒬᓘᓗᓜᓝᓊᓗᓝᓜᒗᒰᓎᓝᒯᓒᓗᓍᒻᓎᓜᓞᓕᓝᓜᒮᓛᓛᓘᓛᒶᓎᓜᓜᓊᓐᓎ"), FindConstants.GetFindResultsErrorMessage(), _userCredentials, MsgBoxStyle.Information, FindConstants.GetZalleviaFindCaption(), StringShifter.ShiftChars("ᒪᓙᓝᓒᓏᓢᒰᓎᓗᓎᓛᓒᓌᒯᓒᓗᓍᒗᒯᓒᓗᓍᒬᓘᓗᓜᓝᓊᓗᓝᓜᒗᒪᒹᒽᒲᒯᓂᓈᒯᒲᒷᒭᓈᒬᒪᒹᒽᒲᒸᒷ"), Nothing)
                End Try
            End If
        ElseIf ValidateFilters() Then
            ' Here the built SQL is returned as filter text and nothing is run against the
            ' database.
            _filterText = _genericFind.GetFindSQL(GetWhereSQL(), GetJoinSQL(), flexField)
            Me.DialogResult = DialogResult.OK
        End If
    End Sub

    Private Sub btnFind_Click(ByVal sender As Object, _
        ByVal e As System.EventArgs) Handles btnFind.Click
        ExecuteSearch()
    End Sub

    Private Function ValidateFilters() As Boolean
        Dim strMessage As String = ""
        Dim strAttribute As String
        ' AndAlso builds the join text only when the where text is empty. The where text includes
        ' _additionalFilter, so an additional filter alone already passes this check.
        If GetWhereSQL() = "" AndAlso GetJoinSQL() = "" Then
            strAttribute = _zalleviaApplication.GetEntityAttribute(_entityName, StringShifter.ShiftChars("ᒯᓒᓗᓍᒻᓎᓚᓞᓒᓛᓎᓜᒯᓒᓕᓝᓎᓛ"))
            ' A filter is required only when the entity's attribute, trimmed, equals a fixed
            ' value. Any other value, including an empty one, lets an unfiltered search run.
            If Trim(strAttribute) = StringShifter.ShiftChars("ᒚ") Then
                strMessage = FindConstants.GetFindRequiresFilterCaption()
            End If
        End If
        If strMessage = "" Then
            Return True
        End If
        ZalleviaMessageBox.CultureMsgBox(StringShifter.ShiftChars("ᒪᓙᓝᓒᓏᓢᒰᓎᓗᓎᓛᓒᓌᒯᓒᓗᓍᒗᒯᓒᓗᓍᒬᓘᓗᓜᓝᓊᓗᓝᓜᒗᒯᒲᒷᒭᓈᒻᒮᒺᒾᒲᒻᒮᒼᓈᒯᒲᒵᒽᒮᒻ"), strMessage, _userCredentials, MsgBoxStyle.Information, FindConstants.GetZalleviaFindCaption(), StringShifter.ShiftChars("ᒪᓙᓝᓒᓏᓢᒰᓎᓗᓎᓛᓒᓌᒯᓒᓗᓍᒗᒯᓒᓗᓍᒬᓘᓗᓜᓝᓊᓗᓝᓜᒗᒪᒹᒽᒲᒯᓂᓈᒯᒲᒷᒭᓈᒬᒪᒹᒽᒲᒸᒷ"), Nothing)
        Return False
    End Function

    ''' <summary>
    ''' Joins the join fragments of the five condition rows in row order. Rows that give an empty
    ''' fragment add nothing.
    ''' </summary>
    Protected Overridable Function GetJoinSQL() As String
        Dim strFilter As String
        Dim strSQL As String = ""
        strSQL = ParseSingleFilter(cboField1, cboOperator1, cboValue1, 1, SearchFilter.FilterTypeInfo.Join)
        strFilter = ParseSingleFilter(cboField2, cboOperator2, cboValue2, 2, SearchFilter.FilterTypeInfo.Join)
        If strFilter <> "" Then
            strSQL = strSQL & strFilter & Environment.NewLine
        End If
        strFilter = ParseSingleFilter(cboField3, cboOperator3, cboValue3, 3, SearchFilter.FilterTypeInfo.Join)
        If strFilter <> "" Then
            strSQL = strSQL & strFilter & Environment.NewLine
        End If
        strFilter = ParseSingleFilter(cboField4, cboOperator4, cboValue4, 4, SearchFilter.FilterTypeInfo.Join)
        If strFilter <> "" Then
            strSQL = strSQL & strFilter
        End If
        strFilter = ParseSingleFilter(cboField5, cboOperator5, cboValue5, 5, SearchFilter.FilterTypeInfo.Join)
        If strFilter <> "" Then
            strSQL = strSQL & strFilter
        End If
        Return strSQL
    End Function

    ''' <summary>
    ''' Joins the non-empty where conditions of rows 1 to 5 with a fixed separator. For example, if
    ''' only rows 1 and 3 have conditions, the result is condition 1, the separator, then condition
    ''' 3.
    ''' </summary>
    Protected Overridable Function GetWhereSQL() As String
        Dim strFilter As String
        Dim strSQL As String = ""
        strSQL = ParseSingleFilter(cboField1, cboOperator1, cboValue1, 1, SearchFilter.FilterTypeInfo.Where)
        strFilter = ParseSingleFilter(cboField2, cboOperator2, cboValue2, 2, SearchFilter.FilterTypeInfo.Where)
        If strFilter <> "" Then
            If strSQL = "" Then
                strSQL = strFilter
            Else
                strSQL = strSQL & StringShifter.ShiftChars("ᒉᒪᒷᒭᒉ") & strFilter
            End If
        End If
        strFilter = ParseSingleFilter(cboField3, cboOperator3, cboValue3, 3, SearchFilter.FilterTypeInfo.Where)
        If strFilter <> "" Then
            If strSQL = "" Then
                strSQL = strFilter
            Else
                strSQL = strSQL & StringShifter.ShiftChars("ᒉᒪᒷᒭᒉ") & strFilter
            End If
        End If
        strFilter = ParseSingleFilter(cboField4, cboOperator4, cboValue4, 4, SearchFilter.FilterTypeInfo.Where)
        If strFilter <> "" Then
            If strSQL = "" Then
                strSQL = strFilter
            Else
                strSQL = strSQL & StringShifter.ShiftChars("ᒉᒪᒷᒭᒉ") & strFilter
            End If
        End If
        strFilter = ParseSingleFilter(cboField5, cboOperator5, cboValue5, 5, SearchFilter.FilterTypeInfo.Where)
        If strFilter <> "" Then
            If strSQL = "" Then
                strSQL = strFilter
            Else
                strSQL = strSQL & StringShifter.ShiftChars("ᒉᒪᒷᒭᒉ") & strFilter
            End If
        End If
        ' The caller's additional filter is added last, between its own fixed prefix and suffix.
        ' When no row gives a condition, it stands alone without them.
        If Trim(_additionalFilter) <> "" Then
            If Trim(strSQL) = "" Then
                strSQL = _additionalFilter
            Else
                strSQL = strSQL & StringShifter.ShiftChars("ᒉᒪᒷᒭᒉᒑ") & _additionalFilter & StringShifter.ShiftChars("ᒒ")
            End If
        End If
        Return strSQL
    End Function

End Class
