' Fills the find dialog's field and operator drop-downs when the form loads. LoadFieldList merges
' the entity metadata's fields and full-text index filters into one five-column DataTable and
' binds it to the five field combos. Each combo hides the id and type columns and shows the
' localized name, data type and description. LoadOperatorLists builds single-column tables of
' localized operator texts into form-level fields. Both handlers are attached to the Load event,
' and both read _userCredentials.
Imports Zallevia.Framework.BusinessLogic
Imports Zallevia.Framework.BusinessLogic.GenericEntity
Imports Zallevia.Framework.DataServices
Imports Infragistics.Win.UltraWinGrid
Imports Infragistics.Win.UltraWinTabControl

Partial Friend Class FindDialog
	Inherits Form

	''' <summary>
	''' Builds one table and binds it to all five field combos, so every combo offers the same rows.
	''' It runs once, when the dialog loads.
	''' </summary>
	Private Sub LoadFieldList() Handles Me.Load

		' fill the field combos
		Dim dc As DataColumn
		Dim dr As DataRow
		Dim descCol As String
		Dim nameCol As String
		Dim typeCol As String
		Dim idCol As String
		Dim dataTypeCol As String
		' Every field combo binds this same instance, so the rows are built and stored once.
		Dim dt As New DataTable
		' idCol is used exactly as returned by StringShifter.ShiftChars, while the other four
		' names are also passed through GEBaseConstants.GetFieldTextName.
		idCol = StringShifter.ShiftChars("ᒼᓎᓚᓞᓎᓗᓌᓎ")
		nameCol = GEBaseConstants.GetFieldTextName(StringShifter.ShiftChars("ᒭᓒᓜᓙᓕᓊᓢᒉᒷᓊᓖᓎ"))
		typeCol = GEBaseConstants.GetFieldTextName(StringShifter.ShiftChars("ᒷᓊᓖᓎ"))
		dataTypeCol = GEBaseConstants.GetFieldTextName(StringShifter.ShiftChars("ᒽᓢᓙᓎ"))
		descCol = GEBaseConstants.GetFieldTextName(StringShifter.ShiftChars("ᒭᓎᓜᓌᓛᓒᓙᓝᓒᓘᓗ"))
		Dim i As Integer
		Dim j As Integer
		Dim fieldMeta As EntityFieldMetaData
		Dim filter As EntityFullTextIndexFilterMetaData

		' create columns for combo data table
		dc = New DataColumn(idCol, GetType(Long))
		dt.Columns.Add(dc)

		dc = New DataColumn(nameCol, GetType(String))
		dt.Columns.Add(dc)

		dc = New DataColumn(typeCol, GetType(String))
		dt.Columns.Add(dc)

		dc = New DataColumn(dataTypeCol, GetType(String))
		dt.Columns.Add(dc)

		dc = New DataColumn(descCol, GetType(String))
		dt.Columns.Add(dc)

		'blank data row
		dr = dt.NewRow
		dr(idCol) = -1
		dr(nameCol) = StringShifter.ShiftChars("")
		dr(typeCol) = StringShifter.ShiftChars("")
		dr(dataTypeCol) = StringShifter.ShiftChars("")
		dr(descCol) = StringShifter.ShiftChars("")
		dt.Rows.Add(dr)

		'Entity fields
		j = 1
		' A field is listed if it allows some search method, or for any field if the user is a
		' system administrator. It must also pass the data-type and CanViewField checks below.
		For Each fieldMeta In _genericFind.GetEntityMetaData().Fields
			If fieldMeta.AllowedSearchMethods <> AllowedSearchMethod.None OrElse _zalleviaApplication.UserCredentials.SysAdminUser Then
				' Fields whose SQLDataType equals either of the two shifted strings are left out,
				' even for administrators.
				If Not Equality.Equals(fieldMeta.SQLDataType, StringShifter.ShiftChars("ᓗᓝᓎᓡᓝ"), True, True, False) AndAlso Not Equality.Equals(fieldMeta.SQLDataType, StringShifter.ShiftChars("ᓝᓎᓡᓝ"), True, True, False) AndAlso Me.CanViewField(fieldMeta) Then
					dr = dt.NewRow
					' Sequence becomes the hidden id, which is the column the combos later sort
					' on.
					dr(idCol) = fieldMeta.Sequence
					dr(nameCol) = Trim(fieldMeta.DisplayNameWithCulture(_zalleviaApplication.UserCredentials.CultureID, _zalleviaApplication.UserCredentials))
					dr(typeCol) = fieldMeta.Name
					dr(dataTypeCol) = GEBaseConstants.GetDataType(fieldMeta.SQLDataType)
					dr(descCol) = fieldMeta.Description
					' Placement by position: the field whose name matches the shifted string goes
					' to index 1, directly after the blank row. Name fields go to indexes 2, 3 and
					' so on, counted by j. All other fields are appended. Example: two name fields
					' give j = 3, so they land at 2 and 3. InsertAt at 1 also pushes rows already
					' at 1 and beyond down by one. DataRowCollection.InsertAt appends when the
					' position is past the end.
					If String.Compare(fieldMeta.Name, StringShifter.ShiftChars("ᒲᒭ"), True) = 0 Then
						dt.Rows.InsertAt(dr, 1)
					ElseIf fieldMeta.IsNameField Then
						j = j + 1
						dt.Rows.InsertAt(dr, j)
					Else
						dt.Rows.Add(dr)
					End If
				End If
			End If
		Next
		' i continues from the last name-field slot, so the filters are inserted right after the
		' name fields.
		i = j
		' Full-text filters are added for every entry, with no search-method, admin or view check.
		For Each filter In _genericFind.GetEntityMetaData().FullTextIndexFilters
			dr = dt.NewRow
			dr(idCol) = filter.Sequence
			dr(nameCol) = Trim(filter.DisplayNameWithCulture(_zalleviaApplication.UserCredentials.CultureID, _zalleviaApplication.UserCredentials))
			' For filter rows, typeCol (the combo's ValueMember) holds DisplayName, while field
			' rows hold fieldMeta.Name.
			dr(typeCol) = filter.DisplayName
			' Every filter row gets the same data type, derived from one fixed string through
			' GetDataType.
			dr(dataTypeCol) = GEBaseConstants.GetDataType(StringShifter.ShiftChars("ᒯᓞᓕᓕᒉᒽᓎᓡᓝᒉᒲᓗᓍᓎᓡ"))
			dr(descCol) = Trim(filter.DescriptionWithCulture(_zalleviaApplication.UserCredentials.CultureID, _zalleviaApplication.UserCredentials))

			i = i + 1
			' Example: with j = 3 and two filters, the filters go to 4 and 5, leaving i = 5.
			dt.Rows.InsertAt(dr, i)
		Next

		'blank data row
		dr = dt.NewRow
		dr(idCol) = -1
		dr(nameCol) = StringShifter.ShiftChars("")
		dr(typeCol) = StringShifter.ShiftChars("")
		dr(dataTypeCol) = StringShifter.ShiftChars("")
		dr(descCol) = StringShifter.ShiftChars("")
		dt.Rows.InsertAt(dr, i + 1)

		'fill
		cboField1.DataSource = dt
		cboField1.DisplayMember = nameCol
		cboField1.ValueMember = typeCol
		' The drop-down spans from the combo's left edge to 4 pixels short of the tab page edge.
		' Example: tab width 600 and X 100 give 496.
		cboField1.DropDownWidth = uTabPageField.Size.Width - 4 - cboField1.Location.X
		With cboField1.DisplayLayout.Bands(0)
			.Columns(idCol).Hidden = True
			.Columns(typeCol).Hidden = True
			' The visible columns split the width 41/18/41 percent. For 496 that is CInt(203.36) =
			' 203, CInt(89.28) = 89 and 203, which keeps the total within the drop-down.
			.Columns(nameCol).Width = CInt(cboField1.DropDownWidth * 0.41)
			.Columns(dataTypeCol).Width = CInt(cboField1.DropDownWidth * 0.18)
			.Columns(descCol).Width = CInt(cboField1.DropDownWidth * 0.41)
			' Adds idCol as a sort column with False as the descending flag, so the displayed
			' order follows the id values rather than the insertion order built above.
			.SortedColumns.Add(.Columns(idCol), False)
		End With

		' The other combos repeat the same layout because column visibility, widths and sorting
		' belong to each combo's own DisplayLayout, not to the shared table.
		cboField2.DataSource = dt
		cboField2.DisplayMember = nameCol
		cboField2.ValueMember = typeCol
		cboField2.DropDownWidth = uTabPageField.Size.Width - 4 - cboField2.Location.X
		With cboField2.DisplayLayout.Bands(0)
			.Columns(idCol).Hidden = True
			.Columns(typeCol).Hidden = True
			.Columns(nameCol).Width = CInt(cboField2.DropDownWidth * 0.41)
			.Columns(dataTypeCol).Width = CInt(cboField2.DropDownWidth * 0.18)
			.Columns(descCol).Width = CInt(cboField2.DropDownWidth * 0.41)
			.SortedColumns.Add(.Columns(idCol), False)
		End With

		cboField3.DataSource = dt
		cboField3.DisplayMember = nameCol
		cboField3.ValueMember = typeCol
		cboField3.DropDownWidth = uTabPageField.Size.Width - 4 - cboField3.Location.X
		With cboField3.DisplayLayout.Bands(0)
			.Columns(idCol).Hidden = True
			.Columns(typeCol).Hidden = True
			.Columns(nameCol).Width = CInt(cboField3.DropDownWidth * 0.41)
			.Columns(dataTypeCol).Width = CInt(cboField3.DropDownWidth * 0.18)
			.Columns(descCol).Width = CInt(cboField3.DropDownWidth * 0.41)
			.SortedColumns.Add(.Columns(idCol), False)
		End With

		cboField4.DataSource = dt
		cboField4.DisplayMember = nameCol
		cboField4.ValueMember = typeCol
		cboField4.DropDownWidth = uTabPageField.Size.Width - 4 - cboField4.Location.X
		With cboField4.DisplayLayout.Bands(0)
			.Columns(idCol).Hidden = True
			.Columns(typeCol).Hidden = True
			.Columns(nameCol).Width = CInt(cboField4.DropDownWidth * 0.41)
			.Columns(dataTypeCol).Width = CInt(cboField4.DropDownWidth * 0.18)
			.Columns(descCol).Width = CInt(cboField4.DropDownWidth * 0.41)
			.SortedColumns.Add(.Columns(idCol), False)
		End With

		cboField5.DataSource = dt
		cboField5.DisplayMember = nameCol
		cboField5.ValueMember = typeCol
		cboField5.DropDownWidth = uTabPageField.Size.Width - 4 - cboField5.Location.X
		With cboField5.DisplayLayout.Bands(0)
			.Columns(idCol).Hidden = True
			.Columns(typeCol).Hidden = True
			.Columns(nameCol).Width = CInt(cboField5.DropDownWidth * 0.41)
			.Columns(dataTypeCol).Width = CInt(cboField5.DropDownWidth * 0.18)
			.Columns(descCol).Width = CInt(cboField5.DropDownWidth * 0.41)
			.SortedColumns.Add(.Columns(idCol), False)
		End With

		'captions
		cboField1.DisplayLayout.Bands(0).Columns(0).Header.Caption = CultureUtility.GetCultureLocal(StringShifter.ShiftChars("ᒰᓕᓘᓋᓊᓕᒗᒲᒭ"), StringShifter.ShiftChars("ᒲᒭ"), _userCredentials)
		cboField1.DisplayLayout.Bands(0).Columns(1).Header.Caption = CultureUtility.GetCultureLocal(StringShifter.ShiftChars("ᒰᓕᓘᓋᓊᓕᒗᒭᓒᓜᓙᓕᓊᓢᒷᓊᓖᓎ"), StringShifter.ShiftChars("ᒭᓒᓜᓙᓕᓊᓢᒉᒷᓊᓖᓎ"), _userCredentials)
		cboField1.DisplayLayout.Bands(0).Columns(2).Header.Caption = CultureUtility.GetCultureLocal(StringShifter.ShiftChars("ᒰᓕᓘᓋᓊᓕᒗᒷᓊᓖᓎ"), StringShifter.ShiftChars("ᒷᓊᓖᓎ"), _userCredentials)
		cboField1.DisplayLayout.Bands(0).Columns(3).Header.Caption = CultureUtility.GetCultureLocal(StringShifter.ShiftChars("ᒰᓕᓘᓋᓊᓕᒗᒽᓢᓙᓎ"), StringShifter.ShiftChars("ᒽᓢᓙᓎ"), _userCredentials)
		cboField1.DisplayLayout.Bands(0).Columns(4).Header.Caption = CultureUtility.GetCultureLocal(StringShifter.ShiftChars("ᒰᓕᓘᓋᓊᓕᒗᒭᓎᓜᓌᓛᓒᓙᓝᓒᓘᓗ"), StringShifter.ShiftChars("ᒭᓎᓜᓌᓛᓒᓙᓝᓒᓘᓗ"), _userCredentials)

		' Like the layout settings, captions must be set per combo, since each combo's band holds
		' its own headers.
		cboField2.DisplayLayout.Bands(0).Columns(0).Header.Caption = CultureUtility.GetCultureLocal(StringShifter.ShiftChars("ᒰᓕᓘᓋᓊᓕᒗᒲᒭ"), StringShifter.ShiftChars("ᒲᒭ"), _userCredentials)
		cboField2.DisplayLayout.Bands(0).Columns(1).Header.Caption = CultureUtility.GetCultureLocal(StringShifter.ShiftChars("ᒰᓕᓘᓋᓊᓕᒗᒭᓒᓜᓙᓕᓊᓢᒷᓊᓖᓎ"), StringShifter.ShiftChars("ᒭᓒᓜᓙᓕᓊᓢᒉᒷᓊᓖᓎ"), _userCredentials)
		cboField2.DisplayLayout.Bands(0).Columns(2).Header.Caption = CultureUtility.GetCultureLocal(StringShifter.ShiftChars("ᒰᓕᓘᓋᓊᓕᒗᒷᓊᓖᓎ"), StringShifter.ShiftChars("ᒷᓊᓖᓎ"), _userCredentials)
		cboField2.DisplayLayout.Bands(0).Columns(3).Header.Caption = CultureUtility.GetCultureLocal(StringShifter.ShiftChars("ᒰᓕᓘᓋᓊᓕᒗᒽᓢᓙᓎ"), StringShifter.ShiftChars("ᒽᓢᓙᓎ"), _userCredentials)
		cboField2.DisplayLayout.Bands(0).Columns(4).Header.Caption = CultureUtility.GetCultureLocal(StringShifter.ShiftChars("ᒰᓕᓘᓋᓊᓕᒗᒭᓎᓜᓌᓛᓒᓙᓝᓒᓘᓗ"), StringShifter.ShiftChars("ᒭᓎᓜᓌᓛᓒᓙᓝᓒᓘᓗ"), _userCredentials)

		cboField3.DisplayLayout.Bands(0).Columns(0).Header.Caption = CultureUtility.GetCultureLocal(StringShifter.ShiftChars("ᒰᓕᓘᓋᓊᓕᒗᒲᒭ"), StringShifter.ShiftChars("ᒲᒭ"), _userCredentials)
		cboField3.DisplayLayout.Bands(0).Columns(1).Header.Caption = CultureUtility.GetCultureLocal(StringShifter.ShiftChars("ᒰᓕᓘᓋᓊᓕᒗᒭᓒᓜᓙᓕᓊᓢᒷᓊᓖᓎ"), StringShifter.ShiftChars("ᒭᓒᓜᓙᓕᓊᓢᒉᒷᓊᓖᓎ"), _userCredentials)
		cboField3.DisplayLayout.Bands(0).Columns(2).Header.Caption = CultureUtility.GetCultureLocal(StringShifter.ShiftChars("ᒰᓕᓘᓋᓊᓕᒗᒷᓊᓖᓎ"), StringShifter.ShiftChars("ᒷᓊᓖᓎ"), _userCredentials)
		cboField3.DisplayLayout.Bands(0).Columns(3).Header.Caption = CultureUtility.GetCultureLocal(StringShifter.ShiftChars("ᒰᓕᓘᓋᓊᓕᒗᒽᓢᓙᓎ"), StringShifter.ShiftChars("ᒽᓢᓙᓎ"), _userCredentials)
		cboField3.DisplayLayout.Bands(0).Columns(4).Header.Caption = CultureUtility.GetCultureLocal(StringShifter.ShiftChars("ᒰᓕᓘᓋᓊᓕᒗᒭᓎᓜᓌᓛᓒᓙᓝᓒᓘᓗ"), StringShifter.ShiftChars("ᒭᓎᓜᓌᓛᓒᓙᓝᓒᓘᓗ"), _userCredentials)

		cboField4.DisplayLayout.Bands(0).Columns(0).Header.Caption = CultureUtility.GetCultureLocal(StringShifter.ShiftChars("ᒰᓕᓘᓋᓊᓕᒗᒲᒭ"), StringShifter.ShiftChars("ᒲᒭ"), _userCredentials)
		cboField4.DisplayLayout.Bands(0).Columns(1).Header.Caption = CultureUtility.GetCultureLocal(StringShifter.ShiftChars("ᒰᓕᓘᓋᓊᓕᒗᒭᓒᓜᓙᓕᓊᓢᒷᓊᓖᓎ"), StringShifter.ShiftChars("ᒭᓒᓜᓙᓕᓊᓢᒉᒷᓊᓖᓎ"), _userCredentials)
		cboField4.DisplayLayout.Bands(0).Columns(2).Header.Caption = CultureUtility.GetCultureLocal(StringShifter.ShiftChars("ᒰᓕᓘᓋᓊᓕᒗᒷᓊᓖᓎ"), StringShifter.ShiftChars("ᒷᓊᓖᓎ"), _userCredentials)
		cboField4.DisplayLayout.Bands(0).Columns(3).Header.Caption = CultureUtility.GetCultureLocal(StringShifter.ShiftChars("ᒰᓕᓘᓋᓊᓕᒗᒽᓢᓙᓎ"), StringShifter.ShiftChars("ᒽᓢᓙᓎ"), _userCredentials)
		cboField4.DisplayLayout.Bands(0).Columns(4).Header.Caption = CultureUtility.GetCultureLocal(StringShifter.ShiftChars("ᒰᓕᓘᓋᓊᓕᒗᒭᓎᓜᓌᓛᓒᓙᓝᓒᓘᓗ"), StringShifter.ShiftChars("ᒭᓎᓜᓌᓛᓒᓙᓝᓒᓘᓗ"), _userCredentials)

		cboField5.DisplayLayout.Bands(0).Columns(0).Header.Caption = CultureUtility.GetCultureLocal(StringShifter.ShiftChars("ᒰᓕᓘᓋᓊᓕᒗᒲᒭ"), StringShifter.ShiftChars("ᒲᒭ"), _userCredentials)
		cboField5.DisplayLayout.Bands(0).Columns(1).Header.Caption = CultureUtility.GetCultureLocal(StringShifter.ShiftChars("ᒰᓕᓘᓋᓊᓕᒗᒭᓒᓜᓙᓕᓊᓢᒷᓊᓖᓎ"), StringShifter.ShiftChars("ᒭᓒᓜᓙᓕᓊᓢᒉᒷᓊᓖᓎ"), _userCredentials)
		cboField5.DisplayLayout.Bands(0).Columns(2).Header.Caption = CultureUtility.GetCultureLocal(StringShifter.ShiftChars("ᒰᓕᓘᓋᓊᓕᒗᒷᓊᓖᓎ"), StringShifter.ShiftChars("ᒷᓊᓖᓎ"), _userCredentials)
		cboField5.DisplayLayout.Bands(0).Columns(3).Header.Caption = CultureUtility.GetCultureLocal(StringShifter.ShiftChars("ᒰᓕᓘᓋᓊᓕᒗᒽᓢᓙᓎ"), StringShifter.ShiftChars("ᒽᓢᓙᓎ"), _userCredentials)
		cboField5.DisplayLayout.Bands(0).Columns(4).Header.Caption = CultureUtility.GetCultureLocal(StringShifter.ShiftChars("ᒰᓕᓘᓋᓊᓕᒗᒭᓎᓜᓌᓛᓒᓙᓝᓒᓘᓗ"), StringShifter.ShiftChars("ᒭᓎᓜᓌᓛᓒᓙᓝᓒᓘᓗ"), _userCredentials)

	End Sub

	''' <summary>
	''' Builds the operator tables as form-level fields rather than binding them here:
	''' _operatorsTable with two texts, _defaultValues with six and _booleanValues with two. Every
	''' text comes from GEBaseConstants.GetOperatorText with the user's credentials.
	''' </summary>
	Private Sub LoadOperatorLists() Handles Me.Load

		Dim dc As DataColumn
		Dim dr As DataRow
		Dim operatorColumnName As String

		'Creating Operator data sources

		'operator
		operatorColumnName = GEBaseConstants.GetOperatorName()
		_emptyTable = New DataTable
		_operatorsTable = New DataTable

		' A fresh DataColumn is created for each table, because a DataColumn can belong to only
		' one DataTable at a time.
		dc = New DataColumn(operatorColumnName, GetType(String))
		With _operatorsTable
			.Columns.Add(dc)

			dr = .NewRow
			' Rows are read back by position, and Rows.Add keeps them in the order written here.
			dr(0) = GEBaseConstants.GetOperatorText(StringShifter.ShiftChars("ᒲᓜᒉᒽᓛᓞᓎ"), _userCredentials)
			.Rows.Add(dr)
			dr = .NewRow
			dr(0) = GEBaseConstants.GetOperatorText(StringShifter.ShiftChars("ᒲᓜᒉᒯᓊᓕᓜᓎ"), _userCredentials)
			.Rows.Add(dr)
		End With

		' Six operator texts, each produced from a one- or two-character shifted string, in the
		' order they are added.
		_defaultValues = New DataTable
		dc = New DataColumn(operatorColumnName, GetType(String))
		With _defaultValues
			.Columns.Add(dc)

			dr = .NewRow
			dr(0) = GEBaseConstants.GetOperatorText(StringShifter.ShiftChars("ᒦ"), _userCredentials)
			.Rows.Add(dr)
			dr = .NewRow
			dr(0) = GEBaseConstants.GetOperatorText(StringShifter.ShiftChars("ᒧ"), _userCredentials)
			.Rows.Add(dr)
			dr = .NewRow
			dr(0) = GEBaseConstants.GetOperatorText(StringShifter.ShiftChars("ᒧᒦ"), _userCredentials)
			.Rows.Add(dr)
			dr = .NewRow
			dr(0) = GEBaseConstants.GetOperatorText(StringShifter.ShiftChars("ᒥ"), _userCredentials)
			.Rows.Add(dr)
			dr = .NewRow
			dr(0) = GEBaseConstants.GetOperatorText(StringShifter.ShiftChars("ᒥᒦ"), _userCredentials)
			.Rows.Add(dr)
			dr = .NewRow
			dr(0) = GEBaseConstants.GetOperatorText(StringShifter.ShiftChars("ᒥᒧ"), _userCredentials)
			.Rows.Add(dr)
		End With

		'set up operator data sources
		_emptyTable = New DataTable
		_booleanValues = New DataTable

		dc = New DataColumn(operatorColumnName, GetType(String))
		' Two texts make up the boolean list, added in this order.
		With _booleanValues
			.Columns.Add(dc)
			dr = .NewRow
			dr(0) = GEBaseConstants.GetOperatorText(StringShifter.ShiftChars("ᒬᓘᓗᓝᓊᓒᓗᓜᒉᒑᒯᓞᓕᓕᒉᒽᓎᓡᓝᒒ"), _userCredentials)
			.Rows.Add(dr)
			dr = .NewRow
			dr(0) = GEBaseConstants.GetOperatorText(StringShifter.ShiftChars("ᒯᓛᓎᓎᒽᓎᓡᓝᒉᒑᒯᓞᓕᓕᒉᒽᓎᓡᓝᒒ"), _userCredentials)
			.Rows.Add(dr)
		End With

	End Sub

End Class
