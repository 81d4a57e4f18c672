Partial Friend Class FindDialog
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FindDialog))
        Dim UltraGridBand1 As Infragistics.Win.UltraWinGrid.UltraGridBand = New Infragistics.Win.UltraWinGrid.UltraGridBand("Band 0", -1)
        Dim UltraGridColumn1 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn(StringShifter.ShiftChars("ᒭᓒᓜᓙᓕᓊᓢ"))
        Dim UltraGridColumn2 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn("Name")
        Dim UltraGridColumn3 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn(StringShifter.ShiftChars("ᒽᓢᓙᓎ"))
        Dim UltraGridColumn4 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn(StringShifter.ShiftChars("ᒭᓎᓜᓌᓛᓒᓙᓝᓒᓘᓗ"))
        Dim UltraGridBand2 As Infragistics.Win.UltraWinGrid.UltraGridBand = New Infragistics.Win.UltraWinGrid.UltraGridBand("Band 0", -1)
        Dim UltraGridColumn5 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn(StringShifter.ShiftChars("ᒭᓒᓜᓙᓕᓊᓢ"))
        Dim UltraGridColumn6 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn("Name")
        Dim UltraGridColumn7 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn(StringShifter.ShiftChars("ᒽᓢᓙᓎ"))
        Dim UltraGridColumn8 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn(StringShifter.ShiftChars("ᒭᓎᓜᓌᓛᓒᓙᓝᓒᓘᓗ"))
        Dim UltraGridBand3 As Infragistics.Win.UltraWinGrid.UltraGridBand = New Infragistics.Win.UltraWinGrid.UltraGridBand("Band 0", -1)
        Dim UltraGridColumn9 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn(StringShifter.ShiftChars("ᒭᓒᓜᓙᓕᓊᓢ"))
        Dim UltraGridColumn10 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn("Name")
        Dim UltraGridColumn11 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn(StringShifter.ShiftChars("ᒽᓢᓙᓎ"))
        Dim UltraGridColumn12 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn(StringShifter.ShiftChars("ᒭᓎᓜᓌᓛᓒᓙᓝᓒᓘᓗ"))
        Dim UltraGridBand4 As Infragistics.Win.UltraWinGrid.UltraGridBand = New Infragistics.Win.UltraWinGrid.UltraGridBand("Band 0", -1)
        Dim UltraGridColumn13 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn(StringShifter.ShiftChars("ᒭᓒᓜᓙᓕᓊᓢ"))
        Dim UltraGridColumn14 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn("Name")
        Dim UltraGridColumn15 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn(StringShifter.ShiftChars("ᒽᓢᓙᓎ"))
        Dim UltraGridColumn16 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn(StringShifter.ShiftChars("ᒭᓎᓜᓌᓛᓒᓙᓝᓒᓘᓗ"))
        Dim UltraGridBand5 As Infragistics.Win.UltraWinGrid.UltraGridBand = New Infragistics.Win.UltraWinGrid.UltraGridBand("Band 0", -1)
        Dim UltraGridColumn17 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn(StringShifter.ShiftChars("ᒭᓒᓜᓙᓕᓊᓢ"))
        Dim UltraGridColumn18 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn("Name")
        Dim UltraGridColumn19 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn(StringShifter.ShiftChars("ᒽᓢᓙᓎ"))
        Dim UltraGridColumn20 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn(StringShifter.ShiftChars("ᒭᓎᓜᓌᓛᓒᓙᓝᓒᓘᓗ"))
        Dim UltraTab1 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab
        Dim UltraTab2 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab
        Dim UltraTab3 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab
        Me.uTabPageFilter = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl
        Me.cboValue5 = New Infragistics.Win.UltraWinGrid.UltraCombo
        Me.cboValue4 = New Infragistics.Win.UltraWinGrid.UltraCombo
        Me.cboValue3 = New Infragistics.Win.UltraWinGrid.UltraCombo
        Me.cboValue2 = New Infragistics.Win.UltraWinGrid.UltraCombo
        Me.cboValue1 = New Infragistics.Win.UltraWinGrid.UltraCombo
        Me.cboOperator5 = New Infragistics.Win.UltraWinGrid.UltraCombo
        Me.cboField5 = New Infragistics.Win.UltraWinGrid.UltraCombo
        Me.cboOperator4 = New Infragistics.Win.UltraWinGrid.UltraCombo
        Me.cboField4 = New Infragistics.Win.UltraWinGrid.UltraCombo
        Me.cboOperator3 = New Infragistics.Win.UltraWinGrid.UltraCombo
        Me.cboField3 = New Infragistics.Win.UltraWinGrid.UltraCombo
        Me.cboOperator2 = New Infragistics.Win.UltraWinGrid.UltraCombo
        Me.cboField2 = New Infragistics.Win.UltraWinGrid.UltraCombo
        Me.cboOperator1 = New Infragistics.Win.UltraWinGrid.UltraCombo
        Me.cboField1 = New Infragistics.Win.UltraWinGrid.UltraCombo
        Me.lblValue = New System.Windows.Forms.Label
        Me.lblOperator = New System.Windows.Forms.Label
        Me.lblField = New System.Windows.Forms.Label
        Me.uTabPageField = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl
        Me.flexField = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.uTabPageResult = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl
        Me.flexResults = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.btnSelect = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        Me.uTabFind = New Infragistics.Win.UltraWinTabControl.UltraTabControl
        Me.UltraTabSharedControlsPage1 = New Infragistics.Win.UltraWinTabControl.UltraTabSharedControlsPage
        Me.btnFind = New System.Windows.Forms.Button
        Me.uTabPageFilter.SuspendLayout()
        CType(Me.cboValue5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cboValue4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cboValue3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cboValue2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cboValue1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cboOperator5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cboField5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cboOperator4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cboField4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cboOperator3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cboField3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cboOperator2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cboField2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cboOperator1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cboField1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.uTabPageField.SuspendLayout()
        CType(Me.flexField, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.uTabPageResult.SuspendLayout()
        CType(Me.flexResults, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.uTabFind, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.uTabFind.SuspendLayout()
        Me.SuspendLayout()
        '
        'uTabPageFilter
        '
        Me.uTabPageFilter.Controls.Add(Me.cboValue5)
        Me.uTabPageFilter.Controls.Add(Me.cboValue4)
        Me.uTabPageFilter.Controls.Add(Me.cboValue3)
        Me.uTabPageFilter.Controls.Add(Me.cboValue2)
        Me.uTabPageFilter.Controls.Add(Me.cboValue1)
        Me.uTabPageFilter.Controls.Add(Me.cboOperator5)
        Me.uTabPageFilter.Controls.Add(Me.cboField5)
        Me.uTabPageFilter.Controls.Add(Me.cboOperator4)
        Me.uTabPageFilter.Controls.Add(Me.cboField4)
        Me.uTabPageFilter.Controls.Add(Me.cboOperator3)
        Me.uTabPageFilter.Controls.Add(Me.cboField3)
        Me.uTabPageFilter.Controls.Add(Me.cboOperator2)
        Me.uTabPageFilter.Controls.Add(Me.cboField2)
        Me.uTabPageFilter.Controls.Add(Me.cboOperator1)
        Me.uTabPageFilter.Controls.Add(Me.cboField1)
        Me.uTabPageFilter.Controls.Add(Me.lblValue)
        Me.uTabPageFilter.Controls.Add(Me.lblOperator)
        Me.uTabPageFilter.Controls.Add(Me.lblField)
        resources.ApplyResources(Me.uTabPageFilter, "uTabPageFilter")
        Me.uTabPageFilter.Name = "uTabPageFilter"
        '
        'cboValue5
        '
        Me.cboValue5.CharacterCasing = System.Windows.Forms.CharacterCasing.Normal
        Me.cboValue5.Cursor = System.Windows.Forms.Cursors.Default
        Me.cboValue5.DisplayLayout.ScrollBounds = Infragistics.Win.UltraWinGrid.ScrollBounds.ScrollToFill
        Me.cboValue5.DisplayStyle = Infragistics.Win.EmbeddableElementDisplayStyle.Default
        resources.ApplyResources(Me.cboValue5, "cboValue5")
        Me.cboValue5.Name = "cboValue5"
        '
        'cboValue4
        '
        Me.cboValue4.CharacterCasing = System.Windows.Forms.CharacterCasing.Normal
        Me.cboValue4.Cursor = System.Windows.Forms.Cursors.Default
        Me.cboValue4.DisplayLayout.ScrollBounds = Infragistics.Win.UltraWinGrid.ScrollBounds.ScrollToFill
        Me.cboValue4.DisplayStyle = Infragistics.Win.EmbeddableElementDisplayStyle.Default
        resources.ApplyResources(Me.cboValue4, "cboValue4")
        Me.cboValue4.Name = "cboValue4"
        '
        'cboValue3
        '
        Me.cboValue3.CharacterCasing = System.Windows.Forms.CharacterCasing.Normal
        Me.cboValue3.Cursor = System.Windows.Forms.Cursors.Default
        Me.cboValue3.DisplayLayout.ScrollBounds = Infragistics.Win.UltraWinGrid.ScrollBounds.ScrollToFill
        Me.cboValue3.DisplayStyle = Infragistics.Win.EmbeddableElementDisplayStyle.Default
        resources.ApplyResources(Me.cboValue3, "cboValue3")
        Me.cboValue3.Name = "cboValue3"
        '
        'cboValue2
        '
        Me.cboValue2.CharacterCasing = System.Windows.Forms.CharacterCasing.Normal
        Me.cboValue2.Cursor = System.Windows.Forms.Cursors.Default
        Me.cboValue2.DisplayLayout.ScrollBounds = Infragistics.Win.UltraWinGrid.ScrollBounds.ScrollToFill
        Me.cboValue2.DisplayStyle = Infragistics.Win.EmbeddableElementDisplayStyle.Default
        resources.ApplyResources(Me.cboValue2, "cboValue2")
        Me.cboValue2.Name = "cboValue2"
        '
        'cboValue1
        '
        Me.cboValue1.CharacterCasing = System.Windows.Forms.CharacterCasing.Normal
        Me.cboValue1.Cursor = System.Windows.Forms.Cursors.Default
        Me.cboValue1.DisplayLayout.ScrollBounds = Infragistics.Win.UltraWinGrid.ScrollBounds.ScrollToFill
        Me.cboValue1.DisplayStyle = Infragistics.Win.EmbeddableElementDisplayStyle.Default
        resources.ApplyResources(Me.cboValue1, "cboValue1")
        Me.cboValue1.Name = "cboValue1"
        '
        'cboOperator5
        '
        Me.cboOperator5.CharacterCasing = System.Windows.Forms.CharacterCasing.Normal
        Me.cboOperator5.Cursor = System.Windows.Forms.Cursors.Default
        Me.cboOperator5.DisplayLayout.BorderStyle = Infragistics.Win.UIElementBorderStyle.Solid
        Me.cboOperator5.DisplayLayout.ScrollBounds = Infragistics.Win.UltraWinGrid.ScrollBounds.ScrollToFill
        Me.cboOperator5.DisplayStyle = Infragistics.Win.EmbeddableElementDisplayStyle.Default
        Me.cboOperator5.DropDownStyle = Infragistics.Win.UltraWinGrid.UltraComboStyle.DropDownList
        resources.ApplyResources(Me.cboOperator5, "cboOperator5")
        Me.cboOperator5.Name = "cboOperator5"
        '
        'cboField5
        '
        Me.cboField5.CharacterCasing = System.Windows.Forms.CharacterCasing.Normal
        Me.cboField5.Cursor = System.Windows.Forms.Cursors.Default
        Me.cboField5.DisplayLayout.AutoFitStyle = Infragistics.Win.UltraWinGrid.AutoFitStyle.ResizeAllColumns
        UltraGridColumn1.Header.VisiblePosition = 0
        UltraGridColumn1.Width = 50
        UltraGridColumn2.Header.VisiblePosition = 1
        UltraGridColumn2.Width = 46
        UltraGridColumn3.Header.VisiblePosition = 2
        UltraGridColumn3.Width = 25
        UltraGridColumn4.Header.VisiblePosition = 3
        UltraGridColumn4.Width = 50
        UltraGridBand1.Columns.AddRange(New Object() {UltraGridColumn1, UltraGridColumn2, UltraGridColumn3, UltraGridColumn4})
        resources.ApplyResources(UltraGridBand1, "UltraGridBand1")
        Me.cboField5.DisplayLayout.BandsSerializer.Add(UltraGridBand1)
        Me.cboField5.DisplayLayout.BorderStyle = Infragistics.Win.UIElementBorderStyle.Solid
        Me.cboField5.DisplayLayout.ScrollBounds = Infragistics.Win.UltraWinGrid.ScrollBounds.ScrollToFill
        Me.cboField5.DisplayStyle = Infragistics.Win.EmbeddableElementDisplayStyle.Default
        Me.cboField5.DropDownStyle = Infragistics.Win.UltraWinGrid.UltraComboStyle.DropDownList
        resources.ApplyResources(Me.cboField5, "cboField5")
        Me.cboField5.Name = "cboField5"
        Me.cboField5.ValueMember = "Name"
        '
        'cboOperator4
        '
        Me.cboOperator4.CharacterCasing = System.Windows.Forms.CharacterCasing.Normal
        Me.cboOperator4.Cursor = System.Windows.Forms.Cursors.Default
        Me.cboOperator4.DisplayLayout.BorderStyle = Infragistics.Win.UIElementBorderStyle.Solid
        Me.cboOperator4.DisplayLayout.ScrollBounds = Infragistics.Win.UltraWinGrid.ScrollBounds.ScrollToFill
        Me.cboOperator4.DisplayStyle = Infragistics.Win.EmbeddableElementDisplayStyle.Default
        Me.cboOperator4.DropDownStyle = Infragistics.Win.UltraWinGrid.UltraComboStyle.DropDownList
        resources.ApplyResources(Me.cboOperator4, "cboOperator4")
        Me.cboOperator4.Name = "cboOperator4"
        '
        'cboField4
        '
        Me.cboField4.CharacterCasing = System.Windows.Forms.CharacterCasing.Normal
        Me.cboField4.Cursor = System.Windows.Forms.Cursors.Default
        Me.cboField4.DisplayLayout.AutoFitStyle = Infragistics.Win.UltraWinGrid.AutoFitStyle.ResizeAllColumns
        UltraGridColumn5.Header.VisiblePosition = 0
        UltraGridColumn5.Width = 50
        UltraGridColumn6.Header.VisiblePosition = 1
        UltraGridColumn6.Width = 46
        UltraGridColumn7.Header.VisiblePosition = 2
        UltraGridColumn7.Width = 25
        UltraGridColumn8.Header.VisiblePosition = 3
        UltraGridColumn8.Width = 50
        UltraGridBand2.Columns.AddRange(New Object() {UltraGridColumn5, UltraGridColumn6, UltraGridColumn7, UltraGridColumn8})
        resources.ApplyResources(UltraGridBand2, "UltraGridBand2")
        Me.cboField4.DisplayLayout.BandsSerializer.Add(UltraGridBand2)
        Me.cboField4.DisplayLayout.BorderStyle = Infragistics.Win.UIElementBorderStyle.Solid
        Me.cboField4.DisplayLayout.ScrollBounds = Infragistics.Win.UltraWinGrid.ScrollBounds.ScrollToFill
        Me.cboField4.DisplayStyle = Infragistics.Win.EmbeddableElementDisplayStyle.Default
        Me.cboField4.DropDownStyle = Infragistics.Win.UltraWinGrid.UltraComboStyle.DropDownList
        resources.ApplyResources(Me.cboField4, "cboField4")
        Me.cboField4.Name = "cboField4"
        Me.cboField4.ValueMember = "Name"
        '
        'cboOperator3
        '
        Me.cboOperator3.CharacterCasing = System.Windows.Forms.CharacterCasing.Normal
        Me.cboOperator3.Cursor = System.Windows.Forms.Cursors.Default
        Me.cboOperator3.DisplayLayout.BorderStyle = Infragistics.Win.UIElementBorderStyle.Solid
        Me.cboOperator3.DisplayLayout.ScrollBounds = Infragistics.Win.UltraWinGrid.ScrollBounds.ScrollToFill
        Me.cboOperator3.DisplayStyle = Infragistics.Win.EmbeddableElementDisplayStyle.Default
        Me.cboOperator3.DropDownStyle = Infragistics.Win.UltraWinGrid.UltraComboStyle.DropDownList
        resources.ApplyResources(Me.cboOperator3, "cboOperator3")
        Me.cboOperator3.Name = "cboOperator3"
        '
        'cboField3
        '
        Me.cboField3.CharacterCasing = System.Windows.Forms.CharacterCasing.Normal
        Me.cboField3.Cursor = System.Windows.Forms.Cursors.Default
        Me.cboField3.DisplayLayout.AutoFitStyle = Infragistics.Win.UltraWinGrid.AutoFitStyle.ResizeAllColumns
        UltraGridColumn9.Header.VisiblePosition = 0
        UltraGridColumn9.Width = 50
        UltraGridColumn10.Header.VisiblePosition = 1
        UltraGridColumn10.Width = 46
        UltraGridColumn11.Header.VisiblePosition = 2
        UltraGridColumn11.Width = 25
        UltraGridColumn12.Header.VisiblePosition = 3
        UltraGridColumn12.Width = 50
        UltraGridBand3.Columns.AddRange(New Object() {UltraGridColumn9, UltraGridColumn10, UltraGridColumn11, UltraGridColumn12})
        resources.ApplyResources(UltraGridBand3, "UltraGridBand3")
        Me.cboField3.DisplayLayout.BandsSerializer.Add(UltraGridBand3)
        Me.cboField3.DisplayLayout.BorderStyle = Infragistics.Win.UIElementBorderStyle.Solid
        Me.cboField3.DisplayLayout.ScrollBounds = Infragistics.Win.UltraWinGrid.ScrollBounds.ScrollToFill
        Me.cboField3.DisplayStyle = Infragistics.Win.EmbeddableElementDisplayStyle.Default
        Me.cboField3.DropDownStyle = Infragistics.Win.UltraWinGrid.UltraComboStyle.DropDownList
        resources.ApplyResources(Me.cboField3, "cboField3")
        Me.cboField3.Name = "cboField3"
        Me.cboField3.ValueMember = "Name"
        '
        'cboOperator2
        '
        Me.cboOperator2.CharacterCasing = System.Windows.Forms.CharacterCasing.Normal
        Me.cboOperator2.Cursor = System.Windows.Forms.Cursors.Default
        Me.cboOperator2.DisplayLayout.BorderStyle = Infragistics.Win.UIElementBorderStyle.Solid
        Me.cboOperator2.DisplayLayout.ScrollBounds = Infragistics.Win.UltraWinGrid.ScrollBounds.ScrollToFill
        Me.cboOperator2.DisplayStyle = Infragistics.Win.EmbeddableElementDisplayStyle.Default
        Me.cboOperator2.DropDownStyle = Infragistics.Win.UltraWinGrid.UltraComboStyle.DropDownList
        resources.ApplyResources(Me.cboOperator2, "cboOperator2")
        Me.cboOperator2.Name = "cboOperator2"
        '
        'cboField2
        '
        Me.cboField2.CharacterCasing = System.Windows.Forms.CharacterCasing.Normal
        Me.cboField2.Cursor = System.Windows.Forms.Cursors.Default
        Me.cboField2.DisplayLayout.AutoFitStyle = Infragistics.Win.UltraWinGrid.AutoFitStyle.ResizeAllColumns
        UltraGridColumn13.Header.VisiblePosition = 0
        UltraGridColumn13.Width = 50
        UltraGridColumn14.Header.VisiblePosition = 1
        UltraGridColumn14.Width = 46
        UltraGridColumn15.Header.VisiblePosition = 2
        UltraGridColumn15.Width = 25
        UltraGridColumn16.Header.VisiblePosition = 3
        UltraGridColumn16.Width = 50
        UltraGridBand4.Columns.AddRange(New Object() {UltraGridColumn13, UltraGridColumn14, UltraGridColumn15, UltraGridColumn16})
        resources.ApplyResources(UltraGridBand4, "UltraGridBand4")
        Me.cboField2.DisplayLayout.BandsSerializer.Add(UltraGridBand4)
        Me.cboField2.DisplayLayout.BorderStyle = Infragistics.Win.UIElementBorderStyle.Solid
        Me.cboField2.DisplayLayout.ScrollBounds = Infragistics.Win.UltraWinGrid.ScrollBounds.ScrollToFill
        Me.cboField2.DisplayStyle = Infragistics.Win.EmbeddableElementDisplayStyle.Default
        Me.cboField2.DropDownStyle = Infragistics.Win.UltraWinGrid.UltraComboStyle.DropDownList
        resources.ApplyResources(Me.cboField2, "cboField2")
        Me.cboField2.Name = "cboField2"
        Me.cboField2.ValueMember = "Name"
        '
        'cboOperator1
        '
        Me.cboOperator1.CharacterCasing = System.Windows.Forms.CharacterCasing.Normal
        Me.cboOperator1.Cursor = System.Windows.Forms.Cursors.Default
        Me.cboOperator1.DisplayLayout.BorderStyle = Infragistics.Win.UIElementBorderStyle.Solid
        Me.cboOperator1.DisplayLayout.ScrollBounds = Infragistics.Win.UltraWinGrid.ScrollBounds.ScrollToFill
        Me.cboOperator1.DisplayStyle = Infragistics.Win.EmbeddableElementDisplayStyle.Default
        Me.cboOperator1.DropDownStyle = Infragistics.Win.UltraWinGrid.UltraComboStyle.DropDownList
        resources.ApplyResources(Me.cboOperator1, "cboOperator1")
        Me.cboOperator1.Name = "cboOperator1"
        '
        'cboField1
        '
        Me.cboField1.CharacterCasing = System.Windows.Forms.CharacterCasing.Normal
        Me.cboField1.Cursor = System.Windows.Forms.Cursors.Default
        Me.cboField1.DisplayLayout.AutoFitStyle = Infragistics.Win.UltraWinGrid.AutoFitStyle.ResizeAllColumns
        UltraGridColumn17.Header.VisiblePosition = 0
        UltraGridColumn17.Width = 50
        UltraGridColumn18.Header.VisiblePosition = 1
        UltraGridColumn18.Width = 46
        UltraGridColumn19.Header.VisiblePosition = 2
        UltraGridColumn19.Width = 25
        UltraGridColumn20.Header.VisiblePosition = 3
        UltraGridColumn20.Width = 50
        UltraGridBand5.Columns.AddRange(New Object() {UltraGridColumn17, UltraGridColumn18, UltraGridColumn19, UltraGridColumn20})
        resources.ApplyResources(UltraGridBand5, "UltraGridBand5")
        Me.cboField1.DisplayLayout.BandsSerializer.Add(UltraGridBand5)
        Me.cboField1.DisplayLayout.BorderStyle = Infragistics.Win.UIElementBorderStyle.Solid
        Me.cboField1.DisplayLayout.ScrollBounds = Infragistics.Win.UltraWinGrid.ScrollBounds.ScrollToFill
        Me.cboField1.DisplayLayout.ViewStyle = Infragistics.Win.UltraWinGrid.ViewStyle.SingleBand
        Me.cboField1.DisplayStyle = Infragistics.Win.EmbeddableElementDisplayStyle.Default
        Me.cboField1.DropDownStyle = Infragistics.Win.UltraWinGrid.UltraComboStyle.DropDownList
        Me.cboField1.DropDownWidth = 0
        resources.ApplyResources(Me.cboField1, "cboField1")
        Me.cboField1.Name = "cboField1"
        '
        'lblValue
        '
        resources.ApplyResources(Me.lblValue, "lblValue")
        Me.lblValue.Name = "lblValue"
        '
        'lblOperator
        '
        resources.ApplyResources(Me.lblOperator, "lblOperator")
        Me.lblOperator.Name = "lblOperator"
        '
        'lblField
        '
        resources.ApplyResources(Me.lblField, "lblField")
        Me.lblField.Name = "lblField"
        '
        'uTabPageField
        '
        Me.uTabPageField.Controls.Add(Me.flexField)
        resources.ApplyResources(Me.uTabPageField, "uTabPageField")
        Me.uTabPageField.Name = "uTabPageField"
        '
        'flexField
        '
        resources.ApplyResources(Me.flexField, "flexField")
        Me.flexField.ExtendLastCol = True
        Me.flexField.Name = "flexField"
        Me.flexField.Rows.Count = 1
        Me.flexField.Rows.DefaultSize = 18
        Me.flexField.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Row
        Me.flexField.StyleInfo = resources.GetString("flexField.StyleInfo")
        '
        'uTabPageResult
        '
        Me.uTabPageResult.Controls.Add(Me.flexResults)
        resources.ApplyResources(Me.uTabPageResult, "uTabPageResult")
        Me.uTabPageResult.Name = "uTabPageResult"
        '
        'flexResults
        '
        Me.flexResults.AllowEditing = False
        resources.ApplyResources(Me.flexResults, "flexResults")
        Me.flexResults.AutoSearch = C1.Win.C1FlexGrid.AutoSearchEnum.FromTop
        Me.flexResults.ExtendLastCol = True
        Me.flexResults.FocusRect = C1.Win.C1FlexGrid.FocusRectEnum.None
        Me.flexResults.KeyActionEnter = C1.Win.C1FlexGrid.KeyActionEnum.None
        Me.flexResults.Name = "flexResults"
        Me.flexResults.Rows.Count = 1
        Me.flexResults.Rows.DefaultSize = 18
        Me.flexResults.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Row
        Me.flexResults.StyleInfo = resources.GetString("flexResults.StyleInfo")
        '
        'btnSelect
        '
        resources.ApplyResources(Me.btnSelect, "btnSelect")
        Me.btnSelect.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnSelect.Name = "btnSelect"
        '
        'btnCancel
        '
        resources.ApplyResources(Me.btnCancel, "btnCancel")
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Name = "btnCancel"
        '
        'uTabFind
        '
        resources.ApplyResources(Me.uTabFind, "uTabFind")
        Me.uTabFind.Controls.Add(Me.UltraTabSharedControlsPage1)
        Me.uTabFind.Controls.Add(Me.uTabPageFilter)
        Me.uTabFind.Controls.Add(Me.uTabPageField)
        Me.uTabFind.Controls.Add(Me.uTabPageResult)
        Me.uTabFind.Name = "uTabFind"
        Me.uTabFind.SharedControlsPage = Me.UltraTabSharedControlsPage1
        UltraTab1.Key = "Filter"
        UltraTab1.TabPage = Me.uTabPageFilter
        resources.ApplyResources(UltraTab1, "UltraTab1")
        UltraTab2.Key = "Field"
        UltraTab2.TabPage = Me.uTabPageField
        resources.ApplyResources(UltraTab2, "UltraTab2")
        UltraTab3.Key = "Result"
        UltraTab3.TabPage = Me.uTabPageResult
        resources.ApplyResources(UltraTab3, "UltraTab3")
        Me.uTabFind.Tabs.AddRange(New Infragistics.Win.UltraWinTabControl.UltraTab() {UltraTab1, UltraTab2, UltraTab3})
        Me.uTabFind.UseOsThemes = Infragistics.Win.DefaultableBoolean.[False]
        '
        'UltraTabSharedControlsPage1
        '
        resources.ApplyResources(Me.UltraTabSharedControlsPage1, "UltraTabSharedControlsPage1")
        Me.UltraTabSharedControlsPage1.Name = "UltraTabSharedControlsPage1"
        '
        'btnFind
        '
        resources.ApplyResources(Me.btnFind, "btnFind")
        Me.btnFind.Name = "btnFind"
        '
        'FindDialog
        '
        Me.AcceptButton = Me.btnFind
        resources.ApplyResources(Me, "$this")
        Me.CancelButton = Me.btnCancel
        Me.ControlBox = False
        Me.Controls.Add(Me.btnFind)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnSelect)
        Me.Controls.Add(Me.uTabFind)
        Me.Name = StringShifter.ShiftChars("ᒰᓎᓗᓎᓛᓒᓌᒯᓒᓗᓍᒭᓒᓊᓕᓘᓐ")
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.uTabPageFilter.ResumeLayout(False)
        Me.uTabPageFilter.PerformLayout()
        CType(Me.cboValue5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cboValue4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cboValue3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cboValue2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cboValue1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cboOperator5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cboField5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cboOperator4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cboField4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cboOperator3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cboField3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cboOperator2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cboField2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cboOperator1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cboField1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.uTabPageField.ResumeLayout(False)
        CType(Me.flexField, System.ComponentModel.ISupportInitialize).EndInit()
        Me.uTabPageResult.ResumeLayout(False)
        CType(Me.flexResults, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.uTabFind, System.ComponentModel.ISupportInitialize).EndInit()
        Me.uTabFind.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
