Partial Class EntityPropertiesForm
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

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents tabPanel As Infragistics.Win.UltraWinTabControl.UltraTabControl
    Friend WithEvents tabAll As Infragistics.Win.UltraWinTabControl.UltraTabSharedControlsPage
    Friend WithEvents tabGeneral As Infragistics.Win.UltraWinTabControl.UltraTabPageControl
    Friend WithEvents tabFields As Infragistics.Win.UltraWinTabControl.UltraTabPageControl
    Friend WithEvents tabRecentActivity As Infragistics.Win.UltraWinTabControl.UltraTabPageControl
    Friend WithEvents tabDeleted As Infragistics.Win.UltraWinTabControl.UltraTabPageControl
    Friend WithEvents ugDeleted As Infragistics.Win.UltraWinGrid.UltraGrid
    Friend WithEvents udDeletedRecords As Infragistics.Win.UltraWinDataSource.UltraDataSource
    Friend WithEvents tabActivity As Infragistics.Win.UltraWinTabControl.UltraTabControl
    Friend WithEvents tabInnerActivity As Infragistics.Win.UltraWinTabControl.UltraTabSharedControlsPage
    Friend WithEvents tabRecentDetail As Infragistics.Win.UltraWinTabControl.UltraTabPageControl
    Friend WithEvents tabByUser As Infragistics.Win.UltraWinTabControl.UltraTabPageControl
    Friend WithEvents tabByDate As Infragistics.Win.UltraWinTabControl.UltraTabPageControl
    Friend WithEvents ugDetail As Infragistics.Win.UltraWinGrid.UltraGrid
    Friend WithEvents udDetail As Infragistics.Win.UltraWinDataSource.UltraDataSource
    Friend WithEvents ugByUser As Infragistics.Win.UltraWinGrid.UltraGrid
    Friend WithEvents udByUser As Infragistics.Win.UltraWinDataSource.UltraDataSource
    Friend WithEvents ugByDate As Infragistics.Win.UltraWinGrid.UltraGrid
    Friend WithEvents udByDate As Infragistics.Win.UltraWinDataSource.UltraDataSource
    Friend WithEvents ugFields As Infragistics.Win.UltraWinGrid.UltraGrid
    Friend WithEvents udFields As Infragistics.Win.UltraWinDataSource.UltraDataSource
    Friend WithEvents lnklblService As System.Windows.Forms.LinkLabel
    Friend WithEvents txtDescription As System.Windows.Forms.TextBox
    Friend WithEvents lblSizeDisplay As System.Windows.Forms.Label
    Friend WithEvents lblContainsDisplay As System.Windows.Forms.Label
    Friend WithEvents lblSize As System.Windows.Forms.Label
    Friend WithEvents lblContains As System.Windows.Forms.Label
    Friend WithEvents cmdRefresh As System.Windows.Forms.Button
    Friend WithEvents cmdClose As System.Windows.Forms.Button
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents ctxDelete As System.Windows.Forms.ContextMenu
    Friend WithEvents mnuUnDelete As System.Windows.Forms.MenuItem
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim UltraGridBand1 As Infragistics.Win.UltraWinGrid.UltraGridBand = New Infragistics.Win.UltraWinGrid.UltraGridBand("", -1)
        Dim UltraGridColumn1 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn("Date")
        Dim UltraGridColumn2 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn("User")
        Dim UltraGridColumn3 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn("EntityRecordNUM")
        Dim UltraGridColumn4 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn("EntityActivitytType")
        Dim UltraDataColumn1 As Infragistics.Win.UltraWinDataSource.UltraDataColumn = New Infragistics.Win.UltraWinDataSource.UltraDataColumn("Date")
        Dim UltraDataColumn2 As Infragistics.Win.UltraWinDataSource.UltraDataColumn = New Infragistics.Win.UltraWinDataSource.UltraDataColumn("User")
        Dim UltraDataColumn3 As Infragistics.Win.UltraWinDataSource.UltraDataColumn = New Infragistics.Win.UltraWinDataSource.UltraDataColumn("EntityRecordNUM")
        Dim UltraDataColumn4 As Infragistics.Win.UltraWinDataSource.UltraDataColumn = New Infragistics.Win.UltraWinDataSource.UltraDataColumn("EntityActivitytType")
        Dim UltraGridBand2 As Infragistics.Win.UltraWinGrid.UltraGridBand = New Infragistics.Win.UltraWinGrid.UltraGridBand("", -1)
        Dim UltraGridColumn5 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn("Date")
        Dim UltraGridColumn6 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn("User")
        Dim UltraGridColumn7 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn("EntityRecordNUM")
        Dim UltraGridColumn8 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn("EntityActivitytType")
        Dim UltraDataColumn5 As Infragistics.Win.UltraWinDataSource.UltraDataColumn = New Infragistics.Win.UltraWinDataSource.UltraDataColumn("Date")
        Dim UltraDataColumn6 As Infragistics.Win.UltraWinDataSource.UltraDataColumn = New Infragistics.Win.UltraWinDataSource.UltraDataColumn("User")
        Dim UltraDataColumn7 As Infragistics.Win.UltraWinDataSource.UltraDataColumn = New Infragistics.Win.UltraWinDataSource.UltraDataColumn("EntityRecordNUM")
        Dim UltraDataColumn8 As Infragistics.Win.UltraWinDataSource.UltraDataColumn = New Infragistics.Win.UltraWinDataSource.UltraDataColumn("EntityActivitytType")
        Dim UltraGridBand3 As Infragistics.Win.UltraWinGrid.UltraGridBand = New Infragistics.Win.UltraWinGrid.UltraGridBand("", -1)
        Dim UltraGridColumn9 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn("Date")
        Dim UltraGridColumn10 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn("User")
        Dim UltraGridColumn11 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn("EntityRecordNUM")
        Dim UltraGridColumn12 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn("EntityActivitytType")
        Dim UltraDataColumn9 As Infragistics.Win.UltraWinDataSource.UltraDataColumn = New Infragistics.Win.UltraWinDataSource.UltraDataColumn("Date")
        Dim UltraDataColumn10 As Infragistics.Win.UltraWinDataSource.UltraDataColumn = New Infragistics.Win.UltraWinDataSource.UltraDataColumn("User")
        Dim UltraDataColumn11 As Infragistics.Win.UltraWinDataSource.UltraDataColumn = New Infragistics.Win.UltraWinDataSource.UltraDataColumn("EntityRecordNUM")
        Dim UltraDataColumn12 As Infragistics.Win.UltraWinDataSource.UltraDataColumn = New Infragistics.Win.UltraWinDataSource.UltraDataColumn("EntityActivitytType")
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(EntityPropertiesForm))
        Dim UltraGridBand4 As Infragistics.Win.UltraWinGrid.UltraGridBand = New Infragistics.Win.UltraWinGrid.UltraGridBand("", -1)
        Dim UltraGridColumn13 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn("Name")
        Dim UltraGridColumn14 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn("Type")
        Dim UltraGridColumn15 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn("Required")
        Dim UltraGridColumn16 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn("Description")
        Dim UltraGridColumn17 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn("Field")
        Dim UltraDataColumn13 As Infragistics.Win.UltraWinDataSource.UltraDataColumn = New Infragistics.Win.UltraWinDataSource.UltraDataColumn("Name")
        Dim UltraDataColumn14 As Infragistics.Win.UltraWinDataSource.UltraDataColumn = New Infragistics.Win.UltraWinDataSource.UltraDataColumn("Type")
        Dim UltraDataColumn15 As Infragistics.Win.UltraWinDataSource.UltraDataColumn = New Infragistics.Win.UltraWinDataSource.UltraDataColumn("Required")
        Dim UltraDataColumn16 As Infragistics.Win.UltraWinDataSource.UltraDataColumn = New Infragistics.Win.UltraWinDataSource.UltraDataColumn("Description")
        Dim UltraDataColumn17 As Infragistics.Win.UltraWinDataSource.UltraDataColumn = New Infragistics.Win.UltraWinDataSource.UltraDataColumn("Field")
        Dim UltraTab1 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab
        Dim UltraTab2 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab
        Dim UltraTab3 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab
        Dim UltraGridBand5 As Infragistics.Win.UltraWinGrid.UltraGridBand = New Infragistics.Win.UltraWinGrid.UltraGridBand("", -1)
        Dim UltraGridColumn18 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn("EntityActivityID")
        Dim UltraGridColumn19 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn("EntityRecordNUM")
        Dim UltraGridColumn20 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn("EntitySize")
        Dim UltraGridColumn21 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn("Date")
        Dim UltraGridColumn22 As Infragistics.Win.UltraWinGrid.UltraGridColumn = New Infragistics.Win.UltraWinGrid.UltraGridColumn("EntityRecordCount")
        Dim UltraDataColumn18 As Infragistics.Win.UltraWinDataSource.UltraDataColumn = New Infragistics.Win.UltraWinDataSource.UltraDataColumn("EntityActivityID")
        Dim UltraDataColumn19 As Infragistics.Win.UltraWinDataSource.UltraDataColumn = New Infragistics.Win.UltraWinDataSource.UltraDataColumn("EntityRecordNUM")
        Dim UltraDataColumn20 As Infragistics.Win.UltraWinDataSource.UltraDataColumn = New Infragistics.Win.UltraWinDataSource.UltraDataColumn("EntitySize")
        Dim UltraDataColumn21 As Infragistics.Win.UltraWinDataSource.UltraDataColumn = New Infragistics.Win.UltraWinDataSource.UltraDataColumn("Date")
        Dim UltraDataColumn22 As Infragistics.Win.UltraWinDataSource.UltraDataColumn = New Infragistics.Win.UltraWinDataSource.UltraDataColumn("EntityRecordCount")
        Dim UltraTab5 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab
        Dim UltraTab6 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab
        Dim UltraTab7 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab
        Dim UltraTab4 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab
        Me.tabRecentDetail = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl
        Me.ugDetail = New Infragistics.Win.UltraWinGrid.UltraGrid
        Me.udDetail = New Infragistics.Win.UltraWinDataSource.UltraDataSource
        Me.tabByUser = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl
        Me.ugByUser = New Infragistics.Win.UltraWinGrid.UltraGrid
        Me.udByUser = New Infragistics.Win.UltraWinDataSource.UltraDataSource
        Me.tabByDate = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl
        Me.ugByDate = New Infragistics.Win.UltraWinGrid.UltraGrid
        Me.udByDate = New Infragistics.Win.UltraWinDataSource.UltraDataSource
        Me.tabGeneral = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl
        Me.PictureBox1 = New System.Windows.Forms.PictureBox
        Me.cmdRefresh = New System.Windows.Forms.Button
        Me.lblContains = New System.Windows.Forms.Label
        Me.lblSize = New System.Windows.Forms.Label
        Me.lblContainsDisplay = New System.Windows.Forms.Label
        Me.lblSizeDisplay = New System.Windows.Forms.Label
        Me.txtDescription = New System.Windows.Forms.TextBox
        Me.lnklblService = New System.Windows.Forms.LinkLabel
        Me.tabFields = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl
        Me.ugFields = New Infragistics.Win.UltraWinGrid.UltraGrid
        Me.udFields = New Infragistics.Win.UltraWinDataSource.UltraDataSource
        Me.tabRecentActivity = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl
        Me.tabActivity = New Infragistics.Win.UltraWinTabControl.UltraTabControl
        Me.tabInnerActivity = New Infragistics.Win.UltraWinTabControl.UltraTabSharedControlsPage
        Me.tabDeleted = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl
        Me.ugDeleted = New Infragistics.Win.UltraWinGrid.UltraGrid
        Me.ctxDelete = New System.Windows.Forms.ContextMenu
        Me.mnuUnDelete = New System.Windows.Forms.MenuItem
        Me.udDeletedRecords = New Infragistics.Win.UltraWinDataSource.UltraDataSource
        Me.tabPanel = New Infragistics.Win.UltraWinTabControl.UltraTabControl
        Me.tabAll = New Infragistics.Win.UltraWinTabControl.UltraTabSharedControlsPage
        Me.cmdClose = New System.Windows.Forms.Button
        Me.tabRecentDetail.SuspendLayout()
        CType(Me.ugDetail, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.udDetail, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabByUser.SuspendLayout()
        CType(Me.ugByUser, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.udByUser, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabByDate.SuspendLayout()
        CType(Me.ugByDate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.udByDate, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabGeneral.SuspendLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabFields.SuspendLayout()
        CType(Me.ugFields, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.udFields, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabRecentActivity.SuspendLayout()
        CType(Me.tabActivity, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabActivity.SuspendLayout()
        Me.tabDeleted.SuspendLayout()
        CType(Me.ugDeleted, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.udDeletedRecords, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.tabPanel, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'tabRecentDetail
        '
        Me.tabRecentDetail.Controls.Add(Me.ugDetail)
        Me.tabRecentDetail.Location = New System.Drawing.Point(-10000, -10000)
        Me.tabRecentDetail.Name = "tabRecentDetail"
        Me.tabRecentDetail.Padding = New System.Windows.Forms.Padding(2)
        Me.tabRecentDetail.Size = New System.Drawing.Size(346, 286)
        '
        'ugDetail
        '
        Me.ugDetail.Cursor = System.Windows.Forms.Cursors.Default
        Me.ugDetail.DataSource = Me.udDetail
        UltraGridColumn1.Header.VisiblePosition = 0
        UltraGridColumn2.Header.VisiblePosition = 1
        UltraGridColumn3.Header.VisiblePosition = 2
        UltraGridColumn4.Header.VisiblePosition = 3
        UltraGridBand1.Columns.AddRange(New Object() {UltraGridColumn1, UltraGridColumn2, UltraGridColumn3, UltraGridColumn4})
        Me.ugDetail.DisplayLayout.BandsSerializer.Add(UltraGridBand1)
        Me.ugDetail.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ugDetail.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ugDetail.Location = New System.Drawing.Point(2, 2)
        Me.ugDetail.Name = "ugDetail"
        Me.ugDetail.Size = New System.Drawing.Size(342, 282)
        Me.ugDetail.TabIndex = 0
        '
        'udDetail
        '
        Me.udDetail.AllowAdd = False
        Me.udDetail.AllowDelete = False
        UltraDataColumn3.DataType = GetType(Long)
        Me.udDetail.Band.Columns.AddRange(New Object() {UltraDataColumn1, UltraDataColumn2, UltraDataColumn3, UltraDataColumn4})
        Me.udDetail.ReadOnly = True
        '
        'tabByUser
        '
        Me.tabByUser.Controls.Add(Me.ugByUser)
        Me.tabByUser.Location = New System.Drawing.Point(-10000, -10000)
        Me.tabByUser.Name = "tabByUser"
        Me.tabByUser.Padding = New System.Windows.Forms.Padding(2)
        Me.tabByUser.Size = New System.Drawing.Size(346, 286)
        '
        'ugByUser
        '
        Me.ugByUser.Cursor = System.Windows.Forms.Cursors.Default
        Me.ugByUser.DataSource = Me.udByUser
        UltraGridColumn5.Header.VisiblePosition = 0
        UltraGridColumn6.Header.VisiblePosition = 1
        UltraGridColumn7.Header.VisiblePosition = 2
        UltraGridColumn8.Header.VisiblePosition = 3
        UltraGridBand2.Columns.AddRange(New Object() {UltraGridColumn5, UltraGridColumn6, UltraGridColumn7, UltraGridColumn8})
        Me.ugByUser.DisplayLayout.BandsSerializer.Add(UltraGridBand2)
        Me.ugByUser.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ugByUser.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ugByUser.Location = New System.Drawing.Point(2, 2)
        Me.ugByUser.Name = "ugByUser"
        Me.ugByUser.Size = New System.Drawing.Size(342, 282)
        Me.ugByUser.TabIndex = 0
        '
        'udByUser
        '
        Me.udByUser.AllowAdd = False
        Me.udByUser.AllowDelete = False
        Me.udByUser.Band.Columns.AddRange(New Object() {UltraDataColumn5, UltraDataColumn6, UltraDataColumn7, UltraDataColumn8})
        Me.udByUser.ReadOnly = True
        '
        'tabByDate
        '
        Me.tabByDate.Controls.Add(Me.ugByDate)
        Me.tabByDate.Location = New System.Drawing.Point(2, 24)
        Me.tabByDate.Name = "tabByDate"
        Me.tabByDate.Padding = New System.Windows.Forms.Padding(2)
        Me.tabByDate.Size = New System.Drawing.Size(346, 286)
        '
        'ugByDate
        '
        Me.ugByDate.Cursor = System.Windows.Forms.Cursors.Default
        Me.ugByDate.DataSource = Me.udByDate
        UltraGridColumn9.Header.VisiblePosition = 0
        UltraGridColumn10.Header.VisiblePosition = 1
        UltraGridColumn11.Header.VisiblePosition = 2
        UltraGridColumn12.Header.VisiblePosition = 3
        UltraGridBand3.Columns.AddRange(New Object() {UltraGridColumn9, UltraGridColumn10, UltraGridColumn11, UltraGridColumn12})
        Me.ugByDate.DisplayLayout.BandsSerializer.Add(UltraGridBand3)
        Me.ugByDate.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ugByDate.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ugByDate.Location = New System.Drawing.Point(2, 2)
        Me.ugByDate.Name = "ugByDate"
        Me.ugByDate.Size = New System.Drawing.Size(342, 282)
        Me.ugByDate.TabIndex = 0
        '
        'udByDate
        '
        Me.udByDate.AllowAdd = False
        Me.udByDate.AllowDelete = False
        Me.udByDate.Band.Columns.AddRange(New Object() {UltraDataColumn9, UltraDataColumn10, UltraDataColumn11, UltraDataColumn12})
        Me.udByDate.ReadOnly = True
        '
        'tabGeneral
        '
        Me.tabGeneral.Controls.Add(Me.PictureBox1)
        Me.tabGeneral.Controls.Add(Me.cmdRefresh)
        Me.tabGeneral.Controls.Add(Me.lblContains)
        Me.tabGeneral.Controls.Add(Me.lblSize)
        Me.tabGeneral.Controls.Add(Me.lblContainsDisplay)
        Me.tabGeneral.Controls.Add(Me.lblSizeDisplay)
        Me.tabGeneral.Controls.Add(Me.txtDescription)
        Me.tabGeneral.Controls.Add(Me.lnklblService)
        Me.tabGeneral.Location = New System.Drawing.Point(2, 24)
        Me.tabGeneral.Name = "tabGeneral"
        Me.tabGeneral.Size = New System.Drawing.Size(354, 316)
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(8, 10)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(40, 32)
        Me.PictureBox1.TabIndex = 7
        Me.PictureBox1.TabStop = False
        '
        'cmdRefresh
        '
        Me.cmdRefresh.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdRefresh.Location = New System.Drawing.Point(264, 181)
        Me.cmdRefresh.Name = "cmdRefresh"
        Me.cmdRefresh.Size = New System.Drawing.Size(79, 24)
        Me.cmdRefresh.TabIndex = 6
        Me.cmdRefresh.Text = "Refresh"
        '
        'lblContains
        '
        Me.lblContains.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblContains.Location = New System.Drawing.Point(60, 205)
        Me.lblContains.Name = "lblContains"
        Me.lblContains.Size = New System.Drawing.Size(256, 16)
        Me.lblContains.TabIndex = 5
        '
        'lblSize
        '
        Me.lblSize.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblSize.Location = New System.Drawing.Point(60, 181)
        Me.lblSize.Name = "lblSize"
        Me.lblSize.Size = New System.Drawing.Size(256, 16)
        Me.lblSize.TabIndex = 4
        '
        'lblContainsDisplay
        '
        Me.lblContainsDisplay.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblContainsDisplay.Location = New System.Drawing.Point(8, 205)
        Me.lblContainsDisplay.Name = "lblContainsDisplay"
        Me.lblContainsDisplay.Size = New System.Drawing.Size(56, 16)
        Me.lblContainsDisplay.TabIndex = 3
        Me.lblContainsDisplay.Text = "Contains"
        '
        'lblSizeDisplay
        '
        Me.lblSizeDisplay.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblSizeDisplay.Location = New System.Drawing.Point(8, 181)
        Me.lblSizeDisplay.Name = "lblSizeDisplay"
        Me.lblSizeDisplay.Size = New System.Drawing.Size(64, 16)
        Me.lblSizeDisplay.TabIndex = 2
        Me.lblSizeDisplay.Text = "Size"
        '
        'txtDescription
        '
        Me.txtDescription.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtDescription.BackColor = System.Drawing.SystemColors.Control
        Me.txtDescription.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtDescription.Location = New System.Drawing.Point(60, 32)
        Me.txtDescription.Multiline = True
        Me.txtDescription.Name = "txtDescription"
        Me.txtDescription.Size = New System.Drawing.Size(284, 134)
        Me.txtDescription.TabIndex = 1
        Me.txtDescription.Text = "The Activity tab allows you to view the transactions that have been performed whi" & _
            "le accessing this entity. Certain entities may provide a variety of ways in whic" & _
            "h to view data which is shown under the Activity tab."
        '
        'lnklblService
        '
        Me.lnklblService.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lnklblService.Location = New System.Drawing.Point(60, 8)
        Me.lnklblService.Name = "lnklblService"
        Me.lnklblService.Size = New System.Drawing.Size(176, 16)
        Me.lnklblService.TabIndex = 0
        Me.lnklblService.Text = "The Description Here "
        '
        'tabFields
        '
        Me.tabFields.Controls.Add(Me.ugFields)
        Me.tabFields.Location = New System.Drawing.Point(-10000, -10000)
        Me.tabFields.Name = "tabFields"
        Me.tabFields.Padding = New System.Windows.Forms.Padding(2)
        Me.tabFields.Size = New System.Drawing.Size(354, 316)
        '
        'ugFields
        '
        Me.ugFields.Cursor = System.Windows.Forms.Cursors.Default
        Me.ugFields.DataSource = Me.udFields
        UltraGridColumn13.Header.VisiblePosition = 0
        UltraGridColumn14.Header.VisiblePosition = 1
        UltraGridColumn15.Header.VisiblePosition = 2
        UltraGridColumn16.Header.VisiblePosition = 3
        UltraGridColumn17.Header.VisiblePosition = 4
        UltraGridBand4.Columns.AddRange(New Object() {UltraGridColumn13, UltraGridColumn14, UltraGridColumn15, UltraGridColumn16, UltraGridColumn17})
        Me.ugFields.DisplayLayout.BandsSerializer.Add(UltraGridBand4)
        Me.ugFields.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ugFields.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ugFields.Location = New System.Drawing.Point(2, 2)
        Me.ugFields.Name = "ugFields"
        Me.ugFields.Size = New System.Drawing.Size(350, 312)
        Me.ugFields.TabIndex = 0
        '
        'udFields
        '
        Me.udFields.AllowAdd = False
        Me.udFields.AllowDelete = False
        UltraDataColumn15.DataType = GetType(Boolean)
        Me.udFields.Band.Columns.AddRange(New Object() {UltraDataColumn13, UltraDataColumn14, UltraDataColumn15, UltraDataColumn16, UltraDataColumn17})
        Me.udFields.ReadOnly = True
        '
        'tabRecentActivity
        '
        Me.tabRecentActivity.Controls.Add(Me.tabActivity)
        Me.tabRecentActivity.Location = New System.Drawing.Point(-10000, -10000)
        Me.tabRecentActivity.Name = "tabRecentActivity"
        Me.tabRecentActivity.Padding = New System.Windows.Forms.Padding(2)
        Me.tabRecentActivity.Size = New System.Drawing.Size(354, 316)
        '
        'tabActivity
        '
        Me.tabActivity.Controls.Add(Me.tabInnerActivity)
        Me.tabActivity.Controls.Add(Me.tabRecentDetail)
        Me.tabActivity.Controls.Add(Me.tabByUser)
        Me.tabActivity.Controls.Add(Me.tabByDate)
        Me.tabActivity.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tabActivity.Location = New System.Drawing.Point(2, 2)
        Me.tabActivity.Name = "tabActivity"
        Me.tabActivity.SharedControlsPage = Me.tabInnerActivity
        Me.tabActivity.Size = New System.Drawing.Size(350, 312)
        Me.tabActivity.SupportThemes = False
        Me.tabActivity.TabIndex = 0
        UltraTab1.TabPage = Me.tabRecentDetail
        UltraTab1.Text = "Detail"
        UltraTab2.TabPage = Me.tabByUser
        UltraTab2.Text = "By User"
        UltraTab3.TabPage = Me.tabByDate
        UltraTab3.Text = "By Date"
        Me.tabActivity.Tabs.AddRange(New Infragistics.Win.UltraWinTabControl.UltraTab() {UltraTab1, UltraTab2, UltraTab3})
        '
        'tabInnerActivity
        '
        Me.tabInnerActivity.Location = New System.Drawing.Point(-10000, -10000)
        Me.tabInnerActivity.Name = "tabInnerActivity"
        Me.tabInnerActivity.Size = New System.Drawing.Size(346, 286)
        '
        'tabDeleted
        '
        Me.tabDeleted.Controls.Add(Me.ugDeleted)
        Me.tabDeleted.Location = New System.Drawing.Point(-10000, -10000)
        Me.tabDeleted.Name = "tabDeleted"
        Me.tabDeleted.Padding = New System.Windows.Forms.Padding(2)
        Me.tabDeleted.Size = New System.Drawing.Size(354, 316)
        '
        'ugDeleted
        '
        Me.ugDeleted.ContextMenu = Me.ctxDelete
        Me.ugDeleted.Cursor = System.Windows.Forms.Cursors.Default
        Me.ugDeleted.DataSource = Me.udDeletedRecords
        UltraGridColumn18.Header.VisiblePosition = 0
        UltraGridColumn19.Header.VisiblePosition = 1
        UltraGridColumn20.Header.VisiblePosition = 2
        UltraGridColumn21.Header.VisiblePosition = 3
        UltraGridColumn22.Header.VisiblePosition = 4
        UltraGridBand5.Columns.AddRange(New Object() {UltraGridColumn18, UltraGridColumn19, UltraGridColumn20, UltraGridColumn21, UltraGridColumn22})
        Me.ugDeleted.DisplayLayout.BandsSerializer.Add(UltraGridBand5)
        Me.ugDeleted.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ugDeleted.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ugDeleted.Location = New System.Drawing.Point(2, 2)
        Me.ugDeleted.Name = "ugDeleted"
        Me.ugDeleted.Size = New System.Drawing.Size(350, 312)
        Me.ugDeleted.TabIndex = 0
        '
        'ctxDelete
        '
        Me.ctxDelete.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuUnDelete})
        '
        'mnuUnDelete
        '
        Me.mnuUnDelete.Enabled = False
        Me.mnuUnDelete.Index = 0
        Me.mnuUnDelete.Text = "UnDelete"
        '
        'udDeletedRecords
        '
        Me.udDeletedRecords.AllowAdd = False
        Me.udDeletedRecords.AllowDelete = False
        UltraDataColumn18.DataType = GetType(Long)
        Me.udDeletedRecords.Band.Columns.AddRange(New Object() {UltraDataColumn18, UltraDataColumn19, UltraDataColumn20, UltraDataColumn21, UltraDataColumn22})
        Me.udDeletedRecords.ReadOnly = True
        '
        'tabPanel
        '
        Me.tabPanel.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tabPanel.Controls.Add(Me.tabAll)
        Me.tabPanel.Controls.Add(Me.tabGeneral)
        Me.tabPanel.Controls.Add(Me.tabFields)
        Me.tabPanel.Controls.Add(Me.tabRecentActivity)
        Me.tabPanel.Controls.Add(Me.tabDeleted)
        Me.tabPanel.Location = New System.Drawing.Point(2, 2)
        Me.tabPanel.Name = "tabPanel"
        Me.tabPanel.SharedControlsPage = Me.tabAll
        Me.tabPanel.Size = New System.Drawing.Size(358, 342)
        Me.tabPanel.SupportThemes = False
        Me.tabPanel.TabIndex = 0
        UltraTab5.TabPage = Me.tabGeneral
        UltraTab5.Text = "General"
        UltraTab6.TabPage = Me.tabFields
        UltraTab6.Text = "Fields"
        UltraTab7.TabPage = Me.tabRecentActivity
        UltraTab7.Text = "Recent Activity"
        UltraTab4.TabPage = Me.tabDeleted
        UltraTab4.Text = "Deleted Records"
        Me.tabPanel.Tabs.AddRange(New Infragistics.Win.UltraWinTabControl.UltraTab() {UltraTab5, UltraTab6, UltraTab7, UltraTab4})
        '
        'tabAll
        '
        Me.tabAll.Location = New System.Drawing.Point(-10000, -10000)
        Me.tabAll.Name = "tabAll"
        Me.tabAll.Size = New System.Drawing.Size(354, 316)
        '
        'cmdClose
        '
        Me.cmdClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdClose.Location = New System.Drawing.Point(280, 348)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.Size = New System.Drawing.Size(80, 23)
        Me.cmdClose.TabIndex = 7
        Me.cmdClose.Text = "Close"
        '
        'EntityPropertiesForm
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 14)
        Me.CancelButton = Me.cmdClose
        Me.ClientSize = New System.Drawing.Size(361, 373)
        Me.Controls.Add(Me.cmdClose)
        Me.Controls.Add(Me.tabPanel)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "EntityPropertiesForm"
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Entity Properties"
        Me.tabRecentDetail.ResumeLayout(False)
        CType(Me.ugDetail, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.udDetail, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabByUser.ResumeLayout(False)
        CType(Me.ugByUser, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.udByUser, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabByDate.ResumeLayout(False)
        CType(Me.ugByDate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.udByDate, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabGeneral.ResumeLayout(False)
        Me.tabGeneral.PerformLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabFields.ResumeLayout(False)
        CType(Me.ugFields, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.udFields, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabRecentActivity.ResumeLayout(False)
        CType(Me.tabActivity, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabActivity.ResumeLayout(False)
        Me.tabDeleted.ResumeLayout(False)
        CType(Me.ugDeleted, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.udDeletedRecords, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.tabPanel, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabPanel.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
