' Builds and refreshes the five condition rows of the find dialog, where each row is a field
' combo, an operator combo and a value combo numbered 1 to 5. InitializeValueCombos binds every
' value combo to one shared one-row table, so each starts with a single blank choice and a
' dropdown sized to the tab page. RefreshRowOperator takes a row number and reads the selected
' field's type text to pick that row's operator source. The source is either a per-field list that
' LoadOperatorList rebuilds into _emptyTable, or one of the shared _operatorsTable, _booleanValues
' or _defaultValues tables. For nvarchar and unlisted types it then calls LoadValueList, which
' fills the value combo from field metadata, a parent table or a sampled query on the entity's
' base view. Each of these two passes ends by reapplying localized header captions to all five
' operator or value combos, not only the row it changed.
Imports Zallevia.Framework.BusinessLogic
Imports Zallevia.Framework.BusinessLogic.GenericEntity
Imports Zallevia.Framework.DataServices
Imports Zallevia.Framework.ExceptionManagement

#Region " FindDialog "
Partial Friend Class FindDialog
    Inherits System.Windows.Forms.Form

#Region "variables"
#End Region

    ''' <summary>
    ''' Gives all five value combos a starting data source before any field is chosen, so each has a
    ''' band and a "Value" column whose width and caption can be set.
    ''' </summary>
    Private Sub InitializeValueCombos()
        Dim col As DataColumn
        Dim tbl As New DataTable
        Dim row As DataRow
        ' The same name serves as the column name, the display and value member, and the fallback
        ' caption text, so the column lookups further down depend on it.
        Dim str_col As String = "Value"

        col = New DataColumn(str_col, GetType(System.String))
        tbl.Columns.Add(col)

        ' A single empty-string row gives each combo a blank entry to show until LoadValueList
        ' replaces its source.
        row = tbl.NewRow
        row(str_col) = ""
        tbl.Rows.Add(row)


        With cboValue1
            .DataSource = tbl
            .DisplayMember = str_col
            .ValueMember = str_col

            ' Sizes the dropdown to reach from the combo's left edge to 4 pixels short of the tab
            ' page's right edge, e.g. a page 500 wide with the combo at X = 120 gives 500 - 4 -
            ' 120 = 376.
            .DropDownWidth = CInt(Me.uTabPageField.Size.Width - 4) - (Me.cboValue1.Location).X
            With Me.cboValue1.DisplayLayout.Bands(0)
                ' Matches the lone column to the dropdown width so the list shows no empty area
                ' beside it.
                .Columns(str_col).Width = Me.cboValue1.DropDownWidth
            End With


            ' The nested With blocks only group the setup; each inner block names its combo
            ' explicitly, and all five combos are bound to the same tbl instance.
            With Me.cboValue2
                .DataSource = tbl
                .DisplayMember = str_col
                .ValueMember = str_col

                .DropDownWidth = CInt(Me.uTabPageField.Size.Width - 4) - (Me.cboValue2.Location).X
                With Me.cboValue2.DisplayLayout.Bands(0)
                    .Columns(str_col).Width = Me.cboValue2.DropDownWidth
                End With


                With Me.cboValue3
                    .DataSource = tbl
                    .DisplayMember = str_col
                    .ValueMember = str_col

                    .DropDownWidth = CInt(Me.uTabPageField.Size.Width - 4) - (Me.cboValue3.Location).X
                    With Me.cboValue3.DisplayLayout.Bands(0)
                        .Columns(str_col).Width = Me.cboValue3.DropDownWidth
                    End With

                    With Me.cboValue4
                        .DataSource = tbl
                        .DisplayMember = str_col
                        .ValueMember = str_col

                        .DropDownWidth = CInt(Me.uTabPageField.Size.Width - 4) - (Me.cboValue4.Location).X
                        With Me.cboValue4.DisplayLayout.Bands(0)
                            .Columns(str_col).Width = Me.cboValue4.DropDownWidth
                        End With

                        With Me.cboValue5
                            .DataSource = tbl
                            .DisplayMember = str_col
                            .ValueMember = str_col

                            .DropDownWidth = CInt(Me.uTabPageField.Size.Width - 4) - (Me.cboValue5.Location).X
                            With Me.cboValue5.DisplayLayout.Bands(0)
                                .Columns(str_col).Width = Me.cboValue5.DropDownWidth
                            End With


                            ' The count checks guard the Item(0) lookups in case a band has no
                            ' columns yet.
                            If Me.cboValue1.DisplayLayout.Bands(0).Columns.Count > 0 Then
                                Me.cboValue1.DisplayLayout.Bands(0).Columns.Item(0).Header.Caption = CultureUtility.GetCultureLocal("Global.Value", str_col, _userCredentials)
                            End If

                            If Me.cboValue2.DisplayLayout.Bands(0).Columns.Count > 0 Then
                                Me.cboValue2.DisplayLayout.Bands(0).Columns.Item(0).Header.Caption = CultureUtility.GetCultureLocal("Global.Value", str_col, _userCredentials)
                            End If

                            If Me.cboValue3.DisplayLayout.Bands(0).Columns.Count > 0 Then
                                Me.cboValue3.DisplayLayout.Bands(0).Columns.Item(0).Header.Caption = CultureUtility.GetCultureLocal("Global.Value", str_col, _userCredentials)
                            End If

                            If Me.cboValue4.DisplayLayout.Bands(0).Columns.Count > 0 Then
                                Me.cboValue4.DisplayLayout.Bands(0).Columns.Item(0).Header.Caption = CultureUtility.GetCultureLocal("Global.Value", str_col, _userCredentials)
                            End If

                            If Me.cboValue5.DisplayLayout.Bands(0).Columns.Count > 0 Then
                                Me.cboValue5.DisplayLayout.Bands(0).Columns.Item(0).Header.Caption = CultureUtility.GetCultureLocal("Global.Value", str_col, _userCredentials)
                            End If

                        End With
                    End With
                End With
            End With
        End With
    End Sub

    ''' <summary>
    ''' Sets a condition row's operator choices and value combo from the type of its selected field;
    ''' iCondition must be 1 to 5, because no other value assigns the three combo variables used
    ''' below.
    ''' </summary>
    Private Sub RefreshRowOperator(ByVal iCondition As Integer)
        Dim cboOperatorCombo As Infragistics.Win.UltraWinGrid.UltraCombo

        'get current field name from combo
        Dim cboFieldCombo As Infragistics.Win.UltraWinGrid.UltraCombo

        Dim cboValueCombo As Infragistics.Win.UltraWinGrid.UltraCombo
        Select Case iCondition
            Case 1
                cboOperatorCombo = cboOperator1
                cboFieldCombo = cboField1
                cboValueCombo = cboValue1
            Case 2
                cboOperatorCombo = cboOperator2
                cboFieldCombo = cboField2
                cboValueCombo = cboValue2
            Case 3
                cboOperatorCombo = cboOperator3
                cboFieldCombo = cboField3
                cboValueCombo = cboValue3
            Case 4
                cboOperatorCombo = cboOperator4
                cboFieldCombo = cboField4
                cboValueCombo = cboValue4
            Case 5
                cboOperatorCombo = cboOperator5
                cboFieldCombo = cboField5
                cboValueCombo = cboValue5
        End Select

        ' With no field selected, the operator and value combos are cleared and disabled, but the
        ' value combo's data source is left as it was.
        If cboFieldCombo.SelectedRow Is Nothing Then

            cboOperatorCombo.DataSource = Nothing
            cboOperatorCombo.Enabled = False
            cboValueCombo.Enabled = False
            cboValueCombo.Text = ""


        Else
            ' The "Type" cell holds localized type text, so each branch compares it against
            ' GetLocalizedString of the type name rather than the raw type name.
            Dim strFieldType As String = cboFieldCombo.SelectedRow.Cells.Item("Type").Text
            ' An empty type is handled like no selection, except that the value combo's data
            ' source and value are also cleared.
            If strFieldType = "" Then
                cboOperatorCombo.DataSource = Nothing
                cboOperatorCombo.Enabled = False
                cboValueCombo.Enabled = False
                cboValueCombo.DataSource = Nothing
                cboValueCombo.Text = ""
                cboValueCombo.Value = ""
            ElseIf strFieldType = GetLocalizedString("nvarchar") Then
                ' LoadOperatorList replaces _emptyTable with a new instance, so it has to run
                ' before the next line binds _emptyTable; binding first would attach the previous
                ' field's list.
                LoadOperatorList(cboFieldCombo.SelectedRow.Cells.Item("Name").Text)
                cboOperatorCombo.DataSource = _emptyTable

                cboOperatorCombo.Enabled = True
                cboValueCombo.Enabled = True
                'get selected operator & populate fields

                LoadValueList(iCondition)
            ElseIf strFieldType = GetLocalizedString("bit") Then
                'make boolean operators available only
                If cboOperatorCombo.DataSource Is _operatorsTable Then
                    'do nothing
                Else
                    'boolean operator
                    cboOperatorCombo.DataSource = _operatorsTable
                    ' The DataSource check means a repeated refresh of a bit field does not rebind
                    ' _operatorsTable, so the chosen operator is kept; in that case the enable and
                    ' clear steps below are skipped too.
                    cboOperatorCombo.Enabled = True
                    ' Bit fields take no value text, so the value combo is disabled and emptied
                    ' and LoadValueList is not called.
                    cboValueCombo.Enabled = False
                    cboValueCombo.DataSource = Nothing
                    cboValueCombo.Value = ""
                    cboValueCombo.Text = ""
                End If

            ElseIf strFieldType = GetLocalizedString("Full Text Index") Then
                ' Full-text fields get the _booleanValues table as their operator list.
                cboOperatorCombo.DataSource = _booleanValues

                cboOperatorCombo.Enabled = True
                'force the first row selection to avoid invalid operator issues
                cboOperatorCombo.Rows(0).Selected = True

                ' The value stays free text: the combo is enabled but given no list, and
                ' LoadValueList is not called.
                cboValueCombo.Enabled = True
                cboValueCombo.DataSource = Nothing
                cboValueCombo.Value = ""
                cboValueCombo.Text = ""
            Else
                ' Any type text not matched above falls back to the shared _defaultValues
                ' operators and then gets a value list.
                cboOperatorCombo.DataSource = _defaultValues

                cboOperatorCombo.Enabled = True
                cboValueCombo.Enabled = True
                'get selected operator & populate fields

                LoadValueList(iCondition)
            End If

        End If

        ' Captions are reset on all five operator combos because rebinding a data source can
        ' rebuild a band's columns and lose its header text.
        If Me.cboOperator1.DisplayLayout.Bands(0).Columns.Count > 0 Then
            Me.cboOperator1.DisplayLayout.Bands(0).Columns.Item(0).Header.Caption = CultureUtility.GetCultureLocal("Global.Operator", "Operator", _userCredentials)
        End If

        If Me.cboOperator2.DisplayLayout.Bands(0).Columns.Count > 0 Then
            Me.cboOperator2.DisplayLayout.Bands(0).Columns.Item(0).Header.Caption = CultureUtility.GetCultureLocal("Global.Operator", "Operator", _userCredentials)
        End If

        If Me.cboOperator3.DisplayLayout.Bands(0).Columns.Count > 0 Then
            Me.cboOperator3.DisplayLayout.Bands(0).Columns.Item(0).Header.Caption = CultureUtility.GetCultureLocal("Global.Operator", "Operator", _userCredentials)
        End If

        If Me.cboOperator4.DisplayLayout.Bands(0).Columns.Count > 0 Then
            Me.cboOperator4.DisplayLayout.Bands(0).Columns.Item(0).Header.Caption = CultureUtility.GetCultureLocal("Global.Operator", "Operator", _userCredentials)
        End If

        If Me.cboOperator5.DisplayLayout.Bands(0).Columns.Count > 0 Then
            Me.cboOperator5.DisplayLayout.Bands(0).Columns.Item(0).Header.Caption = CultureUtility.GetCultureLocal("Global.Operator", "Operator", _userCredentials)
        End If

    End Sub
    ''' <summary>
    ''' Rebuilds _emptyTable as a one-column operator list for the named field, and
    ''' RefreshRowOperator binds it to the nvarchar row.
    ''' </summary>
    Private Sub LoadOperatorList(ByVal strFieldName As String)
        _emptyTable = New DataTable
        Dim strOperatorColumnName As String = GEBaseConstants.GetOperatorName()
        Dim flags As AllowedSearchMethod

        ' System administrators get the full operator set no matter what the field's metadata
        ' allows.
        If Me._zalleviaApplication.UserCredentials.SysAdminUser Then
            flags = AllowedSearchMethod.All
        Else
            ' The field must exist in the current entity's metadata under strFieldName, which
            ' comes from the "Name" cell of the selected field row.
            flags = Me._zalleviaApplication.Entity(Me._entityName).EntityMetaData.Fields(strFieldName).AllowedSearchMethods
        End If
        _emptyTable.Columns.Add(New DataColumn(strOperatorColumnName, GetType(System.String)))


        ' The tests use equality, not bit checks, so a flags value other than exactly All,
        ' WildCard or Value leaves the table with its column but no rows.
        If flags = AllowedSearchMethod.All Then

            Dim row As DataRow = _emptyTable.NewRow
            row.Item(0) = GEBaseConstants.GetOperatorText("Begins With", _userCredentials)
            _emptyTable.Rows.Add(row)

            row = _emptyTable.NewRow
            row.Item(0) = GEBaseConstants.GetOperatorText("Exactly Matches", _userCredentials)
            _emptyTable.Rows.Add(row)


            row = _emptyTable.NewRow
            row.Item(0) = GEBaseConstants.GetOperatorText("Ends With", _userCredentials)
            _emptyTable.Rows.Add(row)

            row = _emptyTable.NewRow
            row.Item(0) = GEBaseConstants.GetOperatorText("Contains", _userCredentials)
            _emptyTable.Rows.Add(row)
        ElseIf flags = AllowedSearchMethod.WildCard Then
            Dim row As DataRow = _emptyTable.NewRow
            row.Item(0) = GEBaseConstants.GetOperatorText("Exactly Matches", _userCredentials)
            _emptyTable.Rows.Add(row)
        ElseIf flags = AllowedSearchMethod.Value Then
            Dim row As DataRow = _emptyTable.NewRow
            row.Item(0) = GEBaseConstants.GetOperatorText("Begins With", _userCredentials)
            _emptyTable.Rows.Add(row)
            row = _emptyTable.NewRow
            row.Item(0) = GEBaseConstants.GetOperatorText("Exactly Matches", _userCredentials)
            _emptyTable.Rows.Add(row)
        End If

    End Sub
    ''' <summary>
    ''' Fills one row's value combo with suggested values for its selected field, or disables it
    ''' when no operator is selected.
    ''' </summary>
    Private Sub LoadValueList(ByVal iCondition As Integer)
        Dim strValueComboSQL As String
        Dim tblValues As DataTable
        Dim tblFields2 As DataTable
        Dim cboField As Infragistics.Win.UltraWinGrid.UltraCombo
        Dim cboOperator As Infragistics.Win.UltraWinGrid.UltraCombo
        Dim cboValue As Infragistics.Win.UltraWinGrid.UltraCombo

        Select Case iCondition
            Case 1
                cboField = cboField1
                cboOperator = cboOperator1
                cboValue = cboValue1
            Case 2
                cboField = cboField2
                cboOperator = cboOperator2
                cboValue = cboValue2
            Case 3
                cboField = cboField3
                cboOperator = cboOperator3
                cboValue = cboValue3
            Case 4
                cboField = cboField4
                cboOperator = cboOperator4
                cboValue = cboValue4
            Case 5
                cboField = cboField5
                cboOperator = cboOperator5
                cboValue = cboValue5
        End Select
        ' With no operator chosen, there is nothing to pair a value with, so the value combo is
        ' cleared and disabled.
        If cboOperator.SelectedRow Is Nothing Then
            cboValue.DataSource = Nothing
            cboValue.Enabled = False
            cboValue.Text = ""
        ElseIf cboOperator.DataSource IsNot _operatorsTable AndAlso cboOperator.DataSource IsNot _booleanValues Then
            cboValue.Enabled = True
            cboValue.Text = ""
            cboValue.Value = ""

            ' The field combo's Value is the field name used as the metadata key. A name not found
            ' leaves the combo enabled and blank, with its data source unchanged.
            Dim efm As EntityFieldMetaData = Me._genericFind.GetEntityMetaData().Fields.Item(CType(cboField.Value, String))
            If efm IsNot Nothing Then
                Dim strDataType As String = efm.SQLDataType.ToUpper

                Dim blnFieldFitsStandardControlTypes As Boolean = True
                ' Wide types such as NTEXT or NVARCHAR(MAX) match here and get no list. The check
                ' uses the original field's SQL type, read before any join is followed below.
                If strDataType.Contains("TEXT") OrElse strDataType.Contains("MAX") Then
                    blnFieldFitsStandardControlTypes = False
                End If

                ' A virtual "Joined" field not stored in the table is swapped for the metadata of
                ' the field it points to, so its GUI type and value source come from the joined
                ' entity.
                If Not efm.InTable AndAlso String.Compare(efm.VirtualFieldType, "Joined", True) = 0 AndAlso Len(efm.JoinedField) > 0 Then
                    efm = Me._zalleviaApplication.Entity(efm.JoinedEntity).EntityMetaData.Fields.Item(efm.JoinedField)
                End If
                ' No list is built when the joined field is missing, or when the field has no
                ' single-select GUI type and is not a LongDateTime.
                If efm Is Nothing Then
                    blnFieldFitsStandardControlTypes = False
                ElseIf efm.GUITypeSingleSelect = FieldGUITypeSingleSelect.None AndAlso _
                     efm.Type <> FieldGenericDataType.LongDateTime Then
                    blnFieldFitsStandardControlTypes = False
                End If
                ' When no list is built, the value combo keeps its previous data source even
                ' though its text was cleared above.
                If blnFieldFitsStandardControlTypes Then

                    ' ComboBox fields take their list from metadata; every other type that passed
                    ' the checks, such as LongDateTime, goes to the suggested-values path.
                    If efm.GUITypeSingleSelect = FieldGUITypeSingleSelect.ComboBox Then

                        If efm.ValueListType = FieldValueListType.FieldValues Then
                            tblValues = New DataTable
                            tblValues.Columns.Add("Value", GetType(System.String))
                            ' Each metadata field value becomes one row, in the order FieldValues
                            ' returns them.
                            For Each FVMD As EntityFieldValueMetaData In efm.FieldValues
                                Dim row As DataRow = tblValues.Rows.Add()
                                row.Item("Value") = FVMD.Value
                            Next FVMD
                        Else
                            ' The lookup uses the resolved field's entity and name, so for a
                            ' joined field the parent data comes from the joined entity.
                            tblFields2 = Me.GetParentTableDataSource(efm.Entity.Name, efm.Name)
                            tblValues = New DataTable

                            tblValues.Columns.Add("Value", GetType(System.String))
                            If tblFields2 IsNot Nothing Then
                                ' Only the first column of each parent row is copied, and a
                                ' Nothing result yields an empty list rather than an error.
                                For Each f As DataRow In tblFields2.Rows
                                    Dim row As DataRow
                                    row = tblValues.Rows.Add()
                                    row.Item("Value") = f.Item(0)
                                Next
                            End If
                        End If
                    Else
                        'suggest values sampled from the entity's base view when enabled globally or for the entity
                        Dim blnSuggestValues As Boolean = False
                        ' Both setting comparisons ignore case. "On" enables suggestions for every
                        ' entity, "Per Entity" defers to the entity's own
                        ' "FindSuggestedValueLists" attribute, and any other value disables them.
                        Dim strGlobalSetting As String = Me._zalleviaApplication.GetEntityAttribute("Entities", "GlobalFindSuggestedValuesLists")
                        If String.Compare(strGlobalSetting, "On", True) = 0 Then
                            blnSuggestValues = True
                        ElseIf String.Compare(strGlobalSetting, "Per Entity", True) = 0 Then
                            Dim strEntitySetting As String = Me._zalleviaApplication.GetEntityAttribute(_entityName, "FindSuggestedValueLists")
                            If String.Compare(strEntitySetting, "On", True) = 0 Then
                                blnSuggestValues = True
                            End If
                        End If
                        If blnSuggestValues Then


                            Dim strDatabaseName As String = Me._zalleviaApplication.GetEntityBaseDatabase(_entityName)
                            Dim strViewName As String = Me._zalleviaApplication.GetEntityBaseView(_entityName)
                            ' Samples up to 100 distinct values of the field from the entity's
                            ' base view and sorts them. The alias "Value" gives the column name
                            ' the width step below relies on, and the field name is the combo's
                            ' original name, not the joined one.
                            strValueComboSQL = "SELECT Value FROM (SELECT DISTINCT TOP 100 " & CType(cboField.Value, String) & " As Value FROM " & strDatabaseName & ".dbo." & strViewName & ") PickList ORDER BY Value"
                            Try
                                tblValues = _dataAction.GetDataTable(strValueComboSQL, 2, IZalleviaDataAction.DSLCacheSetting.UseCache)
                            Catch ex As Exception
                                ' A failed query is published and replaced by an empty list, so
                                ' the value combo stays usable for typed input.
                                ExceptionManager.Publish(ex)
                                tblValues = New DataTable
                                tblValues.Columns.Add("Value", GetType(System.String))
                            End Try
                        Else
                            tblValues = New DataTable
                            tblValues.Columns.Add("Value", GetType(System.String))
                        End If
                    End If

                    ' Each branch that reaches this point has built a table with a column named
                    ' "Value", which the next step looks up by name.
                    cboValue.DataSource = tblValues


                    With cboValue.DisplayLayout.Bands(0)
                        .Columns("Value").Width = cboValue.DropDownWidth
                    End With
                End If
            End If
        End If

        ' Captions are reapplied on all five value combos, since rebinding this row's data source
        ' can reset its header text.
        If Me.cboValue1.DisplayLayout.Bands(0).Columns.Count > 0 Then
            Me.cboValue1.DisplayLayout.Bands(0).Columns.Item(0).Header.Caption = CultureUtility.GetCultureLocal("Global.Value", "Value", _userCredentials)
        End If

        If Me.cboValue2.DisplayLayout.Bands(0).Columns.Count > 0 Then
            Me.cboValue2.DisplayLayout.Bands(0).Columns.Item(0).Header.Caption = CultureUtility.GetCultureLocal("Global.Value", "Value", _userCredentials)
        End If

        If Me.cboValue3.DisplayLayout.Bands(0).Columns.Count > 0 Then
            Me.cboValue3.DisplayLayout.Bands(0).Columns.Item(0).Header.Caption = CultureUtility.GetCultureLocal("Global.Value", "Value", _userCredentials)
        End If

        If Me.cboValue4.DisplayLayout.Bands(0).Columns.Count > 0 Then
            Me.cboValue4.DisplayLayout.Bands(0).Columns.Item(0).Header.Caption = CultureUtility.GetCultureLocal("Global.Value", "Value", _userCredentials)
        End If

        If Me.cboValue5.DisplayLayout.Bands(0).Columns.Count > 0 Then
            Me.cboValue5.DisplayLayout.Bands(0).Columns.Item(0).Header.Caption = CultureUtility.GetCultureLocal("Global.Value", "Value", _userCredentials)
        End If

    End Sub

End Class
#End Region
