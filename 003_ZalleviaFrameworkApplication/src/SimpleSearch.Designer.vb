<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SimpleSearch
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim appearance1 As Infragistics.Win.Appearance
        Dim EditorButton1 As Infragistics.Win.UltraWinEditors.EditorButton = New Infragistics.Win.UltraWinEditors.EditorButton("Search")
        appearance1 = New Infragistics.Win.Appearance
        Me.lnklblAdvancedSearch = New System.Windows.Forms.LinkLabel
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.txtSearch = New Infragistics.Win.UltraWinEditors.UltraTextEditor
        Me.ctMenuSearch = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mnuSearch = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuAdvancedSearch = New System.Windows.Forms.ToolStripMenuItem
        CType(Me.txtSearch, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ctMenuSearch.SuspendLayout()
        Me.SuspendLayout()
        '
        'lnklblAdvancedSearch
        '
        Me.lnklblAdvancedSearch.AutoSize = True
        Me.lnklblAdvancedSearch.BackColor = System.Drawing.Color.Transparent
        Me.lnklblAdvancedSearch.Location = New System.Drawing.Point(0, 5)
        Me.lnklblAdvancedSearch.Name = "lnklblAdvancedSearch"
        Me.lnklblAdvancedSearch.Size = New System.Drawing.Size(157, 13)
        Me.lnklblAdvancedSearch.TabIndex = 1
        Me.lnklblAdvancedSearch.TabStop = True
        Me.lnklblAdvancedSearch.Text = "Miscellaneous find text"
        Me.ToolTip1.SetToolTip(Me.lnklblAdvancedSearch, "Click here to Select a filter for %EMPNAME%")
        Me.ToolTip1.ToolTipIcon = System.Windows.Forms.ToolTipIcon.Info
        Me.ToolTip1.ToolTipTitle = "Filters"
        '
        'txtSearch
        '
        Me.txtSearch.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        appearance1.Image = My.Resources.Resources.GetSecondBitmapResource
        appearance1.ImageHAlign = Infragistics.Win.HAlign.Center
        EditorButton1.Appearance = appearance1
        EditorButton1.ButtonStyle = Infragistics.Win.UIElementButtonStyle.Office2007RibbonButton
        EditorButton1.Key = "Search"
        EditorButton1.Text = ""
        Me.txtSearch.ButtonsRight.Add(EditorButton1)
        Me.txtSearch.ContextMenuStrip = Me.ctMenuSearch
        Me.txtSearch.DisplayStyle = Infragistics.Win.EmbeddableElementDisplayStyle.Office2007
        Me.txtSearch.Location = New System.Drawing.Point(163, 0)
        Me.txtSearch.Name = "txtSearch"
        Me.txtSearch.Size = New System.Drawing.Size(418, 21)
        Me.txtSearch.TabIndex = 0
        '
        'ctMenuSearch
        '
        Me.ctMenuSearch.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuSearch, Me.mnuAdvancedSearch})
        Me.ctMenuSearch.Name = "ctMenuSearch"
        Me.ctMenuSearch.Size = New System.Drawing.Size(185, 48)
        '
        'mnuSearch
        '
        Me.mnuSearch.Image = My.Resources.Resources.GetSecondBitmapResource
        Me.mnuSearch.Name = "mnuSearch"
        Me.mnuSearch.ShortcutKeys = System.Windows.Forms.Keys.F3
        Me.mnuSearch.Size = New System.Drawing.Size(184, 22)
        Me.mnuSearch.Text = "Search"
        '
        'mnuAdvancedSearch
        '
        Me.mnuAdvancedSearch.Image = My.Resources.Resources.GetBitmapResource
        Me.mnuAdvancedSearch.Name = "mnuAdvancedSearch"
        Me.mnuAdvancedSearch.ShortcutKeys = System.Windows.Forms.Keys.F4
        Me.mnuAdvancedSearch.Size = New System.Drawing.Size(184, 22)
        Me.mnuAdvancedSearch.Text = "Advanced Search"
        '
        'SimpleSearch
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.Transparent
        Me.Controls.Add(Me.txtSearch)
        Me.Controls.Add(Me.lnklblAdvancedSearch)
        Me.Name = "SimpleSearch"
        Me.Size = New System.Drawing.Size(582, 21)
        CType(Me.txtSearch, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ctMenuSearch.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents lnklblAdvancedSearch As System.Windows.Forms.LinkLabel
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents txtSearch As Infragistics.Win.UltraWinEditors.UltraTextEditor
    Friend WithEvents ctMenuSearch As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents mnuSearch As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuAdvancedSearch As System.Windows.Forms.ToolStripMenuItem

End Class
