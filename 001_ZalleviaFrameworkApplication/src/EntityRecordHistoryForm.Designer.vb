<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class EntityRecordHistoryForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents cMnuHistory As System.Windows.Forms.ContextMenu
    Friend WithEvents mnuViewData As System.Windows.Forms.MenuItem
    Friend WithEvents mnuRestoreData As System.Windows.Forms.MenuItem
    Friend WithEvents mnuSep As System.Windows.Forms.MenuItem
    Friend WithEvents cmdViewData As System.Windows.Forms.Button
    Friend WithEvents cmdRestore As System.Windows.Forms.Button
    Friend WithEvents cmdClose As System.Windows.Forms.Button
    Friend WithEvents ugHistory As Infragistics.Win.UltraWinGrid.UltraGrid
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(EntityRecordHistoryForm))
        Dim Appearance1 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance14 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim ScrollBarLook2 As Infragistics.Win.UltraWinScrollBar.ScrollBarLook = New Infragistics.Win.UltraWinScrollBar.ScrollBarLook
        Dim Appearance6 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance7 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Me.cMnuHistory = New System.Windows.Forms.ContextMenu
        Me.mnuViewData = New System.Windows.Forms.MenuItem
        Me.mnuSep = New System.Windows.Forms.MenuItem
        Me.mnuRestoreData = New System.Windows.Forms.MenuItem
        Me.cmdViewData = New System.Windows.Forms.Button
        Me.cmdRestore = New System.Windows.Forms.Button
        Me.cmdClose = New System.Windows.Forms.Button
        Me.ugHistory = New Infragistics.Win.UltraWinGrid.UltraGrid
        Me.lblTotalChanges = New System.Windows.Forms.Label
        CType(Me.ugHistory, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'cMnuHistory
        '
        Me.cMnuHistory.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuViewData, Me.mnuSep, Me.mnuRestoreData})
        '
        'mnuViewData
        '
        Me.mnuViewData.Index = 0
        resources.ApplyResources(Me.mnuViewData, "mnuViewDataCtxtMenu")
        '
        'mnuSep
        '
        Me.mnuSep.Index = 1
        resources.ApplyResources(Me.mnuSep, "mnuSepCtxtMenu")
        '
        'mnuRestoreData
        '
        Me.mnuRestoreData.Index = 2
        resources.ApplyResources(Me.mnuRestoreData, "mnuRestoreDataCxtMenu")
        '
        'cmdViewData
        '
        resources.ApplyResources(Me.cmdViewData, "cmdViewData")
        Me.cmdViewData.Name = "cmdViewData"
        '
        'cmdRestore
        '
        resources.ApplyResources(Me.cmdRestore, "cmdRestore")
        Me.cmdRestore.Name = "cmdRestore"
        '
        'cmdClose
        '
        resources.ApplyResources(Me.cmdClose, "cmdClose")
        Me.cmdClose.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdClose.Name = "cmdClose"
        '
        'ugHistory
        '
        resources.ApplyResources(Me.ugHistory, "ugHistory")
        Me.ugHistory.ContextMenu = Me.cMnuHistory
        Me.ugHistory.Cursor = System.Windows.Forms.Cursors.Default
        Appearance1.BackColor = System.Drawing.Color.FromArgb(CType(CType(227, Byte), Integer), CType(CType(239, Byte), Integer), CType(CType(255, Byte), Integer))
        Appearance1.BackColor2 = System.Drawing.Color.White
        Appearance1.BackGradientStyle = Infragistics.Win.GradientStyle.Vertical
        Me.ugHistory.DisplayLayout.Appearance = Appearance1
        Me.ugHistory.DisplayLayout.AutoFitStyle = Infragistics.Win.UltraWinGrid.AutoFitStyle.ResizeAllColumns
        Me.ugHistory.DisplayLayout.Override.AllowAddNew = Infragistics.Win.UltraWinGrid.AllowAddNew.No
        Me.ugHistory.DisplayLayout.Override.AllowDelete = Infragistics.Win.DefaultableBoolean.False
        Me.ugHistory.DisplayLayout.Override.AllowUpdate = Infragistics.Win.DefaultableBoolean.False
        Me.ugHistory.DisplayLayout.Override.CellClickAction = Infragistics.Win.UltraWinGrid.CellClickAction.RowSelect
        Me.ugHistory.DisplayLayout.Override.ColumnAutoSizeMode = Infragistics.Win.UltraWinGrid.ColumnAutoSizeMode.AllRowsInBand
        Appearance14.BackColor = System.Drawing.Color.FromArgb(CType(CType(227, Byte), Integer), CType(CType(239, Byte), Integer), CType(CType(255, Byte), Integer))
        Appearance14.BackColor2 = System.Drawing.Color.White
        Appearance14.BackGradientStyle = Infragistics.Win.GradientStyle.Vertical
        Me.ugHistory.DisplayLayout.Override.HeaderAppearance = Appearance14
        Me.ugHistory.DisplayLayout.Override.HeaderClickAction = Infragistics.Win.UltraWinGrid.HeaderClickAction.SortMulti
        Me.ugHistory.DisplayLayout.Override.RowSizing = Infragistics.Win.UltraWinGrid.RowSizing.AutoFixed
        Me.ugHistory.DisplayLayout.Override.SelectTypeCell = Infragistics.Win.UltraWinGrid.SelectType.None
        Me.ugHistory.DisplayLayout.Override.SelectTypeCol = Infragistics.Win.UltraWinGrid.SelectType.None
        Me.ugHistory.DisplayLayout.Override.SelectTypeRow = Infragistics.Win.UltraWinGrid.SelectType.Single
        Appearance6.BackColor = System.Drawing.Color.FromArgb(CType(CType(227, Byte), Integer), CType(CType(239, Byte), Integer), CType(CType(255, Byte), Integer))
        Appearance6.BackColor2 = System.Drawing.Color.White
        Appearance6.BackGradientStyle = Infragistics.Win.GradientStyle.Vertical
        ScrollBarLook2.Appearance = Appearance6
        Appearance7.BackColor = System.Drawing.Color.FromArgb(CType(CType(227, Byte), Integer), CType(CType(239, Byte), Integer), CType(CType(255, Byte), Integer))
        ScrollBarLook2.ButtonAppearance = Appearance7
        Me.ugHistory.DisplayLayout.ScrollBarLook = ScrollBarLook2
        Me.ugHistory.DisplayLayout.ScrollBounds = Infragistics.Win.UltraWinGrid.ScrollBounds.ScrollToLastItem
        Me.ugHistory.DisplayLayout.ScrollStyle = Infragistics.Win.UltraWinGrid.ScrollStyle.Immediate
        Me.ugHistory.DisplayLayout.TabNavigation = Infragistics.Win.UltraWinGrid.TabNavigation.NextControl
        Me.ugHistory.DisplayLayout.ViewStyle = Infragistics.Win.UltraWinGrid.ViewStyle.SingleBand
        Me.ugHistory.Name = "ugHistory"
        '
        'lblTotalChanges
        '
        resources.ApplyResources(Me.lblTotalChanges, "lblTotalChanges")
        Me.lblTotalChanges.BackColor = System.Drawing.Color.Transparent
        Me.lblTotalChanges.Name = "lblTotalChanges"
        '
        'RecordHistoryForm
        '
        resources.ApplyResources(Me, "$this")
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(227, Byte), Integer), CType(CType(239, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.CancelButton = Me.cmdClose
        Me.Controls.Add(Me.lblTotalChanges)
        Me.Controls.Add(Me.ugHistory)
        Me.Controls.Add(Me.cmdViewData)
        Me.Controls.Add(Me.cmdRestore)
        Me.Controls.Add(Me.cmdClose)
        Me.MinimizeBox = False
        Me.Name = "RecordHistoryForm"
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        CType(Me.ugHistory, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblTotalChanges As System.Windows.Forms.Label
End Class
