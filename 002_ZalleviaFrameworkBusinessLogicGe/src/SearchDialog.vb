' A find dialog that lets the user pick a field of a subtype's entity, an operator and a value,
' then asks the subtype for the first matching row. The constructor builds three operator lists,
' fills the field combo from entity metadata and binds the operator list that matches the chosen
' field's data type. It then seeds the value combo and writes the 1-based start row into the text
' box. Picking a field swaps the operator list, and picking an operator loads the field's distinct
' values from the entity's base view. Find checks the input, turns the start row into a 0-based
' index and calls FindPosition, offering one retry from the first row. While the search runs, the
' subtype's progress events drive the progress bar, and after the dialog closes the caller reads
' the results back through the properties.
Imports Zallevia.Framework.Application
Imports Infragistics.Win.UltraWinGrid
Imports Zallevia.Framework.DataServices
Imports Zallevia.Framework.ExceptionManagement
Imports Zallevia.Framework.BusinessLogic


Friend Class SearchDialog
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Only the parameterized constructor sets this field and m_Application, so every localization
    ''' lookup and query in this form needs the form to have been built through that constructor.
    ''' </summary>
    Dim m_UserCredentials As UserCredentials
    Dim m_Application As ZalleviaApplication
    ''' <summary>
    ''' Declared WithEvents so that Field_Progress receives FindPositionPercentChanged while
    ''' FindPosition runs inside btnFind_Click.
    ''' </summary>
    Dim WithEvents m_SubType As ZalleviaSubTypeBase
    ''' <summary>
    ''' Stays -1 until a search writes back a row index other than -1, and keeps the last such index
    ''' across later searches.
    ''' </summary>
    Dim m_FoundIndex As Integer = -1
    Dim m_ShowAdvanced As Boolean = False
    ''' <summary>
    ''' Built once in Operator_Create. Field_selected, btnFind_Click and Operator_Setting test
    ''' cboOperator1.DataSource by reference against these tables, so a rebuilt table would no
    ''' longer match those checks.
    ''' </summary>
    Dim m_TextOperators, m_FlagOperators, m_RelationalOperators As DataTable


#Region " Windows Form Designer generated code "

    ''' <summary>
    ''' The order matters. The operator tables must exist before a field is selected, and
    ''' Field_selected must bind an operator list before Operator_Setting, because the Equals case
    ''' depends on which list is bound. Value_Create comes after both, so it can see the operator
    ''' and field text when deciding whether to load values.
    ''' </summary>
    Public Sub New(ByVal SubType As ZalleviaSubTypeBase, ByVal Field As String, ByVal Value As String, ByVal Compare As ZalleviaCompare, ByVal CaseInsensitive As Boolean, ByVal StartPosition As Integer)
        Me.New()

        ' Me.Text from the designer is used as a format string with the subtype name in {0}, and
        ' SetFormText replaces it again at the end.
        Me.Text = String.Format(Me.Text, SubType.DisplayNameWithCulture)
        m_SubType = SubType
        SetAdvancedOptionColor()
        m_Application = New ZalleviaApplication(SubType.ParentGE.UserCredentials)
        If Not m_Application Is Nothing Then
            m_UserCredentials = m_Application.UserCredentials
        End If

        Operator_Create()
        Field_Fill(Field)
        ' cboField1.Value stays Nothing when Field is empty or matches no Name row, and then the
        ' operator and value combos are left as the designer made them.
        If Not cboField1.Value Is Nothing Then
            Field_selected()
            Operator_Setting(Compare)
        End If
        Value_Create()
        ' The caller passes a 0-based row and the box shows it 1-based, so 0 displays as "1".
        ' btnFind_Click subtracts the 1 again.
        txtStartPosition.Text = (StartPosition + 1).ToString
        chkCaseInsensitive.Checked = CaseInsensitive

        ' Runs last because it sets header captions on columns that only exist once Field_Fill and
        ' Value_Create have bound their tables.
        SetFormText()
    End Sub

    Friend Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

#End Region

    ''' <summary>
    ''' Returns the index of the record if the search was successful.  Otherwise, this field will be -1.
    ''' </summary>
    ''' <value>The index of a record that matches the search criteria, or -1 if no match was found.</value>
    Public ReadOnly Property LastFoundPosition() As Integer
        Get
            Return m_FoundIndex
        End Get
    End Property

    ''' <summary>
    ''' Returns the SubType on which the search was performed.
    ''' </summary>
    ''' <value>ZalleviaSubTypeBase</value>
    Public ReadOnly Property GetSubType() As ZalleviaSubTypeBase
        Get
            Return Me.m_SubType
        End Get
    End Property

    ''' <summary>
    ''' Returns the Field on which the search was performed.
    ''' </summary>
    ''' <value>String</value>
    Public ReadOnly Property GetFieldValue() As String
        Get
            ' Value is the hidden Name column (the ValueMember), not the localized caption the
            ' user sees.
            If Me.cboField1.Value Is Nothing Then
                Return ""
            Else
                Return Me.cboField1.Value.ToString
            End If
        End Get
    End Property

    ''' <summary>
    ''' Returns the Value searched for.
    ''' </summary>
    ''' <value>String</value>
    Public ReadOnly Property GetValueText() As String
        Get
            If Me.cboValue1.Text Is Nothing Then
                Return ""
            Else
                Return Me.cboValue1.Text
            End If
        End Get
    End Property

    ''' <summary>
    ''' Returns the comparison option used in the search.
    ''' </summary>
    ''' <value>ZalleviaCompare</value>
    Public ReadOnly Property GetCompareOperator() As ZalleviaCompare
        Get
            ' Maps the localized operator text back to the enum by comparing it with the same
            ' GetOperatorText results that Operator_Create put into the lists. Both "=" and
            ' "Equals (Case Insensitive)" give Equals, and empty or unknown text also falls back
            ' to Equals. Operator_Setting is the reverse mapping, so the two must change together.
            Dim ls As String
            ls = Me.cboOperator1.Text
            If ls = GEBaseConstants.GetOperatorText("=", m_UserCredentials) OrElse ls = GEBaseConstants.GetOperatorText("Equals (Case Insensitive)", m_UserCredentials) Then
                Return ZalleviaCompare.Equals
            ElseIf ls = GEBaseConstants.GetOperatorText("<>", m_UserCredentials) Then
                Return ZalleviaCompare.NotContains
            ElseIf ls = GEBaseConstants.GetOperatorText("<", m_UserCredentials) Then
                Return ZalleviaCompare.LessThan
            ElseIf ls = GEBaseConstants.GetOperatorText("<=", m_UserCredentials) Then
                Return ZalleviaCompare.LessThanEqualTo
            ElseIf ls = GEBaseConstants.GetOperatorText(">", m_UserCredentials) Then
                Return ZalleviaCompare.GreaterThan
            ElseIf ls = GEBaseConstants.GetOperatorText(">=", m_UserCredentials) Then
                Return ZalleviaCompare.GreaterThanEqualTo
            ElseIf ls = GEBaseConstants.GetOperatorText("Starts With", m_UserCredentials) Then
                Return ZalleviaCompare.Like
            ElseIf ls = GEBaseConstants.GetOperatorText("[ ]", m_UserCredentials) Then
                Return ZalleviaCompare.Contains
            ElseIf ls = GEBaseConstants.GetOperatorText("Does Not Equal", m_UserCredentials) Then
                Return ZalleviaCompare.NotEquals
            ElseIf ls = GEBaseConstants.GetOperatorText("Is Not Null", m_UserCredentials) Then
                Return ZalleviaCompare.IsNotNull
            ElseIf ls = GEBaseConstants.GetOperatorText("Is Null", m_UserCredentials) Then
                Return ZalleviaCompare.IsNull
            Else
                Return ZalleviaCompare.Equals
            End If
        End Get
    End Property


    ''' <summary>
    ''' Returns the search case sensitivity.  If True, the search is not case sensitive.
    ''' </summary>
    ''' <value>Boolean</value>
    Public ReadOnly Property GetCaseInsensitive() As Boolean
        Get
            Return Me.chkCaseInsensitive.Checked
        End Get
    End Property

    ''' <summary>
    ''' Initializes the default value set to the Field combo.
    ''' </summary>
    ''' <param name="STR_FIELD">Specifies the field name.</param>
    Private Sub Field_Fill(ByVal STR_FIELD As String)

        ' Column names come from GEBaseConstants.GetFieldTextName, and the same variables are used
        ' to write the rows and to lay out the columns below.
        Dim ls As String
        Dim lrow As DataRow
        Dim lo_Datacolumn As DataColumn
        Dim ltblValue As New DataTable
        Dim lmetadatafield As EntityFieldMetaData
        Dim strCaption As String
        Dim strValue As String
        Dim strDataType As String

        strCaption = GEBaseConstants.GetFieldTextName("DisplayName")
        strValue = GEBaseConstants.GetFieldTextName("Name")
        strDataType = GEBaseConstants.GetFieldTextName("DataType")
        ls = GEBaseConstants.GetFieldTextName("Description")
        With ltblValue.Columns
            lo_Datacolumn = New DataColumn(strCaption, GetType(System.String))
            .Add(lo_Datacolumn)

            lo_Datacolumn = New DataColumn(strValue, GetType(System.String))
            .Add(lo_Datacolumn)

            lo_Datacolumn = New DataColumn(strDataType, GetType(System.String))
            .Add(lo_Datacolumn)

            lo_Datacolumn = New DataColumn(ls, GetType(System.String))
            .Add(lo_Datacolumn)
        End With

        ' One row per metadata field of the entity named after the subtype. The data type is
        ' stored as GetDataType(SQLDataType), which is the form Field_selected compares against.
        For Each lmetadatafield In m_Application.Entity(m_SubType.Name).EntityMetaData.Fields
            lrow = ltblValue.NewRow
            lrow(strCaption) = Trim(lmetadatafield.DisplayNameWithCulture(m_Application.UserCredentials.CultureID, m_Application.UserCredentials))
            lrow(strValue) = lmetadatafield.Name
            lrow(strDataType) = GEBaseConstants.GetDataType(lmetadatafield.SQLDataType)
            lrow(ls) = lmetadatafield.Description
            ltblValue.Rows.Add(lrow)
        Next

        ' The user sees the trimmed culture-specific display name, while Value carries the field
        ' Name that FindPosition and the value query use.
        cboField1.DataSource = ltblValue
        cboField1.DisplayMember = strCaption
        cboField1.ValueMember = strValue
        cboField1.DropDownWidth = cboField1.Width
        ' An empty field name leaves the combo without a selection.
        If STR_FIELD <> "" Then
            cboField1.Value = STR_FIELD
        End If
        ' The visible widths add up to the full drop-down width. For a width of 300, caption and
        ' description get CInt(123.0) = 123 each and the data type gets 54.
        With cboField1.DisplayLayout.Bands(0)
            .Columns(strValue).Hidden = True
            .Columns(strCaption).Width = CInt(cboField1.DropDownWidth * 0.41)
            .Columns(strDataType).Width = CInt(cboField1.DropDownWidth * 0.18)
            .Columns(ls).Width = CInt(cboField1.DropDownWidth * 0.41)
        End With

    End Sub

    'Sets the text for the form elements
    Private Sub SetFormText()
        ' All captions come from one culture group. btnAdvanced and lblShowAdvancedAlternate start
        ' with opposite captions, which btnAdvanced_Click swaps.
        lblValue.Text = CultureUtility.GetCultureLocal("Frm_ITR_Display_ITR_Title", "Value", m_UserCredentials)
        lblOperator.Text = CultureUtility.GetCultureLocal("Frm_ITR_Display_ITR_Title", "Operator", m_UserCredentials)
        lblField.Text = CultureUtility.GetCultureLocal("Frm_ITR_Display_ITR_Title", "Field", m_UserCredentials)
        GroupBox1.Text = CultureUtility.GetCultureLocal("Frm_ITR_Display_ITR_Title", "Advanced Options", m_UserCredentials)
        Label1.Text = CultureUtility.GetCultureLocal("Frm_ITR_Display_ITR_Title", "Starting Row Position", m_UserCredentials)
        chkCaseInsensitive.Text = CultureUtility.GetCultureLocal("Frm_ITR_Display_ITR_Title", "Case Insensitive", m_UserCredentials)
        lblSearching.Text = CultureUtility.GetCultureLocal("Frm_ITR_Display_ITR_Title", "Searching", m_UserCredentials)
        btnAdvanced.Text = CultureUtility.GetCultureLocal("Frm_ITR_Display_ITR_Title", "Show Advanced", m_UserCredentials)
        btnFind.Text = CultureUtility.GetCultureLocal("Frm_ITR_Display_ITR_Title", "&Find", m_UserCredentials)
        lblShowAdvancedAlternate.Text = CultureUtility.GetCultureLocal("Frm_ITR_Display_ITR_Title", "Hide Advanced", m_UserCredentials)
        btnClose.Text = CultureUtility.GetCultureLocal("Frm_ITR_Display_ITR_Title", "&Close", m_UserCredentials)
        Me.Text = String.Format(CultureUtility.GetCultureLocal("Frm_ITR_Display_ITR_Title", "Find {0}", m_UserCredentials), Me.GetSubType.DisplayNameWithCulture)

        ' The indexes follow the column order created in Field_Fill: 0 caption, 1 name, 2 data
        ' type, 3 description.
        cboField1.DisplayLayout.Bands(0).Columns(0).Header.Caption = CultureUtility.GetCultureLocal("DevelopGenericTierDash", "DisplayName", m_UserCredentials)
        cboField1.DisplayLayout.Bands(0).Columns(1).Header.Caption = CultureUtility.GetCultureLocal("DevelopGenericTierDash", "Name", m_UserCredentials)
        cboField1.DisplayLayout.Bands(0).Columns(2).Header.Caption = CultureUtility.GetCultureLocal("DevelopGenericTierDash", "DataType", m_UserCredentials)
        cboField1.DisplayLayout.Bands(0).Columns(3).Header.Caption = CultureUtility.GetCultureLocal("DevelopGenericTierDash", "Description", m_UserCredentials)

        ' Both the placeholder table and the distinct-value query give the value combo a single
        ' column, so index 0 is always that column.
        cboValue1.DisplayLayout.Bands(0).Columns(0).Header.Caption = CultureUtility.GetCultureLocal("DevelopGenericTier", "Value", m_UserCredentials)

    End Sub

    ''' <summary>
    ''' Chooses the operator list from the selected field's data type. With no selection or an empty
    ''' type, operators and value are disabled. For number, the four text operators are bound and
    ''' the value list is reloaded each time. For Char, only the null tests are bound, and the value
    ''' is cleared and disabled because those tests take no value. Date, Memo and Boolean get the
    ''' relational operators with the value enabled but not reloaded. Any other type leaves both
    ''' combos as they were.
    ''' </summary>
    Private Sub Field_selected()
        Dim ls As String

        With cboField1
            If .SelectedRow Is Nothing Then
                cboOperator1.DataSource = Nothing
                cboOperator1.Enabled = False
                cboValue1.Enabled = False
                cboValue1.Value = ""
            Else
                ls = .SelectedRow.Cells("DataType").Text
                If ls = "" Then
                    cboOperator1.DataSource = Nothing
                    cboOperator1.Enabled = False
                    cboValue1.Enabled = False
                    cboValue1.DataSource = Nothing
                    cboValue1.Text = ""
                    cboValue1.Value = ""
                ElseIf ls = GEBaseConstants.GetDataType("number") Then
                    ' The list is rebound only when a different table is bound; the value list is
                    ' reloaded in either case.
                    If cboOperator1.DataSource IsNot m_TextOperators Then
                        cboOperator1.DataSource = m_TextOperators
                        cboOperator1.Enabled = True
                        cboValue1.Enabled = True
                        BindValueColumn()
                    Else
                        cboValue1.Enabled = True
                        BindValueColumn()
                    End If
                ElseIf ls = GEBaseConstants.GetDataType("Char") Then
                    ' The Char branch does nothing when the flag list is already bound.
                    If cboOperator1.DataSource IsNot m_FlagOperators Then
                        cboOperator1.DataSource = m_FlagOperators
                        cboOperator1.Enabled = True
                        cboValue1.Enabled = False
                        cboValue1.DataSource = Nothing
                        cboValue1.Text = ""
                        cboValue1.Value = ""
                    End If
                ElseIf ls = GEBaseConstants.GetDataType("Date") Then
                    cboOperator1.DataSource = m_RelationalOperators
                    cboOperator1.Enabled = True
                    cboValue1.Enabled = True
                ElseIf ls = GEBaseConstants.GetDataType("Memo") Then
                    cboOperator1.DataSource = m_RelationalOperators
                    cboOperator1.Enabled = True
                    cboValue1.Enabled = True
                ElseIf ls = GEBaseConstants.GetDataType("Boolean") Then
                    cboOperator1.DataSource = m_RelationalOperators
                    cboOperator1.Enabled = True
                    cboValue1.Enabled = True
                End If
            End If
        End With

    End Sub

    ''' <summary>
    ''' Builds three one-column tables whose header is the localized word for operator. Their rows
    ''' are the localized texts that GetCompareOperator and Operator_Setting compare against, so the
    ''' same keys must be used in all three methods. The text list holds 4 rows, the flag list 2 and
    ''' the relational list 6.
    ''' </summary>
    Private Sub Operator_Create()

        Dim ls As String
        Dim lrow As DataRow

        ls = CultureUtility.GetCultureLocal("cmdFields_Capt_Operator", "Operator", m_UserCredentials)
        m_TextOperators = New DataTable
        Dim lo_Datacolumn As DataColumn
        lo_Datacolumn = New DataColumn(ls, GetType(System.String))
        With m_TextOperators
            .Columns.Add(lo_Datacolumn)

            lrow = .NewRow()
            lrow(0) = GEBaseConstants.GetOperatorText("[ ]", m_UserCredentials)
            .Rows.Add(lrow)

            lrow = .NewRow()
            lrow(0) = GEBaseConstants.GetOperatorText("Equals (Case Insensitive)", m_UserCredentials)
            .Rows.Add(lrow)

            lrow = .NewRow()
            lrow(0) = GEBaseConstants.GetOperatorText("Does Not Equal", m_UserCredentials)
            .Rows.Add(lrow)

            lrow = .NewRow()
            lrow(0) = GEBaseConstants.GetOperatorText("Starts With", m_UserCredentials)
            .Rows.Add(lrow)
        End With

        m_FlagOperators = New DataTable
        ' A new DataColumn is made for each table because an ADO.NET column can belong to only one
        ' DataTable.
        lo_Datacolumn = New DataColumn(ls, GetType(System.String))
        With m_FlagOperators
            .Columns.Add(lo_Datacolumn)

            lrow = .NewRow()
            lrow(0) = GEBaseConstants.GetOperatorText("Is Null", m_UserCredentials)
            .Rows.Add(lrow)

            lrow = .NewRow()
            lrow(0) = GEBaseConstants.GetOperatorText("Is Not Null", m_UserCredentials)
            .Rows.Add(lrow)
        End With

        m_RelationalOperators = New DataTable
        lo_Datacolumn = New DataColumn(ls, GetType(System.String))
        With m_RelationalOperators
            .Columns.Add(lo_Datacolumn)

            lrow = .NewRow()
            lrow(0) = GEBaseConstants.GetOperatorText("=", m_UserCredentials)
            .Rows.Add(lrow)

            lrow = .NewRow()
            lrow(0) = GEBaseConstants.GetOperatorText(">", m_UserCredentials)
            .Rows.Add(lrow)

            lrow = .NewRow()
            lrow(0) = GEBaseConstants.GetOperatorText(">=", m_UserCredentials)
            .Rows.Add(lrow)

            lrow = .NewRow()
            lrow(0) = GEBaseConstants.GetOperatorText("<", m_UserCredentials)
            .Rows.Add(lrow)

            lrow = .NewRow()
            lrow(0) = GEBaseConstants.GetOperatorText("<=", m_UserCredentials)
            .Rows.Add(lrow)

            lrow = .NewRow()
            lrow(0) = GEBaseConstants.GetOperatorText("<>", m_UserCredentials)
            .Rows.Add(lrow)
        End With

    End Sub

    ''' <summary>
    ''' Binds a placeholder table with a single empty "Value" row, so the combo has a column to size
    ''' and caption before any query runs. Values are loaded and the combo enabled only when both
    ''' the operator and the field show text; otherwise the combo is disabled.
    ''' </summary>
    Private Sub Value_Create()
        Dim ltbl As New DataTable
        Dim lo_Datacolumn As DataColumn
        Dim lrow As DataRow
        Dim str As String
        str = "Value"
        lo_Datacolumn = New DataColumn(str, GetType(System.String))
        With ltbl
            .Columns.Add(lo_Datacolumn)
            lrow = .NewRow()
            lrow(str) = ""
            .Rows.Add(lrow)
        End With

        cboValue1.DataSource = ltbl
        cboValue1.DisplayMember = str
        cboValue1.ValueMember = str
        cboValue1.DropDownWidth = cboValue1.Width
        With cboValue1.DisplayLayout.Bands(0)
            .Columns(str).Width = cboValue1.DropDownWidth
        End With
        cboValue1.Text = ""
        cboValue1.Value = ""

        If Not cboOperator1.Text Is Nothing AndAlso cboOperator1.Text.Length > 0 Then
            If Not cboField1.Text Is Nothing AndAlso cboField1.Text.Length > 0 Then
                BindValueColumn()
                cboValue1.Enabled = True
            Else
                cboValue1.Enabled = False
            End If
        Else
            cboValue1.Enabled = False
        End If

    End Sub

    ''' <summary>
    ''' Needs a selected operator row; without one it clears and disables the value combo and
    ''' returns. Otherwise it reads the entity's base database and view and fills the combo with the
    ''' field's distinct values, leaving out empty strings and nulls. For bit fields it skips the
    ''' query, so the combo stays enabled but empty. Query errors are published and swallowed, and
    ''' the combo keeps whatever data source it had before.
    ''' </summary>
    Private Sub BindValueColumn()

        Dim ltbloption As DataTable
        Dim ha As New DataAction(m_UserCredentials)
        Dim ls, lfield, lStrDatabase, lstrview As String
        Dim lcboOperator As UltraCombo
        Dim lcboField As UltraCombo
        Dim lcboValue As UltraCombo

        lcboOperator = Me.cboOperator1
        lcboField = Me.cboField1
        lcboValue = Me.cboValue1

        With lcboOperator
            If .SelectedRow Is Nothing Then
                lcboValue.DataSource = Nothing
                lcboValue.Enabled = False
                lcboValue.Text = ""
                Exit Sub
            End If
        End With

        lStrDatabase = m_Application.GetEntityBaseDatabase(m_SubType.Name)
        lstrview = m_Application.GetEntityBaseView(m_SubType.Name)

        With lcboValue
            .Enabled = True
            .Text = ""
            .Value = ""
            If Not ValueCombobox_Bind(lcboField) Then
                ' The field name is bracket-quoted with any "]" doubled, so a field named a]b
                ' becomes [a]]b].
                ls = "[" & Replace(CStr(lcboField.Value), "]", "]]") & "]"
                lfield = "Select distinct " & ls & " from " & lStrDatabase & ".[" & lstrview & "] where Not " & ls & "='' and " & ls & " is not null"
                Try

                    ltbloption = ha.GetDataTable(lfield)
                    .DataSource = ltbloption
                    With .DisplayLayout.Bands(0)
                        If lcboValue.DropDownWidth > 0 Then
                            .Columns("Value").Width = lcboValue.DropDownWidth
                        End If

                    End With
                    ' The caption is set on the first column, whatever name the query gave it.
                    If Not IsNothing(cboValue1.DisplayLayout.Bands(0).Columns(0)) Then
                        cboValue1.DisplayLayout.Bands(0).Columns(0).Header.Caption = CultureUtility.GetCultureLocal("DevelopGenericTier", "Value", m_UserCredentials)
                    End If
                Catch ex As Exception
                    ExceptionManager.Publish(ex)
                End Try

            End If
        End With

    End Sub

    ''' <summary>
    ''' Returns True only when a field row is selected, the subtype is set, and the field's
    ''' SQLDataType is BIT or ISBIT in any letter case, so "bit" also matches. In every other case
    ''' it returns the Boolean default, False.
    ''' </summary>
    Private Function ValueCombobox_Bind(ByVal lCombo As UltraCombo) As Boolean
        If Not (lCombo.SelectedRow Is Nothing) Then
            If Not Me.m_SubType Is Nothing Then
                Dim lda As String
                lda = m_Application.Entity(m_SubType.Name).EntityMetaData.Fields(CType(lCombo.Value, String)).SQLDataType
                If lda.ToUpper = "BIT" OrElse lda.ToUpper = "ISBIT" Then
                    Return True
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' A field and an operator are always required. A value is also required unless the flag list
    ''' is bound, because Is Null and Is Not Null compare against nothing.
    ''' </summary>
    Private Sub btnFind_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFind.Click
        'THIS CODE hv been add so that the result string is not empty
        Dim lif_empty As Boolean = False
        If cboField1.Value Is Nothing OrElse cboOperator1.Value Is Nothing Then
            lif_empty = True

        ElseIf cboField1.Value.ToString = "" Then
            lif_empty = True
        ElseIf cboOperator1.DataSource IsNot m_FlagOperators Then
            If cboValue1.Text Is Nothing OrElse cboValue1.Text.ToString = "" Then
                lif_empty = True
            End If
        End If

        If lif_empty Then
            ZalleviaMessageBox.ShowMsgBox(CultureUtility.GetCultureLocal("Frm_ITR_Display_ITR_Title", "You should press Search button after selecting field, operator and entering the value.", m_UserCredentials), MsgBoxStyle.Information, Me.Text)
            Exit Sub
        End If


        Dim lcursor As Cursor = Cursor.Current
        Try
            Cursor.Current = Cursors.WaitCursor

            ' The search runs on the UI thread, so the progress bar is shown and the advanced
            ' toggle is hidden until the Finally block restores them.
            lblSearching.Visible = True
            pbarSearching.Visible = True
            btnAdvanced.Visible = False

            Dim lintRows, lintStartPos As Integer

            ' Text that is not numeric or is below 2 resets the box to "1" and searches from index
            ' 0. Otherwise the 1-based row becomes 0-based, so "5" gives 4.
            If Not IsNumeric(txtStartPosition.Text) OrElse CType(txtStartPosition.Text, Integer) < 2 Then
                txtStartPosition.Text = "1"
                lintStartPos = 0
            Else
                lintStartPos = CType(txtStartPosition.Text, Integer) - 1
            End If

            ' Starts at -1 so that any other value afterwards marks a row reported by
            ' FindPosition.
            lintRows = -1

            ' A match sets DialogResult to OK, which closes the form when it is shown modally. The
            ' caller then reads LastFoundPosition.
            If m_SubType.FindPosition(cboField1.Value.ToString, cboValue1.Text.ToString, Me.GetCompareOperator, lintRows, chkCaseInsensitive.Checked, lintStartPos) Then
                Me.DialogResult = System.Windows.Forms.DialogResult.OK
            Else
                ' The offer to search again from the first row is made only when the search did
                ' not already start there.
                If lintStartPos > 0 Then
                    Dim lresult As MsgBoxResult = ZalleviaMessageBox.ShowMsgBox(CultureUtility.GetCultureLocal("Frm_ITR_Display_ITR_Title", "Search value not found starting at the indicated row position.  Would you like to search the first row in the set?", m_UserCredentials), _
                        MsgBoxStyle.Information Or MsgBoxStyle.YesNo, Me.Text)
                    If lresult = MsgBoxResult.Yes Then

                        If lresult = MsgBoxResult.Yes AndAlso m_SubType.FindPosition(cboField1.Value.ToString, cboValue1.Text.ToString, Me.GetCompareOperator, lintRows, chkCaseInsensitive.Checked, 0) Then
                            Me.DialogResult = System.Windows.Forms.DialogResult.OK
                        Else
                            ZalleviaMessageBox.ShowMsgBox(CultureUtility.GetCultureLocal("Frm_ITR_Display_ITR_Title", "Search value not found.", m_UserCredentials), MsgBoxStyle.Information, Me.Text)
                        End If
                    End If
                Else
                    ZalleviaMessageBox.ShowMsgBox(CultureUtility.GetCultureLocal("Frm_ITR_Display_ITR_Title", "Search value not found.", m_UserCredentials), MsgBoxStyle.Information, Me.Text)
                End If
            End If

            ' Updated whenever a row index came back, whether from the first search or the retry.
            If Not lintRows = -1 Then
                m_FoundIndex = lintRows
            End If

        Catch ex As Exception
            ExceptionManager.Publish(ex)

        Finally
            lblSearching.Visible = False
            pbarSearching.Visible = False
            btnAdvanced.Visible = True
            Cursor.Current = Cursors.Default
        End Try

    End Sub

    ''' <summary>
    ''' Clamps the reported position into the bar's Minimum to Maximum range, because
    ''' ProgressBar.Value throws outside it. With a range of 0 to 100, 120 shows as 100 and -5 as 0.
    ''' Refresh forces a repaint because the handler runs while btnFind_Click is still inside
    ''' FindPosition.
    ''' </summary>
    Private Sub Field_Progress(ByVal pos As Integer, ByRef Stopflag As Boolean) Handles m_SubType.FindPositionPercentChanged

        If pos < pbarSearching.Minimum Then
            pbarSearching.Value = pbarSearching.Minimum
        ElseIf pos > pbarSearching.Maximum Then
            pbarSearching.Value = pbarSearching.Maximum
        Else
            pbarSearching.Value = pos
        End If
        pbarSearching.Refresh()

    End Sub

    ''' <summary>
    ''' The label holds the opposite caption, so swapping the two texts flips the button between its
    ''' show and hide captions in step with m_ShowAdvanced.
    ''' </summary>
    Private Sub btnAdvanced_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAdvanced.Click
        Dim ls As String = lblShowAdvancedAlternate.Text
        lblShowAdvancedAlternate.Text = btnAdvanced.Text
        btnAdvanced.Text = ls
        m_ShowAdvanced = Not m_ShowAdvanced
        SetAdvancedOptionColor()
    End Sub

    ''' <summary>
    ''' Only the form height changes: 163 when advanced options are on and 107 otherwise. The
    ''' constructor calls this while m_ShowAdvanced is False, so the dialog opens at 107.
    ''' </summary>
    Private Sub SetAdvancedOptionColor()
        If m_ShowAdvanced Then
            Me.Height = 163
        Else
            Me.Height = 107
        End If
    End Sub

    ''' <summary>
    ''' Turns the incoming compare value into the matching localized operator text, for example
    ''' NotContains into "&lt;&gt;". Equals chooses "Equals (Case Insensitive)" when the text list
    ''' is bound and "=" otherwise, so Field_selected must run first. Enum values without a case
    ''' here leave the text unchanged.
    ''' </summary>
    Private Sub Operator_Setting(ByVal Compare As ZalleviaCompare)
        Select Case Compare
            Case ZalleviaCompare.Contains
                cboOperator1.Text = GEBaseConstants.GetOperatorText("[ ]", m_UserCredentials)

            Case ZalleviaCompare.Like
                cboOperator1.Text = GEBaseConstants.GetOperatorText("Starts With", m_UserCredentials)

            Case ZalleviaCompare.NotEquals
                cboOperator1.Text = GEBaseConstants.GetOperatorText("Does Not Equal", m_UserCredentials)

            Case ZalleviaCompare.Equals
                If cboOperator1.DataSource Is m_TextOperators Then
                    cboOperator1.Text = GEBaseConstants.GetOperatorText("Equals (Case Insensitive)", m_UserCredentials)
                Else
                    cboOperator1.Text = GEBaseConstants.GetOperatorText("=", m_UserCredentials)
                End If

            Case ZalleviaCompare.GreaterThan
                cboOperator1.Text = GEBaseConstants.GetOperatorText(">", m_UserCredentials)

            Case ZalleviaCompare.GreaterThanEqualTo
                cboOperator1.Text = GEBaseConstants.GetOperatorText(">=", m_UserCredentials)

            Case ZalleviaCompare.LessThan
                cboOperator1.Text = GEBaseConstants.GetOperatorText("<", m_UserCredentials)

            Case ZalleviaCompare.LessThanEqualTo
                cboOperator1.Text = GEBaseConstants.GetOperatorText("<=", m_UserCredentials)

            Case ZalleviaCompare.NotContains
                cboOperator1.Text = GEBaseConstants.GetOperatorText("<>", m_UserCredentials)

            Case ZalleviaCompare.IsNotNull
                cboOperator1.Text = GEBaseConstants.GetOperatorText("Is Not Null", m_UserCredentials)

            Case ZalleviaCompare.IsNull
                cboOperator1.Text = GEBaseConstants.GetOperatorText("Is Null", m_UserCredentials)
        End Select

    End Sub

    ''' <summary>
    ''' Each new field selection rebuilds the operator and value state through Field_selected.
    ''' </summary>
    Private Sub cboField1_RowSelected(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.RowSelectedEventArgs) Handles cboField1.RowSelected
        Field_selected()

    End Sub

    ''' <summary>
    ''' Each operator selection reloads the distinct values for the current field.
    ''' </summary>
    Private Sub cboOperator1_RowSelected(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.RowSelectedEventArgs) Handles cboOperator1.RowSelected
        BindValueColumn()
    End Sub
End Class
