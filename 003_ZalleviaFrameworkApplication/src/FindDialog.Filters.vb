Imports Zallevia.Framework.BusinessLogic.GenericEntity.GEBaseConstants

Partial Friend Class FindDialog
    Inherits System.Windows.Forms.Form

#Region "Code"

    ''' <summary>
    ''' Returns an empty string unless both the field and the operator combos have text. In Custom
    ''' mode, only fields whose type cell matches one GetDataType entry are built, and that is done
    ''' by _genericFind.BuildFullTextFilter. In every other mode those same fields are skipped.
    ''' Other fields get a column reference built from the entity's base database and view, followed
    ''' by the operator phrase with the typed value substituted.
    ''' </summary>
    Protected Overridable Function ParseSingleFilter(ByVal cboField As Infragistics.Win.UltraWinGrid.UltraCombo, ByVal cboOP As Infragistics.Win.UltraWinGrid.UltraCombo, ByVal cboValue As Infragistics.Win.UltraWinGrid.UltraCombo, ByVal Index As Integer, ByVal FiltersToProcess As Zallevia.Framework.Application.SearchFilter.FilterTypeInfo) As String
        ' parse a single filter.  Index represents the filter index.  FiltersToProcess represents all filters or selected tab
        Dim strTempResult As String
        ' These three flags are set by the Select Case on the field's type cell. They choose the
        ' value-building branch below, and boolIsDateorBoolean is also passed to
        ' GetOperatorTextPhrase.
        Dim boolPartOfString As Boolean
        Dim boolIsNumeric As Boolean
        Dim boolIsDateorBoolean As Boolean
        ' The empty default is what a filter row returns when the field or operator is blank, or
        ' when the type test rules the field out.
        strTempResult = ""
        ' first, check the field
        If cboField.Text <> "" And cboOP.Text <> "" Then
            ' Custom handles only the one field type that the standard branch excludes, so each
            ' field is built by at most one of the two branches.
            If FiltersToProcess = SearchFilter.FilterTypeInfo.Custom Then
                ' process the code for custom
                If cboField.SelectedRow.Cells(StringShifter.ShiftChars("ᒽᓢᓙᓎ")).Text = GetDataType(StringShifter.ShiftChars("ᒯᓞᓕᓕᒉᒽᓎᓡᓝᒉᒲᓗᓍᓎᓡ")) Then
                    strTempResult = _genericFind.BuildFullTextFilter(cboField.SelectedRow.Cells(StringShifter.ShiftChars("ᒷᓊᓖᓎ")).Text, cboOP.Text, cboValue.Text, Index, True)
                End If
            Else
                ' process standard filters
                If cboField.SelectedRow.Cells(StringShifter.ShiftChars("ᒽᓢᓙᓎ")).Text <> GetDataType(StringShifter.ShiftChars("ᒯᓞᓕᓕᒉᒽᓎᓡᓝᒉᒲᓗᓍᓎᓡ")) Then
                    ' The column reference joins four parts in order: the base database, a
                    ' separator literal, the base view, then "." and the column name read from the
                    ' selected row's cell.
                    strTempResult = _zalleviaApplication.GetEntityBaseDatabase(Me._entityName) & StringShifter.ShiftChars("ᒗᓍᓋᓘᒗ") & _zalleviaApplication.GetEntityBaseView(Me._entityName) & "." & cboField.SelectedRow.Cells(StringShifter.ShiftChars("ᒷᓊᓖᓎ")).Text

                    ' now, determine the type of field and build the SQL accordingly
                    Select Case cboField.SelectedRow.Cells(StringShifter.ShiftChars("ᒽᓢᓙᓎ")).Text
                        ' Unlike the other cases, the case at 39 compares against a literal
                        ' directly rather than going through GetDataType.
                        Case GetDataType(StringShifter.ShiftChars("ᓗᓟᓊᓛᓌᓑᓊᓛ"))
                            boolIsDateorBoolean = True
                            boolPartOfString = False
                            boolIsNumeric = False
                        Case GetDataType(StringShifter.ShiftChars("ᓍᓊᓝᓎᓝᓒᓖᓎ"))
                            ' date/time, let's look at the filter
                            boolIsDateorBoolean = True
                            boolPartOfString = True
                            boolIsNumeric = False
                        ' For this type, the choice between the numeric path and the fallback path
                        ' depends on the typed value. "42" passes IsNumeric and goes to the
                        ' numeric path. "abc" sets boolIsDateorBoolean and falls to the last
                        ' branch.
                        Case StringShifter.ShiftChars("ᒷᓞᓖᓋᓎᓛ")
                            boolPartOfString = False
                            If IsNumeric(cboValue.Text) Then
                                boolIsNumeric = True
                                boolIsDateorBoolean = False
                            Else
                                boolIsNumeric = False
                                boolIsDateorBoolean = True
                            End If
                        Case GetDataType(StringShifter.ShiftChars("ᓝᓒᓖᓎ"))
                            boolPartOfString = False
                            boolIsNumeric = False
                            boolIsDateorBoolean = True
                        ' With all three flags False, the value goes through the final Else
                        ' branch.
                        Case Else
                            boolPartOfString = False
                            boolIsNumeric = False
                            boolIsDateorBoolean = False
                    End Select

                    ' This type ignores cboValue entirely. One of two literals is appended,
                    ' depending on whether the operator text equals the text GetOperatorText
                    ' returns for the current user's credentials.
                    If cboField.SelectedRow.Cells(StringShifter.ShiftChars("ᒽᓢᓙᓎ")).Text = GetDataType(StringShifter.ShiftChars("ᓋᓒᓝ")) Then
                        If cboOP.Text = GetOperatorText(StringShifter.ShiftChars("ᒲᓜᒉᒽᓛᓞᓎ"), _userCredentials) Then
                            strTempResult = strTempResult & StringShifter.ShiftChars("ᒦᒚ")
                        Else
                            strTempResult = strTempResult & StringShifter.ShiftChars("ᒦᒙ")
                        End If
                    Else
                        Dim strOpInSQL, strValueInSQL As String
                        ' The returned phrase is used as a String.Format template, and the value
                        ' is substituted for its placeholder at 81, 93 or 114.
                        strOpInSQL = _genericFind.GetOperatorTextPhrase(cboOP.Text, boolIsDateorBoolean)
                        ' Doubling single quotes keeps a typed quote inside a quoted literal. For
                        ' example, O'Neil becomes O''Neil.
                        strValueInSQL = Replace(cboValue.Text, "'", "''")

                        ' In this date branch, text that IsDate accepts is first rewritten by
                        ' FormatDateValue. Text it rejects is substituted as typed.
                        If boolPartOfString Then
                            ' date
                            ' ensure date is formatted 
                            If IsDate(strValueInSQL) Then strValueInSQL = FormatDateValue(strValueInSQL)

                            ' For one specific template with an empty value, the column reference
                            ' appears twice inside a fixed expression. The method returns early,
                            ' so String.Format never runs with an empty value.
                            If strOpInSQL = StringShifter.ShiftChars("ᒦᒐᓤᒙᓦᒐ") Then
                                If strValueInSQL Is Nothing OrElse strValueInSQL.Length = 0 Then
                                    strTempResult = strTempResult & StringShifter.ShiftChars("ᒦᒐᒚᒢᒙᒙᒙᒚᒙᒚᒐᒉᒸᒻᒉ") & strTempResult & StringShifter.ShiftChars("ᒉᒲᒼᒉᒷᒾᒵᒵ")
                                    Return strTempResult
                                End If
                            End If

                            strValueInSQL = String.Format(strOpInSQL, strValueInSQL)
                            strTempResult = strTempResult & " " & strValueInSQL
                        ElseIf boolIsNumeric Then
                            ' numeric
                            If strOpInSQL = StringShifter.ShiftChars("ᒦᓤᒙᓦ") Then
                                ' This early return also matters because CDec on an empty string
                                ' would throw an InvalidCastException at 92.
                                If strValueInSQL Is Nothing OrElse strValueInSQL.Length = 0 Then
                                    strTempResult = strTempResult & StringShifter.ShiftChars("ᒉᒲᒼᒉᒷᒾᒵᒵ")
                                    Return strTempResult
                                End If
                            End If

                            ' The round trip through Decimal normalizes the text under the current
                            ' culture, so "007" becomes "7". Only text that passed IsNumeric at 41
                            ' reaches this line.
                            strValueInSQL = CStr(CDec(strValueInSQL))
                            strValueInSQL = String.Format(strOpInSQL, strValueInSQL)
                            strTempResult = strTempResult & " " & strValueInSQL
                        Else
                            ' For these two templates, an empty value yields a parenthesized
                            ' expression that repeats the column reference twice and then returns.
                            If strOpInSQL = StringShifter.ShiftChars("ᒦᒐᓤᒙᓦᒐ") OrElse strOpInSQL = StringShifter.ShiftChars("ᒦᒷᒐᓤᒙᓦᒐ") Then
                                If strValueInSQL Is Nothing OrElse strValueInSQL.Length = 0 Then
                                    strTempResult = StringShifter.ShiftChars("ᒑ") & strTempResult & StringShifter.ShiftChars("ᒦᒐᒐᒉᒸᒻᒉ") & strTempResult & StringShifter.ShiftChars("ᒉᒲᒼᒉᒷᒾᒵᒵᒒ")
                                    Return strTempResult
                                End If
                            End If

                            ' Empty values are special-cased only for the six templates listed
                            ' below, which fall into two groups of three. Each group produces its
                            ' own fixed expression that repeats the column reference.
                            If strValueInSQL Is Nothing OrElse strValueInSQL.Length = 0 Then
                                If strOpInSQL = StringShifter.ShiftChars("ᒵᒲᒴᒮᒉᒐᒎᓤᒙᓦᒎᒐ") OrElse strOpInSQL = StringShifter.ShiftChars("ᒵᒲᒴᒮᒉᒐᓤᒙᓦᒎᒐ") OrElse strOpInSQL = StringShifter.ShiftChars("ᒵᒲᒴᒮᒉᒐᒎᓤᒙᓦᒐ") Then
                                    strTempResult = StringShifter.ShiftChars("ᒑ") & strTempResult & StringShifter.ShiftChars("ᒉᒵᒲᒴᒮᒉᒐᒎᒐᒉᒸᒻᒉ") & strTempResult & StringShifter.ShiftChars("ᒉᒲᒼᒉᒷᒾᒵᒵᒒ")
                                    Return strTempResult
                                End If
                                If strOpInSQL = StringShifter.ShiftChars("ᒵᒲᒴᒮᒉᒷᒐᒎᓤᒙᓦᒎᒐ") OrElse strOpInSQL = StringShifter.ShiftChars("ᒵᒲᒴᒮᒉᒷᒐᓤᒙᓦᒎᒐ") OrElse strOpInSQL = StringShifter.ShiftChars("ᒵᒲᒴᒮᒉᒷᒐᒎᓤᒙᓦᒐ") Then
                                    strTempResult = StringShifter.ShiftChars("ᒑ") & strTempResult & StringShifter.ShiftChars("ᒉᒵᒲᒴᒮᒉᒷᒐᒎᒐᒉᒸᒻᒉ") & strTempResult & StringShifter.ShiftChars("ᒉᒲᒼᒉᒷᒾᒵᒵᒒ")
                                    Return strTempResult
                                End If
                            End If

                            ' Every other combination is formatted as is, including an empty value
                            ' with any template not listed above.
                            strValueInSQL = String.Format(strOpInSQL, strValueInSQL)
                            strTempResult = strTempResult & " " & strValueInSQL
                        End If

                    End If

                End If

            End If

        End If

        ' This is still empty when the Custom branch's type test fails or the first check at 17
        ' fails.
        Return strTempResult
    End Function

    ''' <summary>
    ''' Converts date text into a fixed layout built from format strings supplied by StringShifter.
    ''' </summary>
    Private Function FormatDateValue(ByVal strDate As String) As String
        Dim dtmDate As DateTime = CDate(strDate)
        If IsDate(strDate) Then
            Dim strResult As String
            ' If any of the hour, minute or second is non-zero, the date parts are written with
            ' separators and followed by the time parts. A midnight value such as 4 March 2020
            ' 00:00:00 takes the shorter form at 136.
            If dtmDate.Hour <> 0 OrElse dtmDate.Minute <> 0 OrElse dtmDate.Second <> 0 Then
                strResult = dtmDate.Year.ToString(StringShifter.ShiftChars("ᒙᒙᒙᒙ")) & StringShifter.ShiftChars("ᒖ") & dtmDate.Month.ToString(StringShifter.ShiftChars("ᒙᒙ")) & StringShifter.ShiftChars("ᒖ") & dtmDate.Day.ToString(StringShifter.ShiftChars("ᒙᒙ")) & StringShifter.ShiftChars("ᒽ") & dtmDate.Hour.ToString(StringShifter.ShiftChars("ᒙᒙ")) & StringShifter.ShiftChars("ᒣ") & dtmDate.Minute.ToString(StringShifter.ShiftChars("ᒙᒙ")) & StringShifter.ShiftChars("ᒣ") & dtmDate.Second.ToString(StringShifter.ShiftChars("ᒙᒙ"))
            Else
                ' In the date-only form, the year, month and day are concatenated with no
                ' separator between them.
                strResult = dtmDate.Year.ToString(StringShifter.ShiftChars("ᒙᒙᒙᒙ")) & dtmDate.Month.ToString(StringShifter.ShiftChars("ᒙᒙ")) & dtmDate.Day.ToString(StringShifter.ShiftChars("ᒙᒙ"))
            End If
            Return strResult
        End If
        Return strDate
    End Function

#End Region

#Region "Event Handlers"

    ''' <summary>
    ''' Sets which button Enter triggers. On the two tab keys it is btnFind. On any other tab it is
    ''' btnSelect, but only when btnSelect is enabled; otherwise the previous AcceptButton stays in
    ''' place.
    ''' </summary>
    Private Sub HandleActiveTabChanged(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinTabControl.ActiveTabChangedEventArgs) Handles uTabFind.ActiveTabChanged
        If e.Tab.Key = StringShifter.ShiftChars("ᒯᓒᓕᓝᓎᓛ") Or e.Tab.Key = StringShifter.ShiftChars("ᒯᓒᓎᓕᓍ") Then
            Me.AcceptButton = btnFind
        Else
            If btnSelect.Enabled Then
                Me.AcceptButton = btnSelect
            End If
        End If
    End Sub

    ''' <summary>
    ''' Runs when the form is first shown and when a row is selected in cboField5. It walks the five
    ''' filter rows in order (field, operator, value) and focuses the first enabled control that is
    ''' still empty, then stops. cboField1 is checked without an Enabled test. If every control is
    ''' filled, focus does not change.
    ''' </summary>
    Private Sub FocusFirstEmptyField(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown, cboField5.RowSelected
        If cboField1.Value Is Nothing Then
            cboField1.Focus()
            Exit Sub
        End If
        If cboOperator1.Enabled AndAlso cboOperator1.Value Is Nothing Then
            cboOperator1.Focus()
            Exit Sub
        End If
        ' Value combos are tested by Text rather than Value, so typed text that matches no list
        ' row still counts as filled.
        If cboValue1.Enabled Then
            If cboValue1.Text Is Nothing OrElse cboValue1.Text.Length = 0 Then
                cboValue1.Focus()
                Exit Sub
            End If
        End If
        If cboField2.Enabled AndAlso cboField2.Value Is Nothing Then
            cboField2.Focus()
            Exit Sub
        End If
        If cboOperator2.Enabled AndAlso cboOperator2.Value Is Nothing Then
            cboOperator2.Focus()
            Exit Sub
        End If
        If cboValue2.Enabled Then
            If cboValue2.Text Is Nothing OrElse cboValue2.Text.Length = 0 Then
                cboValue2.Focus()
                Exit Sub
            End If
        End If
        If cboField3.Enabled AndAlso cboField3.Value Is Nothing Then
            cboField3.Focus()
            Exit Sub
        End If
        If cboOperator3.Enabled AndAlso cboOperator3.Value Is Nothing Then
            cboOperator3.Focus()
            Exit Sub
        End If
        If cboValue3.Enabled Then
            If cboValue3.Text Is Nothing OrElse cboValue3.Text.Length = 0 Then
                cboValue3.Focus()
                Exit Sub
            End If
        End If
        If cboField4.Enabled AndAlso cboField4.Value Is Nothing Then
            cboField4.Focus()
            Exit Sub
        End If
        If cboOperator4.Enabled AndAlso cboOperator4.Value Is Nothing Then
            cboOperator4.Focus()
            Exit Sub
        End If
        If cboValue4.Enabled Then
            If cboValue4.Text Is Nothing OrElse cboValue4.Text.Length = 0 Then
                cboValue4.Focus()
                Exit Sub
            End If
        End If
        If cboField5.Enabled AndAlso cboField5.Value Is Nothing Then
            cboField5.Focus()
            Exit Sub
        End If
        If cboOperator5.Enabled AndAlso cboOperator5.Value Is Nothing Then
            cboOperator5.Focus()
            Exit Sub
        End If
        If cboValue5.Enabled Then
            If cboValue5.Text Is Nothing OrElse cboValue5.Text.Length = 0 Then
                cboValue5.Focus()
                Exit Sub
            End If
        End If
    End Sub

#End Region

End Class
