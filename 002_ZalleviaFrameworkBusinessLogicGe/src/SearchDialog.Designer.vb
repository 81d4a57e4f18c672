Partial Class SearchDialog
	Inherits System.Windows.Forms.Form

	'Form overrides dispose to clean up the component list.
	Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
		If disposing Then
			If Not (components Is Nothing) Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(disposing)
	End Sub

	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer

	Friend WithEvents cboValue1 As Infragistics.Win.UltraWinGrid.UltraCombo
	Friend WithEvents cboOperator1 As Infragistics.Win.UltraWinGrid.UltraCombo
	Friend WithEvents cboField1 As Infragistics.Win.UltraWinGrid.UltraCombo
	Friend WithEvents lblValue As System.Windows.Forms.Label
	Friend WithEvents lblOperator As System.Windows.Forms.Label
	Friend WithEvents lblField As System.Windows.Forms.Label
	Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
	Friend WithEvents Label1 As System.Windows.Forms.Label
	Friend WithEvents txtStartPosition As System.Windows.Forms.TextBox
	Friend WithEvents btnAdvanced As System.Windows.Forms.Button
	Friend WithEvents btnFind As System.Windows.Forms.Button
	Friend WithEvents chkCaseInsensitive As System.Windows.Forms.CheckBox
	Friend WithEvents pbarSearching As System.Windows.Forms.ProgressBar
	Friend WithEvents lblSearching As System.Windows.Forms.Label
	Friend WithEvents lblShowAdvancedAlternate As System.Windows.Forms.Label
	Friend WithEvents btnClose As System.Windows.Forms.Button

	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.  
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(SearchDialog))
        Me.cboValue1 = New Infragistics.Win.UltraWinGrid.UltraCombo
        Me.cboOperator1 = New Infragistics.Win.UltraWinGrid.UltraCombo
        Me.cboField1 = New Infragistics.Win.UltraWinGrid.UltraCombo
        Me.lblValue = New System.Windows.Forms.Label
        Me.lblOperator = New System.Windows.Forms.Label
        Me.lblField = New System.Windows.Forms.Label
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.txtStartPosition = New System.Windows.Forms.TextBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.chkCaseInsensitive = New System.Windows.Forms.CheckBox
        Me.pbarSearching = New System.Windows.Forms.ProgressBar
        Me.lblSearching = New System.Windows.Forms.Label
        Me.btnAdvanced = New System.Windows.Forms.Button
        Me.btnFind = New System.Windows.Forms.Button
        Me.lblShowAdvancedAlternate = New System.Windows.Forms.Label
        Me.btnClose = New System.Windows.Forms.Button
        CType(Me.cboValue1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cboOperator1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cboField1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'cboValue1
        '
        Me.cboValue1.AutoSize = True
        Me.cboValue1.CharacterCasing = System.Windows.Forms.CharacterCasing.Normal
        Me.cboValue1.DisplayMember = ""
        Me.cboValue1.Enabled = False
        Me.cboValue1.Location = New System.Drawing.Point(354, 25)
        Me.cboValue1.Name = "cboValue1"
        Me.cboValue1.Size = New System.Drawing.Size(173, 22)
        Me.cboValue1.TabIndex = 2
        Me.cboValue1.ValueMember = ""
        '
        'cboOperator1
        '
        Me.cboOperator1.AutoSize = True
        Me.cboOperator1.CharacterCasing = System.Windows.Forms.CharacterCasing.Normal
        Me.cboOperator1.Cursor = System.Windows.Forms.Cursors.Default
        Me.cboOperator1.DisplayMember = ""
        Me.cboOperator1.DropDownStyle = Infragistics.Win.UltraWinGrid.UltraComboStyle.DropDownList
        Me.cboOperator1.Enabled = False
        Me.cboOperator1.Location = New System.Drawing.Point(201, 25)
        Me.cboOperator1.Name = "cboOperator1"
        Me.cboOperator1.Size = New System.Drawing.Size(149, 22)
        Me.cboOperator1.TabIndex = 1
        Me.cboOperator1.ValueMember = ""
        '
        'cboField1
        '
        Me.cboField1.AutoSize = True
        Me.cboField1.CharacterCasing = System.Windows.Forms.CharacterCasing.Normal
        Me.cboField1.Cursor = System.Windows.Forms.Cursors.Default
        Me.cboField1.DisplayLayout.AutoFitStyle = Infragistics.Win.UltraWinGrid.AutoFitStyle.ResizeAllColumns
        Me.cboField1.DisplayLayout.ViewStyle = Infragistics.Win.UltraWinGrid.ViewStyle.SingleBand
        Me.cboField1.DisplayMember = ""
        Me.cboField1.DropDownStyle = Infragistics.Win.UltraWinGrid.UltraComboStyle.DropDownList
        Me.cboField1.DropDownWidth = 0
        Me.cboField1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.cboField1.Location = New System.Drawing.Point(6, 25)
        Me.cboField1.Name = "cboField1"
        Me.cboField1.Size = New System.Drawing.Size(192, 21)
        Me.cboField1.TabIndex = 0
        Me.cboField1.ValueMember = ""
        '
        'lblValue
        '
        Me.lblValue.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lblValue.Location = New System.Drawing.Point(357, 5)
        Me.lblValue.Name = "lblValue"
        Me.lblValue.Size = New System.Drawing.Size(163, 15)
        Me.lblValue.TabIndex = 23
        Me.lblValue.Text = "Value"
        '
        'lblOperator
        '
        Me.lblOperator.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lblOperator.Location = New System.Drawing.Point(205, 5)
        Me.lblOperator.Name = "lblOperator"
        Me.lblOperator.Size = New System.Drawing.Size(144, 14)
        Me.lblOperator.TabIndex = 22
        Me.lblOperator.Text = "Operator"
        '
        'lblField
        '
        Me.lblField.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lblField.Location = New System.Drawing.Point(10, 5)
        Me.lblField.Name = "lblField"
        Me.lblField.Size = New System.Drawing.Size(163, 18)
        Me.lblField.TabIndex = 21
        Me.lblField.Text = "Field"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.txtStartPosition)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Controls.Add(Me.chkCaseInsensitive)
        Me.GroupBox1.Location = New System.Drawing.Point(6, 81)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(321, 48)
        Me.GroupBox1.TabIndex = 24
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Advanced Options"
        '
        'txtStartPosition
        '
        Me.txtStartPosition.Location = New System.Drawing.Point(236, 17)
        Me.txtStartPosition.Name = "txtStartPosition"
        Me.txtStartPosition.Size = New System.Drawing.Size(76, 21)
        Me.txtStartPosition.TabIndex = 8
        Me.txtStartPosition.Text = "1"
        Me.txtStartPosition.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(112, 20)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(122, 18)
        Me.Label1.TabIndex = 7
        Me.Label1.Text = "Starting Row Position"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'chkCaseInsensitive
        '
        Me.chkCaseInsensitive.Location = New System.Drawing.Point(12, 20)
        Me.chkCaseInsensitive.Name = "chkCaseInsensitive"
        Me.chkCaseInsensitive.Size = New System.Drawing.Size(91, 19)
        Me.chkCaseInsensitive.TabIndex = 6
        Me.chkCaseInsensitive.Text = "Case Insensitive"
        '
        'pbarSearching
        '
        Me.pbarSearching.Location = New System.Drawing.Point(72, 53)
        Me.pbarSearching.Name = "pbarSearching"
        Me.pbarSearching.Size = New System.Drawing.Size(281, 21)
        Me.pbarSearching.TabIndex = 25
        Me.pbarSearching.Visible = False
        '
        'lblSearching
        '
        Me.lblSearching.Location = New System.Drawing.Point(8, 56)
        Me.lblSearching.Name = "lblSearching"
        Me.lblSearching.Size = New System.Drawing.Size(61, 18)
        Me.lblSearching.TabIndex = 26
        Me.lblSearching.Text = "Searching"
        Me.lblSearching.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.lblSearching.Visible = False
        '
        'btnAdvanced
        '
        Me.btnAdvanced.Location = New System.Drawing.Point(237, 53)
        Me.btnAdvanced.Name = "btnAdvanced"
        Me.btnAdvanced.Size = New System.Drawing.Size(115, 21)
        Me.btnAdvanced.TabIndex = 4
        Me.btnAdvanced.Text = "Show Advanced"
        '
        'btnFind
        '
        Me.btnFind.Location = New System.Drawing.Point(360, 53)
        Me.btnFind.Name = "btnFind"
        Me.btnFind.Size = New System.Drawing.Size(80, 21)
        Me.btnFind.TabIndex = 3
        Me.btnFind.Text = "&Find"
        '
        'lblShowAdvancedAlternate
        '
        Me.lblShowAdvancedAlternate.Location = New System.Drawing.Point(358, 84)
        Me.lblShowAdvancedAlternate.Name = "lblShowAdvancedAlternate"
        Me.lblShowAdvancedAlternate.Size = New System.Drawing.Size(105, 19)
        Me.lblShowAdvancedAlternate.TabIndex = 27
        Me.lblShowAdvancedAlternate.Text = "Hide Advanced"
        Me.lblShowAdvancedAlternate.Visible = False
        '
        'btnClose
        '
        Me.btnClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnClose.Location = New System.Drawing.Point(446, 53)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(80, 21)
        Me.btnClose.TabIndex = 4
        Me.btnClose.Text = "&Close"
        '
        'SearchDialog
        '
        Me.AcceptButton = Me.btnFind
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 14)
        Me.CancelButton = Me.btnClose
        Me.ClientSize = New System.Drawing.Size(532, 147)
        Me.ControlBox = False
        Me.Controls.Add(Me.btnClose)
        Me.Controls.Add(Me.lblShowAdvancedAlternate)
        Me.Controls.Add(Me.btnFind)
        Me.Controls.Add(Me.btnAdvanced)
        Me.Controls.Add(Me.lblSearching)
        Me.Controls.Add(Me.pbarSearching)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.cboValue1)
        Me.Controls.Add(Me.cboOperator1)
        Me.Controls.Add(Me.cboField1)
        Me.Controls.Add(Me.lblValue)
        Me.Controls.Add(Me.lblOperator)
        Me.Controls.Add(Me.lblField)
        Me.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmFind"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Find {0}"
        CType(Me.cboValue1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cboOperator1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cboField1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

End Class
