Partial Friend Class ConflictForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents pnlChanges As System.Windows.Forms.Panel
    Friend WithEvents flexConflict As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents wizMain As Zallevia.Framework.WindowsControls.WizardControl
    Friend WithEvents pnlChoice As System.Windows.Forms.Panel
    Friend WithEvents optChoiceNoChange As System.Windows.Forms.RadioButton
    Friend WithEvents optChoiceYouWin As System.Windows.Forms.RadioButton
    Friend WithEvents optChoiceChangeNoConflict As System.Windows.Forms.RadioButton
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents pnlYourChanges As System.Windows.Forms.Panel
    Friend WithEvents txtChanges As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ConflictForm))
        Me.pnlChanges = New System.Windows.Forms.Panel
        Me.Label1 = New System.Windows.Forms.Label
        Me.flexConflict = New C1.Win.C1FlexGrid.C1FlexGrid
        Me.wizMain = New Zallevia.Framework.WindowsControls.WizardControl
        Me.pnlChoice = New System.Windows.Forms.Panel
        Me.optChoiceNoChange = New System.Windows.Forms.RadioButton
        Me.optChoiceYouWin = New System.Windows.Forms.RadioButton
        Me.optChoiceChangeNoConflict = New System.Windows.Forms.RadioButton
        Me.Label2 = New System.Windows.Forms.Label
        Me.pnlYourChanges = New System.Windows.Forms.Panel
        Me.txtChanges = New System.Windows.Forms.TextBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.pnlChanges.SuspendLayout()
        CType(Me.flexConflict, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlChoice.SuspendLayout()
        Me.pnlYourChanges.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlChanges
        '
        Me.pnlChanges.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlChanges.Controls.Add(Me.Label1)
        Me.pnlChanges.Controls.Add(Me.flexConflict)
        Me.pnlChanges.Location = New System.Drawing.Point(0, -4)
        Me.pnlChanges.Name = "pnlChanges"
        Me.pnlChanges.Size = New System.Drawing.Size(593, 205)
        Me.pnlChanges.TabIndex = 9
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(4, 8)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(575, 32)
        Me.Label1.TabIndex = 11
        Me.Label1.Text = "The record you are attempting to update has been modified by another user since y" & _
            "ou started making changes.  Please review the changes other users have made to th" & _
            "e record below:"
        '
        'flexConflict
        '
        Me.flexConflict.AllowEditing = False
        Me.flexConflict.AllowResizing = C1.Win.C1FlexGrid.AllowResizingEnum.Both
        Me.flexConflict.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.flexConflict.ColumnInfo = resources.GetString("flexConflict.ColumnInfo")
        Me.flexConflict.ExtendLastCol = True
        Me.flexConflict.FocusRect = C1.Win.C1FlexGrid.FocusRectEnum.None
        Me.flexConflict.KeyActionEnter = C1.Win.C1FlexGrid.KeyActionEnum.None
        Me.flexConflict.Location = New System.Drawing.Point(1, 44)
        Me.flexConflict.Name = "flexConflict"
        Me.flexConflict.Rows.Count = 1
        Me.flexConflict.Rows.DefaultSize = 18
        Me.flexConflict.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Row
        Me.flexConflict.Size = New System.Drawing.Size(583, 161)
        Me.flexConflict.StyleInfo = resources.GetString("flexConflict.StyleInfo")
        Me.flexConflict.TabIndex = 1
        Me.flexConflict.VisualStyle = C1.Win.C1FlexGrid.VisualStyle.Office2007Silver
        '
        'wizMain
        '
        Me.wizMain.BackEnabled = True
        Me.wizMain.CancelEnabled = True
        Me.wizMain.CurrentStep = 0
        Me.wizMain.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.wizMain.FinishEnabled = True
        Me.wizMain.HelpEnabled = True
        Me.wizMain.Location = New System.Drawing.Point(0, 204)
        Me.wizMain.MinimumSize = New System.Drawing.Size(417, 29)
        Me.wizMain.Name = "wizMain"
        Me.wizMain.NextEnabled = True
        Me.wizMain.ShowBack = True
        Me.wizMain.ShowCancel = True
        Me.wizMain.ShowFinish = True
        Me.wizMain.ShowHelp = False
        Me.wizMain.ShowLine = True
        Me.wizMain.ShowNext = True
        Me.wizMain.Size = New System.Drawing.Size(584, 29)
        Me.wizMain.TabIndex = 0
        '
        'pnlChoice
        '
        Me.pnlChoice.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlChoice.Controls.Add(Me.optChoiceNoChange)
        Me.pnlChoice.Controls.Add(Me.optChoiceYouWin)
        Me.pnlChoice.Controls.Add(Me.optChoiceChangeNoConflict)
        Me.pnlChoice.Controls.Add(Me.Label2)
        Me.pnlChoice.Location = New System.Drawing.Point(100, 217)
        Me.pnlChoice.Name = "pnlChoice"
        Me.pnlChoice.Size = New System.Drawing.Size(383, 181)
        Me.pnlChoice.TabIndex = 13
        '
        'optChoiceNoChange
        '
        Me.optChoiceNoChange.Location = New System.Drawing.Point(15, 104)
        Me.optChoiceNoChange.Name = "optChoiceNoChange"
        Me.optChoiceNoChange.Size = New System.Drawing.Size(506, 27)
        Me.optChoiceNoChange.TabIndex = 4
        Me.optChoiceNoChange.Text = "I do not want to make my changes if it will result in overwriting someone else's " & _
            "changes"
        '
        'optChoiceYouWin
        '
        Me.optChoiceYouWin.Location = New System.Drawing.Point(16, 67)
        Me.optChoiceYouWin.Name = "optChoiceYouWin"
        Me.optChoiceYouWin.Size = New System.Drawing.Size(506, 27)
        Me.optChoiceYouWin.TabIndex = 3
        Me.optChoiceYouWin.Text = "I want my changes applied even if it results in overwriting someone else's change" & _
            "s"
        '
        'optChoiceChangeNoConflict
        '
        Me.optChoiceChangeNoConflict.Checked = True
        Me.optChoiceChangeNoConflict.Location = New System.Drawing.Point(15, 33)
        Me.optChoiceChangeNoConflict.Name = "optChoiceChangeNoConflict"
        Me.optChoiceChangeNoConflict.Size = New System.Drawing.Size(506, 27)
        Me.optChoiceChangeNoConflict.TabIndex = 2
        Me.optChoiceChangeNoConflict.TabStop = True
        Me.optChoiceChangeNoConflict.Text = "Apply my changes where the other user's changes do not conflict with my changes"
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(6, 9)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(274, 17)
        Me.Label2.TabIndex = 0
        Me.Label2.Text = "Please select from the following options:"
        '
        'pnlYourChanges
        '
        Me.pnlYourChanges.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlYourChanges.Controls.Add(Me.txtChanges)
        Me.pnlYourChanges.Controls.Add(Me.Label3)
        Me.pnlYourChanges.Location = New System.Drawing.Point(-4, 217)
        Me.pnlYourChanges.Name = "pnlYourChanges"
        Me.pnlYourChanges.Size = New System.Drawing.Size(592, 181)
        Me.pnlYourChanges.TabIndex = 14
        '
        'txtChanges
        '
        Me.txtChanges.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtChanges.Location = New System.Drawing.Point(2, 25)
        Me.txtChanges.Multiline = True
        Me.txtChanges.Name = "txtChanges"
        Me.txtChanges.ReadOnly = True
        Me.txtChanges.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtChanges.Size = New System.Drawing.Size(581, 153)
        Me.txtChanges.TabIndex = 1
        Me.txtChanges.TabStop = False
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(4, 6)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(361, 16)
        Me.Label3.TabIndex = 0
        Me.Label3.Text = "Below are the changes you attempted to make to the record:"
        '
        'ConflictForm
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 14)
        Me.ClientSize = New System.Drawing.Size(584, 233)
        Me.ControlBox = False
        Me.Controls.Add(Me.pnlYourChanges)
        Me.Controls.Add(Me.pnlChoice)
        Me.Controls.Add(Me.wizMain)
        Me.Controls.Add(Me.pnlChanges)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "ConflictForm"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Zallevia Record Changes"
        Me.pnlChanges.ResumeLayout(False)
        CType(Me.flexConflict, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlChoice.ResumeLayout(False)
        Me.pnlYourChanges.ResumeLayout(False)
        Me.pnlYourChanges.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

End Class
