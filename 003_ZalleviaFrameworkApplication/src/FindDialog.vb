' Runs a modal find dialog for one entity. Initialize must run first: it stores the GenericFind,
' credentials, entity name, find mode and extra filter, then applies the colour scheme, localized
' captions and the entity's icon. Each Show method rebuilds the field, operator and value combos
' and the result grid through ConfigureTabs before the form is shown. ShowFindDialogAndSearch also
' copies up to five SearchFilter entries into the combo rows, and in ReturnValue mode it can run
' the search without showing the form. ShowResults binds a ready DataTable and relabels its
' columns from entity metadata. CanViewField decides field visibility through two permission
' queries.
Imports Zallevia.Framework.BusinessLogic
Imports Zallevia.Framework.BusinessLogic.GenericEntity
Imports Zallevia.Framework.DataServices
Imports Zallevia.Framework.ExceptionManagement

Partial Friend Class FindDialog
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Initialize all variables for the find form.
    ''' </summary>
    ''' <param name="poGenericFind">An instance of the GenericFind object.</param>
    ''' <param name="puserCredential">The UserCredentials object used to access the system.</param>
    ''' <param name="pstrEntity">The name of the entity to search against.</param>
    ''' <param name="pintFindMode">The FindMode to use during this find operation.</param>
    ''' <param name="pstrFilter">The filter to apply to the search result.</param>
    Public Overloads Sub Initialize(poGenericFind As GenericFind, puserCredential As UserCredentials, pstrEntity As String, pintFindMode As FindMode, Optional pstrFilter As String = "")
        ' The order of these assignments matters. ApplySkin, ApplyCulture and LoadIcon all read
        ' _userCredentials, _zalleviaApplication or _entityName, so those fields are set before
        ' any of the three is called.
        _genericFind = poGenericFind
        _zalleviaApplication = New ZalleviaApplication(puserCredential)
        _userCredentials = puserCredential
        ApplySkin()
        _dataAction = New DataAction(puserCredential)
        _entityName = pstrEntity
        _findMode = pintFindMode
        _additionalFilter = pstrFilter
        ' Only RetrieveID mode shows the Select button. Every other mode hides it, so the user can
        ' only search and cancel.
        If _findMode = FindMode.RetrieveID Then
            ' This is the only mode that we want to show the select button
            btnSelect.Visible = True
        Else
            btnSelect.Visible = False
        End If
        ApplyCulture()

        ' set the icon for the form to be the entity's icon.
        LoadIcon()

    End Sub

    ''' <summary>
    ''' This is a platform call into user32 that frees the unmanaged icon handle created by
    ''' Bitmap.GetHicon. The garbage collector does not release that handle.
    ''' </summary>
    Private Declare Function DestroyIcon Lib "user32.dll" (ByVal hIcon As IntPtr) As Boolean

    ''' <summary>
    ''' Set the form icon to be the same as the entity's icon.
    ''' </summary>
    Private Sub LoadIcon()
        ' strIcon stays Nothing when the entity is unknown. Len(Nothing) is 0, so the test further
        ' down fails and the form keeps its current icon.
        Dim strIcon As String = Nothing
        ' Any exception anywhere in this method is swallowed, so a missing or unreadable icon
        ' never stops the dialog from opening.
        Try
            ' A positive ID means the entity is known to the application. Only then is its
            ' metadata icon read.
            If _zalleviaApplication.GetEntityID(_entityName) > 0 Then
                strIcon = _zalleviaApplication.Entity(_entityName).EntityMetaData.Icon
                ' An empty icon name, or one equal (ignoring case) to the fixed name from
                ' StringShifter.ShiftChars, counts as no entity-level icon. In that case the code
                ' falls back to an application attribute.
                If Len(strIcon) = 0 Or String.Compare(strIcon, StringShifter.ShiftChars("ᒭᓎᓏᓊᓞᓕᓝ"), True) = 0 Then
                    ' in this case no specific icon is defined at entity level, so we
                    ' will try to use the entity attribute instead
                    Try
                        ' If the attribute lookup throws, the error is ignored and strIcon keeps
                        ' its earlier value.
                        strIcon = _zalleviaApplication.GetEntityAttribute(StringShifter.ShiftChars("ᒪᓙᓙᓕᓒᓌᓊᓝᓒᓘᓗᓜ"), StringShifter.ShiftChars("ᒭᓎᓏᓊᓞᓕᓝᒹᓛᓘᓍᓞᓌᓝᒲᓌᓘᓗ"))
                    Catch ex As Exception

                    End Try
                End If
            End If

            ' This is the same check as above, done after the fallback. The image is loaded only
            ' for a non-empty name that is not the fixed default name.
            If String.Compare(strIcon, StringShifter.ShiftChars("ᒭᓎᓏᓊᓞᓕᓝ"), True) <> 0 And Len(strIcon) > 0 Then
                ' use object repository to get the image for the entity's icon
                Dim oRepository As New Zallevia.Framework.ObjectRepository.ZalleviaObjectRepository(_userCredentials)
                ' The object repository resolves the icon name to a value whose text is used as a
                ' file path. An empty result loads nothing.
                Dim filePath As String = oRepository.RetrieveObjectByName(strIcon).ToString()
                If Len(filePath) > 0 Then
                    Using bmp As New Bitmap(filePath)
                        ' GetHicon creates a new unmanaged handle. The Finally block below always
                        ' passes it to DestroyIcon, even if building the icon fails.
                        Dim hIcon As IntPtr = bmp.GetHicon()
                        Try
                            ' Icon.FromHandle does not own the handle. The icon is therefore
                            ' cloned into an independent copy before the handle is destroyed and
                            ' the temporary icon is disposed.
                            Using tmpIcon As System.Drawing.Icon = System.Drawing.Icon.FromHandle(hIcon)
                                Me.Icon = CType(tmpIcon.Clone(), System.Drawing.Icon)
                            End Using
                        Finally
                            DestroyIcon(hIcon)
                        End Try
                    End Using
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub


    ''' <summary>
    ''' Modify the find form to accomodate the current skin.
    ''' </summary>
    Protected Overridable Sub ApplySkin()
        ' The tab view style is set outside the Try, so it is applied even when there are no
        ' credentials or the scheme lookup fails.
        uTabFind.ViewStyle = Infragistics.Win.UltraWinTabControl.ViewStyle.Standard
        Try
            ' With no credentials, no colours or grid styles are changed and the designer defaults
            ' remain.
            If Me._userCredentials IsNot Nothing Then
                Dim col1, col2 As Color
                With _userCredentials.UI
                    ' Blue and any unknown scheme share the same light blue. The second gradient
                    ' colour is white for every scheme.
                    Select Case .ColorScheme
                        Case ZalleviaColorScheme.Blue
                            col1 = Color.FromArgb(227, 239, 255)
                            col2 = Color.White
                        Case ZalleviaColorScheme.Sunset
                            col1 = Color.Gainsboro
                            col2 = Color.White
                        Case ZalleviaColorScheme.Classic
                            col1 = Color.Silver
                            col2 = Color.White
                        Case Else
                            col1 = Color.FromArgb(227, 239, 255)
                            col2 = Color.White
                    End Select
                End With

                ' set the color of the skin to match that feeling
                Me.BackColor = col1
                ' The tab control and its client area both get a horizontal gradient from the
                ' scheme colour to white, so they blend with the form background.
                With Me.uTabFind.Appearance
                    .BackColor = col1
                    .BackColor2 = col2
                    .BackGradientStyle = Infragistics.Win.GradientStyle.Horizontal
                End With
                With Me.uTabFind.ClientAreaAppearance
                    .BackColor = col1
                    .BackColor2 = col2
                    .BackGradientStyle = Infragistics.Win.GradientStyle.Horizontal
                End With

                ' adjust colors for flex components
                With _userCredentials.UI
                    ' The two flex grids get an Office 2007 visual style chosen by the same
                    ' scheme, with Blue used for unknown schemes.
                    Select Case .ColorScheme
                        Case ZalleviaColorScheme.Blue
                            Me.flexField.VisualStyle = C1.Win.C1FlexGrid.VisualStyle.Office2007Blue
                            Me.flexResults.VisualStyle = C1.Win.C1FlexGrid.VisualStyle.Office2007Blue
                        Case ZalleviaColorScheme.Sunset
                            Me.flexField.VisualStyle = C1.Win.C1FlexGrid.VisualStyle.Office2007Silver
                            Me.flexResults.VisualStyle = C1.Win.C1FlexGrid.VisualStyle.Office2007Silver
                        Case ZalleviaColorScheme.Classic
                            Me.flexField.VisualStyle = C1.Win.C1FlexGrid.VisualStyle.Office2007Black
                            Me.flexResults.VisualStyle = C1.Win.C1FlexGrid.VisualStyle.Office2007Black
                        Case Else
                            Me.flexField.VisualStyle = C1.Win.C1FlexGrid.VisualStyle.Office2007Blue
                            Me.flexResults.VisualStyle = C1.Win.C1FlexGrid.VisualStyle.Office2007Blue
                    End Select
                End With
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub ApplyCulture()

        Dim cm As New System.ComponentModel.ComponentResourceManager(GetType(FindDialog))

        ' Each caption is looked up through CultureUtility.GetCultureLocal with a key, a second
        ' string and the user's credentials, so the text follows the user's culture.
        lblValue.Text = CultureUtility.GetCultureLocal(StringShifter.ShiftChars("ᒰᓕᓘᓋᓊᓕᒗᒿᓊᓕᓞᓎ"), StringShifter.ShiftChars("ᒿᓊᓕᓞᓎ"), _userCredentials)
        lblOperator.Text = CultureUtility.GetCultureLocal(StringShifter.ShiftChars("ᒰᓕᓘᓋᓊᓕᒗᒸᓙᓎᓛᓊᓝᓘᓛ"), StringShifter.ShiftChars("ᒸᓙᓎᓛᓊᓝᓘᓛ"), _userCredentials)
        lblField.Text = CultureUtility.GetCultureLocal(StringShifter.ShiftChars("ᒰᓕᓘᓋᓊᓕᒗᒯᓒᓎᓕᓍ"), StringShifter.ShiftChars("ᒯᓒᓎᓕᓍ"), _userCredentials)

        ' buttons
        btnSelect.Text = CultureUtility.GetCultureLocal(StringShifter.ShiftChars("ᒰᓕᓘᓋᓊᓕᒗᒏᒼᓎᓕᓎᓌᓝ"), StringShifter.ShiftChars("ᒏᒼᓎᓕᓎᓌᓝ"), _userCredentials)
        btnCancel.Text = CultureUtility.GetCultureLocal(StringShifter.ShiftChars("ᒰᓕᓘᓋᓊᓕᒗᒏᒬᓊᓗᓌᓎᓕ"), StringShifter.ShiftChars("ᒏᒬᓊᓗᓌᓎᓕ"), _userCredentials)
        btnFind.Text = CultureUtility.GetCultureLocal(StringShifter.ShiftChars("ᒰᓕᓘᓋᓊᓕᒗᒏᒯᓒᓗᓍ"), StringShifter.ShiftChars("ᒏᒯᓒᓗᓍ"), _userCredentials)

        ' forms
        Me.Text = CultureUtility.GetCultureLocal(StringShifter.ShiftChars("ᒪᓙᓝᓒᓏᓢᒰᓎᓗᓎᓛᓒᓌᒯᓒᓗᓍᒗᒰᓎᓗᓎᓛᓒᓌᒯᓒᓗᓍᒭᓒᓊᓕᓘᓐᒗᒶᓎᒗᒽᓎᓡᓝ"), StringShifter.ShiftChars("ᒮᓗᓝᓒᓝᓢᒉᒯᓒᓗᓍᒉᒭᓒᓊᓕᓘᓐ"), _userCredentials)

        ' tabs
        uTabPageFilter.Tab.Text = CultureUtility.GetCultureLocal(StringShifter.ShiftChars("ᒰᓕᓘᓋᓊᓕᒗᒯᒏᓒᓕᓝᓎᓛᓜ"), StringShifter.ShiftChars("ᒯᒏᓒᓕᓝᓎᓛᓜ"), _userCredentials)
        uTabPageField.Tab.Text = CultureUtility.GetCultureLocal(StringShifter.ShiftChars("ᒰᓕᓘᓋᓊᓕᒗᒯᓒᒏᓎᓕᓍᓜ"), StringShifter.ShiftChars("ᒯᓒᒏᓎᓕᓍᓜ"), _userCredentials)
        uTabPageResult.Tab.Text = CultureUtility.GetCultureLocal(StringShifter.ShiftChars("ᒰᓕᓘᓋᓊᓕᒗᒏᒻᓎᓜᓞᓕᓝᓜ"), StringShifter.ShiftChars("ᒏᒻᓎᓜᓞᓕᓝᓜ"), _userCredentials)

    End Sub

    ''' <summary>
    ''' Display the form with the final result obtained.
    ''' </summary>
    ''' <param name="blnFoundRecord">Flag indicate whether there is search result</param>
    ''' <remarks>If no result found, display the filter design.</remarks>
    Private Sub ConfigureTabs(ByVal blnFoundRecord As Boolean)

        ' The Select button starts disabled on every rebuild. ShowResults enables it again only
        ' when a data row is current.
        btnSelect.Enabled = False  'Disable the Select button

        ' The combos are reloaded before the result grid is initialised. After the tabs are set
        ' up, the form title is rebuilt as the localized find caption, a separator and the
        ' entity's culture-specific display name.
        Call ResetControls()

        Call InitResultGrid()

        ' The result tab is only available when a record was found.
        uTabFind.Tabs(StringShifter.ShiftChars("ᒯᓒᓕᓝᓎᓛ")).Enabled = True
        ' The first two tabs are always enabled. The results tab is enabled only when a record was
        ' found, so ShowFindDialog (False) hides it and ShowResults (True) opens on it.
        uTabFind.Tabs(StringShifter.ShiftChars("ᒯᓒᓎᓕᓍ")).Enabled = True
        uTabFind.Tabs(StringShifter.ShiftChars("ᒻᓎᓜᓞᓕᓝ")).Enabled = blnFoundRecord
        If blnFoundRecord = False Then
            ' With no results the filter tab is selected and focus goes to the first field combo,
            ' ready for input.
            uTabFind.SelectedTab = uTabFind.Tabs(StringShifter.ShiftChars("ᒯᓒᓕᓝᓎᓛ"))
            Me.ActiveControl = Me.cboField1
        Else
            uTabFind.SelectedTab = uTabFind.Tabs(StringShifter.ShiftChars("ᒻᓎᓜᓞᓕᓝ"))
            ' When results exist, Find becomes the default button here. ShowResults may later
            ' replace it with Select.
            Me.AcceptButton = Me.btnFind            'Set the default button.
        End If
        'Display the caption for field search
        Me.Text = CultureUtility.GetCultureLocal(StringShifter.ShiftChars("ᒪᓙᓝᓒᓏᓢᒰᓎᓗᓎᓛᓒᓌᒯᓒᓗᓍᒗᒯᓒᓗᓍᒬᓘᓗᓜᓝᓊᓗᓝᓜᒗᒪᒹᒽᒲᒯᓂᓈᒯᒲᒷᒭᓈᒬᒪᒹᒽᒲᒸᒷ"), FindConstants.GetZalleviaFindCaption(), _userCredentials) & StringShifter.ShiftChars("ᒉᒖᒉ") & _zalleviaApplication.Entity(_entityName).DisplayNameWCulture

    End Sub
    ''' <summary>
    ''' The list is created on first access, so this never returns Nothing. Passing Nothing to
    ''' SetSearchFilters simply causes a fresh empty list on the next call.
    ''' </summary>
    Public Function GetSearchFilters() As List(Of SearchFilter)
        If _searchFilters Is Nothing Then
            _searchFilters = New List(Of SearchFilter)()
        End If

        Return _searchFilters
    End Function
    Public Sub SetSearchFilters(ByVal value As List(Of SearchFilter))
        _searchFilters = value
    End Sub
    ''' <summary>
    ''' Shows the find form so the user can enter the search values.
    ''' </summary>
    ''' <returns>The result of the dialog.</returns>
    Public Function ShowFindDialog(ByVal Control As Form) As DialogResult

        '// Set up the tabs and load up the fields of the entity record

        ConfigureTabs(False)
        'get the name field of the entity
        _genericFind.GetNameFieldInfo(_displayText, String.Empty)


        ' The dialog is shown modally, owned by the given form, and its result is returned once
        ' the user closes it.
        Return Me.ShowDialog(Control)

    End Function


    ''' <summary>
    ''' Filters are written into the combos before any branch. If pblnFilterSearch is False, the
    ''' user sees them pre-filled and runs the search. Otherwise the search runs at once: RetrieveID
    ''' still shows the dialog so a row can be picked, while ReturnValue returns OK without showing
    ''' the form.
    ''' </summary>
    Public Function ShowFindDialogAndSearch(ByVal Control As Form, ByVal pblnFilterSearch As Boolean) As DialogResult

        '// Set up the tabs and load up the fields of the entity record

        ConfigureTabs(False)
        'get the name field of the entity
        _genericFind.GetNameFieldInfo(_displayText, String.Empty)

        'Add the filters before showing the form

        ProcessSearchFilters()

        If pblnFilterSearch = False Then
            Return Me.ShowDialog(Control) 'If the filterSearch is false, show the form and let the user enter the value.
        End If

        ExecuteSearch()

        If _findMode = FindMode.RetrieveID Then
            Return Me.ShowDialog(Control)
        ElseIf _findMode = FindMode.ReturnValue Then
            Return DialogResult.OK
        End If

    End Function


    ''' <summary>
    ''' Process the filtered search before display the form.
    ''' </summary>
    ''' <remarks>Add all the filters in the user provided SearchFilters list.</remarks>
    Protected Overridable Sub ProcessSearchFilters()
        If GetSearchFilters() Is Nothing Then
            Return
        End If
        Dim currentGrid As Infragistics.Win.UltraWinGrid.UltraCombo = Nothing
        Dim currentOperator As Infragistics.Win.UltraWinGrid.UltraCombo = Nothing
        Dim currentValue As Infragistics.Win.UltraWinGrid.UltraCombo = Nothing
        Dim filterIndex As Integer = 0
        ' Filters map by position onto the five field, operator and value combo rows. Filter 1
        ' fills row 1, filter 5 fills row 5.
        For Each filter As SearchFilter In GetSearchFilters()
            filterIndex += 1
            ' A sixth filter publishes an exception through ExceptionManager instead of throwing,
            ' then stops the loop. For example, with seven filters, rows 1 to 5 are filled and
            ' filters 6 and 7 are ignored.
            If filterIndex > 5 Then
                ExceptionManager.Publish(New ApplicationException(StringShifter.ShiftChars("ᒪᒉᓖᓊᓡᓒᓖᓞᓖᒉᓘᓏᒉᒞᒉᒼᓎᓊᓛᓌᓑᒉᒯᓒᓕᓝᓎᓛᓜᒉᓌᓊᓗᒉᓋᓎᒉᓊᓙᓙᓕᓒᓎᓍᒗᒉᒉᒽᓑᓎᒉᒯᓒᓗᓍᒉᓏᓘᓛᒉᓝᓑᓎᒉ") & _entityName & _
                                                            StringShifter.ShiftChars("ᒉᒮᓗᓝᓒᓝᓢᒉᓑᓊᓜᒉ") & GetSearchFilters().Count & _
                                                            StringShifter.ShiftChars("ᒉᓍᓎᓏᓒᓗᓎᓍᒗᒉᒉᒸᓗᓕᓢᒉᓝᓑᓎᒉᓏᓒᓛᓜᓝᒉᒞᒉᒼᓎᓊᓛᓌᓑᒉᒯᓒᓕᓝᓎᓛᓜᒉᓠᓒᓕᓕᒉᓋᓎᒉᓙᓛᓘᓌᓎᓜᓜᓎᓍᒗ")))
                Return
            Else
                Select Case filterIndex
                    Case 1
                        currentGrid = Me.cboField1
                        currentOperator = Me.cboOperator1
                        currentValue = Me.cboValue1
                    Case 2
                        currentGrid = Me.cboField2
                        currentOperator = Me.cboOperator2
                        currentValue = Me.cboValue2
                    Case 3
                        currentGrid = Me.cboField3
                        currentOperator = Me.cboOperator3
                        currentValue = Me.cboValue3
                    Case 4
                        currentGrid = Me.cboField4
                        currentOperator = Me.cboOperator4
                        currentValue = Me.cboValue4
                    Case 5
                        currentGrid = Me.cboField5
                        currentOperator = Me.cboOperator5
                        currentValue = Me.cboValue5
                End Select
                ' Only the first matching row in the field combo is selected. If no row matches,
                ' the field stays unselected, but the operator and value are still set.
                For Each row As Infragistics.Win.UltraWinGrid.UltraGridRow In currentGrid.Rows
                    ' Expression filters match only rows whose type cell equals, ignoring case,
                    ' the data type returned for the fixed key, and they compare the display-name
                    ' cell. All other filters skip those rows and compare the name cell.
                    If filter.FilterType = SearchFilter.FilterTypeInfo.Expression Then
                        If String.Compare((row.Cells(GEBaseConstants.GetFieldTextName(StringShifter.ShiftChars("ᒽᓢᓙᓎ"))).Value.ToString()), _
                                GEBaseConstants.GetDataType(StringShifter.ShiftChars("ᒯᓞᓕᓕᒉᒽᓎᓡᓝᒉᒲᓗᓍᓎᓡ")), True) = 0 Then
                            If String.Compare(row.Cells(GEBaseConstants.GetFieldTextName(StringShifter.ShiftChars("ᒭᓒᓜᓙᓕᓊᓢᒉᒷᓊᓖᓎ"))).Value.ToString(), filter.Name, True) = 0 Then
                                row.Selected = True
                                Exit For
                            End If
                        End If
                    Else
                        If String.Compare((row.Cells(GEBaseConstants.GetFieldTextName(StringShifter.ShiftChars("ᒽᓢᓙᓎ"))).Value.ToString()), _
                                GEBaseConstants.GetDataType(StringShifter.ShiftChars("ᒯᓞᓕᓕᒉᒽᓎᓡᓝᒉᒲᓗᓍᓎᓡ")), True) <> 0 Then
                            If String.Compare(row.Cells(GEBaseConstants.GetFieldTextName(StringShifter.ShiftChars("ᒷᓊᓖᓎ"))).Value.ToString(), filter.Name, True) = 0 Then
                                row.Selected = True
                                Exit For
                            End If
                        End If
                    End If


                Next

                ' Each SearchOperator is turned into the localized operator text that the operator
                ' combo holds. An operator not listed leaves the combo unchanged.
                Select Case filter.SearchOperator
                    Case SearchOperator.StartsWith
                        currentOperator.Value = GEBaseConstants.GetOperatorText(StringShifter.ShiftChars("ᒫᓎᓐᓒᓗᓜᒉᓀᓒᓝᓑ"), _userCredentials)
                    Case SearchOperator.Contains
                        currentOperator.Value = GEBaseConstants.GetOperatorText(StringShifter.ShiftChars("ᒬᓘᓗᓝᓊᓒᓗᓜ"), _userCredentials)
                    Case SearchOperator.EndsWith
                        currentOperator.Value = GEBaseConstants.GetOperatorText(StringShifter.ShiftChars("ᒮᓗᓍᒉᓀᓒᓝᓑ"), _userCredentials)
                    Case SearchOperator.Equals
                        currentOperator.Value = GEBaseConstants.GetOperatorText(StringShifter.ShiftChars("ᒮᓡᓊᓌᓝᓕᓢᒉᒶᓊᓝᓌᓑᓎᓜ"), _userCredentials)
                    Case SearchOperator.IsFalse
                        currentOperator.Value = GEBaseConstants.GetOperatorText(StringShifter.ShiftChars("ᒲᓜᒉᒯᓊᓕᓜᓎ"), _userCredentials)
                    Case SearchOperator.IsTrue
                        currentOperator.Value = GEBaseConstants.GetOperatorText(StringShifter.ShiftChars("ᒲᓜᒉᒽᓛᓞᓎ"), _userCredentials)
                    Case SearchOperator.EqualTo
                        currentOperator.Value = GEBaseConstants.GetOperatorText(StringShifter.ShiftChars("ᒦ"), _userCredentials)
                    Case SearchOperator.Greater_Than
                        currentOperator.Value = GEBaseConstants.GetOperatorText(StringShifter.ShiftChars("ᒧ"), _userCredentials)
                    Case SearchOperator.GreaterOrEqual
                        currentOperator.Value = GEBaseConstants.GetOperatorText(StringShifter.ShiftChars("ᒧᒦ"), _userCredentials)
                    Case SearchOperator.Less_Than
                        currentOperator.Value = GEBaseConstants.GetOperatorText(StringShifter.ShiftChars("ᒥ"), _userCredentials)
                    Case SearchOperator.Less_Than_Equals
                        currentOperator.Value = GEBaseConstants.GetOperatorText(StringShifter.ShiftChars("ᒥᒦ"), _userCredentials)
                    Case SearchOperator.NotEqual
                        currentOperator.Value = GEBaseConstants.GetOperatorText(StringShifter.ShiftChars("ᒥᒧ"), _userCredentials)
                    Case SearchOperator.FullTextContains
                        currentOperator.Value = GEBaseConstants.GetOperatorText(StringShifter.ShiftChars("ᒬᓘᓗᓝᓊᓒᓗᓜᒉᒑᒯᓞᓕᓕᒉᒽᓎᓡᓝᒒ"), _userCredentials)
                    Case SearchOperator.FreeText
                        currentOperator.Value = GEBaseConstants.GetOperatorText(StringShifter.ShiftChars("ᒯᓛᓎᓎᒽᓎᓡᓝᒉᒑᒯᓞᓕᓕᒉᒽᓎᓡᓝᒒ"), _userCredentials)
                End Select
                ' The value text is written only when the filter carries a value. Otherwise any
                ' existing text in the value combo is kept.
                If Not filter.Value.ValueNotSet Then
                    currentValue.Text = filter.Value.Value
                End If
            End If
        Next
    End Sub


    ''' <summary>
    ''' Shows the form with the given search result.
    ''' </summary>
    Public Function ShowResults(ByVal pstrField As String, ByVal pstrValue As String, ByVal pobjResult As DataTable, ByVal Control As Form) As DialogResult

        ' The field name is stored before ConfigureTabs(True) rebuilds the combos. The first
        ' criteria row is then filled with that field, the same operator text that
        ' ProcessSearchFilters uses for StartsWith, and the given value.
        _displayText = pstrField
        ConfigureTabs(True)

        flexResults.DataSource = pobjResult

        'Filled the criteria controls
        cboField1.Value = _displayText
        cboOperator1.Value = GEBaseConstants.GetOperatorText(StringShifter.ShiftChars("ᒫᓎᓐᓒᓗᓜᒉᓀᓒᓝᓑ"), _userCredentials)
        cboValue1.Text = pstrValue

        ' Row 0 is excluded, so Select becomes the default button only when the grid's current row
        ' is below the first row and inside the row count.
        If flexResults.Row > 0 And flexResults.Row < flexResults.Rows.Count Then
            Me.ActiveControl = Me.flexResults
            btnSelect.Enabled = True
            Me.AcceptButton = Me.btnSelect
        End If

        Dim c As C1.Win.C1FlexGrid.Column
        For Each c In flexResults.Cols
            ' Only columns whose name matches a field in the entity metadata get that field's
            ' culture-specific display name. Other columns keep the captions that came from the
            ' DataTable.
            If Not String.IsNullOrEmpty(c.Name) AndAlso Not IsNothing(_genericFind.GetEntityMetaData().Fields(c.Name)) Then
                ' Set the column heading to the field display name
                c.Caption = _genericFind.GetEntityMetaData().Fields(c.Name).DisplayNameWithCulture(_userCredentials.CultureID, _userCredentials)
            End If
        Next

        ' Column 0 has no metadata field, so its existing caption is used as the key for a culture
        ' lookup.
        flexResults.Cols(0).Caption = CultureUtility.GetCultureLocal(flexResults.Cols(0).Caption, _userCredentials.CultureID, _userCredentials)

        Return Me.ShowDialog(Control)

    End Function
    ''' <summary>
    ''' Return the name selected during the search.
    ''' </summary>
    ''' <returns>The selected name.</returns>
    ''' <remarks>If this is blank, the user cancelled the search.</remarks>
    Public Function GetSelectedName() As String
        ' These getters do no work of their own. They return the stored fields as they are at the
        ' moment of the call.
        Return _filterText
    End Function
    ''' <summary>
    ''' Return the ID of the found record.
    ''' </summary>
    ''' <returns>The ID of the found record.</returns>
    ''' <remarks>If this is &lt;=0, the user didn't select a record (i.e. he cancelled the find).</remarks>
    Public Function GetSelectedId() As Long
        Return (_selectedId)
    End Function
    ''' <summary>
    ''' Return the value which was selected during the search.
    ''' </summary>
    ''' <returns>The selected value.</returns>
    ''' <remarks>This is blank if the user cancelled or if no record was found.</remarks>
    Public Function GetSelectedValue() As String
        Return (_selectedValue)
    End Function

#Region "Private Initialization Functions"
    Private Sub ResetControls()
        ' The field list is loaded first, then the operator lists, then the value combos.
        LoadFieldList()
        LoadOperatorLists()
        InitializeValueCombos()
    End Sub

    Private Function CanViewField(pField As EntityFieldMetaData) As Boolean
        Try

            ' Entities without field-level security show every field. Otherwise a field is visible
            ' if either the group query or the user query grants it.
            If pField.Entity.FieldLevelSecurity = False Then
                Return True
            End If
            Dim bVisible As Boolean = HasFieldPermission(pField.ID.ToString) OrElse HasEntityPermission(pField.ID.ToString)
            Return bVisible


        Catch e As Exception
            ' Any failure, including a query result that CInt cannot convert, is published and
            ' treated as no permission, so the field is hidden.
            ExceptionManager.Publish(e)
            Return False
        End Try
    End Function


    Private Function HasFieldPermission(ByVal ZalleviaFieldID As String) As Boolean
        Dim DA As DataAction
        Dim strMemberDatabase, strMemberView As String
        Dim strPermissionDatabase, strPermissionView As String
        Dim sb As New System.Text.StringBuilder

        DA = New DataAction(_zalleviaApplication.UserCredentials)

        ' The permission and member view and database names are looked up at run time, so the
        ' query follows wherever those entities are stored.
        strPermissionView = _zalleviaApplication.GetEntityBaseView(StringShifter.ShiftChars("ᒮᓗᓝᓒᓝᓢᒯᓒᓎᓕᓍᒰᓛᓘᓞᓙᒹᓎᓛᓖᓒᓜᓜᓒᓘᓗᓜ"))
        strPermissionDatabase = _zalleviaApplication.GetEntityBaseDatabase(StringShifter.ShiftChars("ᒮᓗᓝᓒᓝᓢᒯᓒᓎᓕᓍᒰᓛᓘᓞᓙᒹᓎᓛᓖᓒᓜᓜᓒᓘᓗᓜ"))

        strMemberView = _zalleviaApplication.GetEntityBaseView(StringShifter.ShiftChars("ᒰᓛᓘᓞᓙᒶᓎᓖᓋᓎᓛᓜ"))
        strMemberDatabase = _zalleviaApplication.GetEntityBaseDatabase(StringShifter.ShiftChars("ᒰᓛᓘᓞᓙᒶᓎᓖᓋᓎᓛᓜ"))
        With sb
            .Length = 0

            ' The query text is built from fixed fragments plus the looked-up locations, the field
            ' ID and the current user's ID.
            .Append(StringShifter.ShiftChars("ᒼᒮᒵᒮᒬᒽᒉᒲᒼᒷᒾᒵᒵᒑᒬᓘᓞᓗᓝᒑᓙᒗᒲᒭᒒᒕᒙᒒᒉᒯᒻᒸᒶᒉ") & strPermissionDatabase & StringShifter.ShiftChars("ᒗᒗ") & strPermissionView & StringShifter.ShiftChars("ᒉᓙᒉ"))
            .Append(StringShifter.ShiftChars("ᒲᒷᒷᒮᒻᒉᒳᒸᒲᒷᒉ") & strMemberDatabase & StringShifter.ShiftChars("ᒗᒗ") & strMemberView & StringShifter.ShiftChars("ᒉᓐᓖᒉᒸᒷᒉᓐᓖᒗᒰᓛᓘᓞᓙᒲᒭᒉᒦᒉᓙᒗᒰᓛᓘᓞᓙᒲᒭᒉ"))

            ' Check if the given field is granted to a group of the user.
            .Append(StringShifter.ShiftChars("ᒉᓀᓑᓎᓛᓎᒉᓙᒗᒮᓗᓝᓒᓝᓢᒯᓒᓎᓕᓍᓜᒲᒭᒉᒦᒉ") & ZalleviaFieldID)
            .Append(StringShifter.ShiftChars("ᒉᒪᓗᓍᒉᓐᓖᒗᒾᓜᓎᓛᒲᓍᒉᒦᒉ") & _zalleviaApplication.UserCredentials.ZalleviaUserID.ToString() & StringShifter.ShiftChars("ᒉᒪᓗᓍᒉᓙᒗᓋᒻᓎᓊᓍᒉᒦᒉᒚ"))
        End With
        ' The scalar result is converted with CInt, and any count above zero grants access.
        If CInt(DA.ExecuteScalar(sb.ToString)) > 0 Then
            Return True
        End If
        Return False

    End Function


    Private Function HasEntityPermission(ByVal ZalleviaFieldID As String) As Boolean
        Dim DA As DataAction
        Dim sb As New System.Text.StringBuilder

        DA = New DataAction(_zalleviaApplication.UserCredentials)

        With sb
            .Length = 0
            ' Check if the given field is granted to the user.
            .Append(StringShifter.ShiftChars("ᒼᓎᓕᓎᓌᓝᒉᓒᓜᓗᓞᓕᓕᒑᒬᓘᓞᓗᓝᒑᒲᒭᒒᒕᒙᒒᒉᓏᓛᓘᓖᒉᓟᓠᒮᓗᓝᓒᓝᓢᒯᓒᓎᓕᓍᒾᓜᓎᓛᒹᓎᓛᓖᓒᓜᓜᓒᓘᓗᓜ"))
            ' The field ID and the user's ID are appended as text to the fixed query. As in
            ' HasFieldPermission, any positive scalar result means granted.
            .Append(StringShifter.ShiftChars("ᒉᓀᓑᓎᓛᓎᒉᒮᓗᓝᓒᓝᓢᒯᓒᓎᓕᓍᓜᒲᒭᒉᒦᒉ") & ZalleviaFieldID)
            .Append(StringShifter.ShiftChars("ᒉᒪᓗᓍᒉᒾᓜᓎᓛᒲᓍᒉᒦᒉ") & _zalleviaApplication.UserCredentials.ZalleviaUserID.ToString() & StringShifter.ShiftChars("ᒉᒪᓗᓍᒉᓋᒻᓎᓊᓍᒉᒦᒉᒚ"))
        End With
        If CInt(DA.ExecuteScalar(sb.ToString)) > 0 Then
            Return True
        End If
        Return False

    End Function

#End Region

End Class
