<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SimpleFindDialog
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(SimpleFindDialog))
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer
        Me.btnSelect = New System.Windows.Forms.Button
        Me.elvFind = New Zallevia.Framework.WindowsControls.EntityListView
        Me.simpleSearchCtl = New Zallevia.Framework.Application.SimpleSearch
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        Me.SuspendLayout()
        '
        'SplitContainer1
        '
        Me.SplitContainer1.BackColor = System.Drawing.Color.Transparent
        Me.SplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer1.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        Me.SplitContainer1.IsSplitterFixed = True
        Me.SplitContainer1.Location = New System.Drawing.Point(0, 0)
        Me.SplitContainer1.Name = "SplitContainer1"
        Me.SplitContainer1.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.Controls.Add(Me.btnSelect)
        Me.SplitContainer1.Panel1.Controls.Add(Me.simpleSearchCtl)
        Me.SplitContainer1.Panel1MinSize = 32
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.Controls.Add(Me.elvFind)
        Me.SplitContainer1.Size = New System.Drawing.Size(603, 199)
        Me.SplitContainer1.SplitterDistance = 32
        Me.SplitContainer1.TabIndex = 0
        '
        'btnSelect
        '
        Me.btnSelect.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnSelect.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnSelect.Enabled = False
        Me.btnSelect.Location = New System.Drawing.Point(520, 8)
        Me.btnSelect.Name = "btnSelect"
        Me.btnSelect.Size = New System.Drawing.Size(80, 21)
        Me.btnSelect.TabIndex = 1
        Me.btnSelect.Text = "Select"
        Me.btnSelect.UseVisualStyleBackColor = True
        '
        'elvFind
        '
        Me.elvFind.AllowDeleteRecord = True
        Me.elvFind.AllowInPlaceEditing = False
        Me.elvFind.AllowNewRecord = True
        Me.elvFind.AllowOpenRecord = True
        Me.elvFind.AllowSorting = True
        Me.elvFind.AllowTogglePreview = False
        Me.elvFind.AlternateRowBackColor = System.Drawing.SystemColors.Window
        Me.elvFind.AutoResize = Zallevia.Framework.WindowsControls.EntityListView.ELVResize.None
        Me.elvFind.BackColor = System.Drawing.Color.Transparent
        Me.elvFind.Caption = ""
        Me.elvFind.Col = 1
        Me.elvFind.CurrencyFormatString = "C"
        Me.elvFind.Dock = System.Windows.Forms.DockStyle.Fill
        Me.elvFind.EnableHierarchy = False
        Me.elvFind.EnablePaging = False
        Me.elvFind.EntityID = CType(-1, Long)
        Me.elvFind.EntityName = ""
        Me.elvFind.ExtraFilterSQL = Nothing
        Me.elvFind.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.elvFind.InPlaceEditMode = Zallevia.Framework.WindowsControls.EntityListView.ELVInPlaceEditMode.Single
        Me.elvFind.Location = New System.Drawing.Point(0, 0)
        Me.elvFind.Mode = CType(-1, Zallevia.Framework.DigitalDashboard.DashboardMode)
        Me.elvFind.Name = "elvFind"
        Me.elvFind.NewRecordParameters = ""
        Me.elvFind.PageSize = 1000
        Me.elvFind.PreviewToggleMode = Zallevia.Framework.WindowsControls.EntityListView.ELVPreviewToggleMode.RecordEdit
        Me.elvFind.ReportName = Nothing
        Me.elvFind.Row = -2
        Me.elvFind.RowBackColor = System.Drawing.SystemColors.Window
        Me.elvFind.ShowCaption = False
        Me.elvFind.ShowStatusBar = True
        Me.elvFind.ShowToolbar = False
        Me.elvFind.Size = New System.Drawing.Size(603, 163)
        Me.elvFind.State = CType(-1, Zallevia.Framework.DigitalDashboard.ComponentState)
        Me.elvFind.TabIndex = 0
        Me.elvFind.ViewID = CType(-1, Long)
        Me.elvFind.ViewSQL = ""
        '
        'simpleSearchCtl
        '
        Me.simpleSearchCtl.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.simpleSearchCtl.BackColor = System.Drawing.Color.Transparent
        Me.simpleSearchCtl.EntityID = CType(-1, Long)
        Me.simpleSearchCtl.EntityName = ""
        Me.simpleSearchCtl.FindMode = Zallevia.Framework.Application.FindMode.SelectOnly
        Me.simpleSearchCtl.HiddenFilter = ""
        Me.simpleSearchCtl.Location = New System.Drawing.Point(12, 8)
        Me.simpleSearchCtl.Name = "simpleSearchCtl"
        Me.simpleSearchCtl.SearchText = ""
        Me.simpleSearchCtl.ShowCaption = True
        Me.simpleSearchCtl.Size = New System.Drawing.Size(521, 22)
        Me.simpleSearchCtl.TabIndex = 0
        '
        'SimpleFindDialog
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(603, 199)
        Me.Controls.Add(Me.SplitContainer1)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "SimpleFindDialog"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Find"
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        Me.SplitContainer1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
    Friend WithEvents elvFind As Zallevia.Framework.WindowsControls.EntityListView
    Friend WithEvents btnSelect As System.Windows.Forms.Button
    Friend WithEvents simpleSearchCtl As Zallevia.Framework.Application.SimpleSearch
End Class
