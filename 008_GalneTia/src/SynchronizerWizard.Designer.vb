<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SynchronizerWizard
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(SynchronizerWizard))
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnPrevious = New System.Windows.Forms.Button()
        Me.btnNext = New System.Windows.Forms.Button()
        Me.btnFinish = New System.Windows.Forms.Button()
        Me.pnlLine = New System.Windows.Forms.Panel()
        Me.pnlObjectGrid = New System.Windows.Forms.Panel()
        Me.lblNumberOfObjects = New System.Windows.Forms.Label()
        Me.flexObjects = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.btnDeselectAllObjects = New System.Windows.Forms.Button()
        Me.btnSelectAllObjects = New System.Windows.Forms.Button()
        Me.lblSelectObjects = New System.Windows.Forms.Label()
        Me.pnlIntro = New System.Windows.Forms.Panel()
        Me.lblObjectName = New System.Windows.Forms.Label()
        Me.ddlSyncRepObjName = New System.Windows.Forms.ComboBox()
        Me.lblDescription = New System.Windows.Forms.Label()
        Me.lblWelcome = New System.Windows.Forms.Label()
        Me.btnObjectCacheFolder = New System.Windows.Forms.Button()
        Me.lblCacheFolder = New System.Windows.Forms.Label()
        Me.txtCacheFolder = New System.Windows.Forms.TextBox()
        Me.lblRepositoryUser = New System.Windows.Forms.Label()
        Me.ddlRepositoryUser = New System.Windows.Forms.ComboBox()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.aptCustom = New System.Windows.Forms.RadioButton()
        Me.optSelectObjects = New System.Windows.Forms.RadioButton()
        Me.optAllObjects = New System.Windows.Forms.RadioButton()
        Me.dlgSelectFolder = New System.Windows.Forms.FolderBrowserDialog()
        Me.pnlSynchronize = New System.Windows.Forms.Panel()
        Me.lblSynchronizeDescription = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.lblSynchronizeStatus = New System.Windows.Forms.Label()
        Me.lblSynchronizeStatusCaption = New System.Windows.Forms.Label()
        Me.lblSynchronizeFinish = New System.Windows.Forms.Label()
        Me.lblSynchronizeCacheFolder = New System.Windows.Forms.Label()
        Me.lblSynchronizeUser = New System.Windows.Forms.Label()
        Me.lblSynchronizeObject = New System.Windows.Forms.Label()
        Me.lblSynchronizeTitle = New System.Windows.Forms.Label()
        Me.chkBoxIncludeRelatedSyncs = New System.Windows.Forms.CheckBox()
        Me.pnlObjectGrid.SuspendLayout()
        CType(Me.flexObjects, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlIntro.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.pnlSynchronize.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(13, 384)
        Me.btnCancel.Margin = New System.Windows.Forms.Padding(2)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(80, 21)
        Me.btnCancel.TabIndex = 6
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'btnPrevious
        '
        Me.btnPrevious.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.btnPrevious.Location = New System.Drawing.Point(200, 384)
        Me.btnPrevious.Margin = New System.Windows.Forms.Padding(2)
        Me.btnPrevious.Name = "btnPrevious"
        Me.btnPrevious.Size = New System.Drawing.Size(80, 21)
        Me.btnPrevious.TabIndex = 7
        Me.btnPrevious.Text = "&Previous"
        Me.btnPrevious.UseVisualStyleBackColor = True
        '
        'btnNext
        '
        Me.btnNext.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.btnNext.Location = New System.Drawing.Point(284, 384)
        Me.btnNext.Margin = New System.Windows.Forms.Padding(2)
        Me.btnNext.Name = "btnNext"
        Me.btnNext.Size = New System.Drawing.Size(80, 21)
        Me.btnNext.TabIndex = 8
        Me.btnNext.Text = "&Next"
        Me.btnNext.UseVisualStyleBackColor = True
        '
        'btnFinish
        '
        Me.btnFinish.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnFinish.Location = New System.Drawing.Point(471, 383)
        Me.btnFinish.Margin = New System.Windows.Forms.Padding(2)
        Me.btnFinish.Name = "btnFinish"
        Me.btnFinish.Size = New System.Drawing.Size(80, 21)
        Me.btnFinish.TabIndex = 15
        Me.btnFinish.Text = "&Finish"
        Me.btnFinish.UseVisualStyleBackColor = True
        '
        'pnlLine
        '
        Me.pnlLine.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlLine.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.pnlLine.Location = New System.Drawing.Point(0, 375)
        Me.pnlLine.Name = "pnlLine"
        Me.pnlLine.Size = New System.Drawing.Size(572, 4)
        Me.pnlLine.TabIndex = 4
        '
        'pnlObjectGrid
        '
        Me.pnlObjectGrid.Controls.Add(Me.lblNumberOfObjects)
        Me.pnlObjectGrid.Controls.Add(Me.flexObjects)
        Me.pnlObjectGrid.Controls.Add(Me.btnDeselectAllObjects)
        Me.pnlObjectGrid.Controls.Add(Me.btnSelectAllObjects)
        Me.pnlObjectGrid.Controls.Add(Me.lblSelectObjects)
        Me.pnlObjectGrid.Location = New System.Drawing.Point(2, 392)
        Me.pnlObjectGrid.Name = "pnlObjectGrid"
        Me.pnlObjectGrid.Size = New System.Drawing.Size(560, 283)
        Me.pnlObjectGrid.TabIndex = 6
        '
        'lblNumberOfObjects
        '
        Me.lblNumberOfObjects.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblNumberOfObjects.AutoSize = True
        Me.lblNumberOfObjects.Location = New System.Drawing.Point(9, 264)
        Me.lblNumberOfObjects.Name = "lblNumberOfObjects"
        Me.lblNumberOfObjects.Size = New System.Drawing.Size(239, 13)
        Me.lblNumberOfObjects.TabIndex = 10
        Me.lblNumberOfObjects.Text = "Number of objects available for synchronization."
        '
        'flexObjects
        '
        Me.flexObjects.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.flexObjects.AllowMerging = C1.Win.C1FlexGrid.AllowMergingEnum.Free
        Me.flexObjects.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.flexObjects.AutoSearch = C1.Win.C1FlexGrid.AutoSearchEnum.FromCursor
        Me.flexObjects.ColumnInfo = resources.GetString("flexObjects.ColumnInfo")
        Me.flexObjects.ExtendLastCol = True
        Me.flexObjects.Location = New System.Drawing.Point(3, 24)
        Me.flexObjects.Name = "flexObjects"
        Me.flexObjects.Rows.Count = 1
        Me.flexObjects.Rows.DefaultSize = 18
        Me.flexObjects.Size = New System.Drawing.Size(554, 231)
        Me.flexObjects.StyleInfo = resources.GetString("flexObjects.StyleInfo")
        Me.flexObjects.TabIndex = 6
        Me.flexObjects.VisualStyle = C1.Win.C1FlexGrid.VisualStyle.Office2007Silver
        '
        'btnDeselectAllObjects
        '
        Me.btnDeselectAllObjects.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnDeselectAllObjects.Location = New System.Drawing.Point(477, 260)
        Me.btnDeselectAllObjects.Margin = New System.Windows.Forms.Padding(2)
        Me.btnDeselectAllObjects.Name = "btnDeselectAllObjects"
        Me.btnDeselectAllObjects.Size = New System.Drawing.Size(80, 21)
        Me.btnDeselectAllObjects.TabIndex = 8
        Me.btnDeselectAllObjects.Text = "&Deselect All"
        Me.btnDeselectAllObjects.UseVisualStyleBackColor = True
        '
        'btnSelectAllObjects
        '
        Me.btnSelectAllObjects.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnSelectAllObjects.Location = New System.Drawing.Point(393, 260)
        Me.btnSelectAllObjects.Margin = New System.Windows.Forms.Padding(2)
        Me.btnSelectAllObjects.Name = "btnSelectAllObjects"
        Me.btnSelectAllObjects.Size = New System.Drawing.Size(80, 21)
        Me.btnSelectAllObjects.TabIndex = 7
        Me.btnSelectAllObjects.Text = "&Select All"
        Me.btnSelectAllObjects.UseVisualStyleBackColor = True
        '
        'lblSelectObjects
        '
        Me.lblSelectObjects.AutoSize = True
        Me.lblSelectObjects.Location = New System.Drawing.Point(3, 7)
        Me.lblSelectObjects.Name = "lblSelectObjects"
        Me.lblSelectObjects.Size = New System.Drawing.Size(170, 13)
        Me.lblSelectObjects.TabIndex = 9
        Me.lblSelectObjects.Text = "Select the Objects to be updated:"
        '
        'pnlIntro
        '
        Me.pnlIntro.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlIntro.Controls.Add(Me.lblObjectName)
        Me.pnlIntro.Controls.Add(Me.ddlSyncRepObjName)
        Me.pnlIntro.Controls.Add(Me.lblDescription)
        Me.pnlIntro.Controls.Add(Me.lblWelcome)
        Me.pnlIntro.Controls.Add(Me.btnObjectCacheFolder)
        Me.pnlIntro.Controls.Add(Me.lblCacheFolder)
        Me.pnlIntro.Controls.Add(Me.txtCacheFolder)
        Me.pnlIntro.Controls.Add(Me.lblRepositoryUser)
        Me.pnlIntro.Controls.Add(Me.ddlRepositoryUser)
        Me.pnlIntro.Controls.Add(Me.GroupBox1)
        Me.pnlIntro.Location = New System.Drawing.Point(3, 3)
        Me.pnlIntro.Name = "pnlIntro"
        Me.pnlIntro.Size = New System.Drawing.Size(560, 371)
        Me.pnlIntro.TabIndex = 7
        '
        'lblObjectName
        '
        Me.lblObjectName.Enabled = False
        Me.lblObjectName.Location = New System.Drawing.Point(158, 244)
        Me.lblObjectName.Name = "lblObjectName"
        Me.lblObjectName.Size = New System.Drawing.Size(70, 17)
        Me.lblObjectName.TabIndex = 9
        Me.lblObjectName.Text = "Object Name"
        Me.lblObjectName.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'ddlSyncRepObjName
        '
        Me.ddlSyncRepObjName.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ddlSyncRepObjName.Enabled = False
        Me.ddlSyncRepObjName.FormattingEnabled = True
        Me.ddlSyncRepObjName.Location = New System.Drawing.Point(234, 243)
        Me.ddlSyncRepObjName.Name = "ddlSyncRepObjName"
        Me.ddlSyncRepObjName.Size = New System.Drawing.Size(140, 21)
        Me.ddlSyncRepObjName.TabIndex = 8
        '
        'lblDescription
        '
        Me.lblDescription.Location = New System.Drawing.Point(12, 24)
        Me.lblDescription.Name = "lblDescription"
        Me.lblDescription.Size = New System.Drawing.Size(418, 37)
        Me.lblDescription.TabIndex = 7
        Me.lblDescription.Text = "This wizard is used to update the selected object cache with the latest files fro" & _
            "m the Zallevia Object Repository."
        '
        'lblWelcome
        '
        Me.lblWelcome.AutoSize = True
        Me.lblWelcome.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblWelcome.Location = New System.Drawing.Point(6, 8)
        Me.lblWelcome.Name = "lblWelcome"
        Me.lblWelcome.Size = New System.Drawing.Size(369, 13)
        Me.lblWelcome.TabIndex = 6
        Me.lblWelcome.Text = "Welcome to the Zallevia Object Repository Synchronization Utility"
        '
        'btnObjectCacheFolder
        '
        Me.btnObjectCacheFolder.Location = New System.Drawing.Point(462, 103)
        Me.btnObjectCacheFolder.Margin = New System.Windows.Forms.Padding(0)
        Me.btnObjectCacheFolder.Name = "btnObjectCacheFolder"
        Me.btnObjectCacheFolder.Size = New System.Drawing.Size(21, 21)
        Me.btnObjectCacheFolder.TabIndex = 1
        Me.btnObjectCacheFolder.Text = "…"
        Me.btnObjectCacheFolder.UseVisualStyleBackColor = True
        '
        'lblCacheFolder
        '
        Me.lblCacheFolder.Location = New System.Drawing.Point(12, 105)
        Me.lblCacheFolder.Name = "lblCacheFolder"
        Me.lblCacheFolder.Size = New System.Drawing.Size(124, 17)
        Me.lblCacheFolder.TabIndex = 4
        Me.lblCacheFolder.Text = "Object Cache Folder"
        Me.lblCacheFolder.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtCacheFolder
        '
        Me.txtCacheFolder.Enabled = False
        Me.txtCacheFolder.Location = New System.Drawing.Point(136, 102)
        Me.txtCacheFolder.Name = "txtCacheFolder"
        Me.txtCacheFolder.Size = New System.Drawing.Size(323, 21)
        Me.txtCacheFolder.TabIndex = 0
        '
        'lblRepositoryUser
        '
        Me.lblRepositoryUser.Location = New System.Drawing.Point(12, 130)
        Me.lblRepositoryUser.Name = "lblRepositoryUser"
        Me.lblRepositoryUser.Size = New System.Drawing.Size(124, 17)
        Me.lblRepositoryUser.TabIndex = 2
        Me.lblRepositoryUser.Text = "Repository User"
        Me.lblRepositoryUser.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'ddlRepositoryUser
        '
        Me.ddlRepositoryUser.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ddlRepositoryUser.FormattingEnabled = True
        Me.ddlRepositoryUser.Location = New System.Drawing.Point(136, 129)
        Me.ddlRepositoryUser.Name = "ddlRepositoryUser"
        Me.ddlRepositoryUser.Size = New System.Drawing.Size(248, 21)
        Me.ddlRepositoryUser.TabIndex = 2
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.chkBoxIncludeRelatedSyncs)
        Me.GroupBox1.Controls.Add(Me.aptCustom)
        Me.GroupBox1.Controls.Add(Me.optSelectObjects)
        Me.GroupBox1.Controls.Add(Me.optAllObjects)
        Me.GroupBox1.Location = New System.Drawing.Point(136, 156)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(244, 144)
        Me.GroupBox1.TabIndex = 3
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Object Selection"
        '
        'aptCustom
        '
        Me.aptCustom.AutoSize = True
        Me.aptCustom.Location = New System.Drawing.Point(6, 65)
        Me.aptCustom.Name = "aptCustom"
        Me.aptCustom.Size = New System.Drawing.Size(227, 17)
        Me.aptCustom.TabIndex = 6
        Me.aptCustom.Text = "Specify a Sync Repository Objects Record"
        Me.aptCustom.UseVisualStyleBackColor = True
        '
        'optSelectObjects
        '
        Me.optSelectObjects.AutoSize = True
        Me.optSelectObjects.Location = New System.Drawing.Point(6, 42)
        Me.optSelectObjects.Name = "optSelectObjects"
        Me.optSelectObjects.Size = New System.Drawing.Size(190, 17)
        Me.optSelectObjects.TabIndex = 5
        Me.optSelectObjects.Text = "Select Objects for Synchronization"
        Me.optSelectObjects.UseVisualStyleBackColor = True
        '
        'optAllObjects
        '
        Me.optAllObjects.AutoSize = True
        Me.optAllObjects.Checked = True
        Me.optAllObjects.Location = New System.Drawing.Point(6, 19)
        Me.optAllObjects.Name = "optAllObjects"
        Me.optAllObjects.Size = New System.Drawing.Size(137, 17)
        Me.optAllObjects.TabIndex = 4
        Me.optAllObjects.TabStop = True
        Me.optAllObjects.Text = "Synchronize All Objects"
        Me.optAllObjects.UseVisualStyleBackColor = True
        '
        'pnlSynchronize
        '
        Me.pnlSynchronize.Controls.Add(Me.lblSynchronizeDescription)
        Me.pnlSynchronize.Controls.Add(Me.Label2)
        Me.pnlSynchronize.Controls.Add(Me.Label1)
        Me.pnlSynchronize.Controls.Add(Me.lblSynchronizeStatus)
        Me.pnlSynchronize.Controls.Add(Me.lblSynchronizeStatusCaption)
        Me.pnlSynchronize.Controls.Add(Me.lblSynchronizeFinish)
        Me.pnlSynchronize.Controls.Add(Me.lblSynchronizeCacheFolder)
        Me.pnlSynchronize.Controls.Add(Me.lblSynchronizeUser)
        Me.pnlSynchronize.Controls.Add(Me.lblSynchronizeObject)
        Me.pnlSynchronize.Controls.Add(Me.lblSynchronizeTitle)
        Me.pnlSynchronize.Location = New System.Drawing.Point(411, 383)
        Me.pnlSynchronize.Name = "pnlSynchronize"
        Me.pnlSynchronize.Size = New System.Drawing.Size(560, 276)
        Me.pnlSynchronize.TabIndex = 8
        '
        'lblSynchronizeDescription
        '
        Me.lblSynchronizeDescription.AutoSize = True
        Me.lblSynchronizeDescription.Location = New System.Drawing.Point(18, 28)
        Me.lblSynchronizeDescription.Name = "lblSynchronizeDescription"
        Me.lblSynchronizeDescription.Size = New System.Drawing.Size(301, 13)
        Me.lblSynchronizeDescription.TabIndex = 16
        Me.lblSynchronizeDescription.Text = "The Object Repository Synchronization Utility is ready to run."
        '
        'Label2
        '
        Me.Label2.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(18, 96)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(124, 17)
        Me.Label2.TabIndex = 15
        Me.Label2.Text = "Repository User:"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(18, 72)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(124, 17)
        Me.Label1.TabIndex = 14
        Me.Label1.Text = "Object Cache Folder:"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblSynchronizeStatus
        '
        Me.lblSynchronizeStatus.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblSynchronizeStatus.AutoSize = True
        Me.lblSynchronizeStatus.Location = New System.Drawing.Point(18, 247)
        Me.lblSynchronizeStatus.Name = "lblSynchronizeStatus"
        Me.lblSynchronizeStatus.Size = New System.Drawing.Size(147, 13)
        Me.lblSynchronizeStatus.TabIndex = 13
        Me.lblSynchronizeStatus.Text = "Downloading Package.Object"
        Me.lblSynchronizeStatus.Visible = False
        '
        'lblSynchronizeStatusCaption
        '
        Me.lblSynchronizeStatusCaption.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblSynchronizeStatusCaption.AutoSize = True
        Me.lblSynchronizeStatusCaption.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSynchronizeStatusCaption.Location = New System.Drawing.Point(5, 226)
        Me.lblSynchronizeStatusCaption.Name = "lblSynchronizeStatusCaption"
        Me.lblSynchronizeStatusCaption.Size = New System.Drawing.Size(138, 13)
        Me.lblSynchronizeStatusCaption.TabIndex = 12
        Me.lblSynchronizeStatusCaption.Text = "Synchronization Status"
        Me.lblSynchronizeStatusCaption.Visible = False
        '
        'lblSynchronizeFinish
        '
        Me.lblSynchronizeFinish.AutoSize = True
        Me.lblSynchronizeFinish.Location = New System.Drawing.Point(18, 171)
        Me.lblSynchronizeFinish.Name = "lblSynchronizeFinish"
        Me.lblSynchronizeFinish.Size = New System.Drawing.Size(172, 13)
        Me.lblSynchronizeFinish.TabIndex = 11
        Me.lblSynchronizeFinish.Text = "Click Finish to begin the operation."
        '
        'lblSynchronizeCacheFolder
        '
        Me.lblSynchronizeCacheFolder.AutoSize = True
        Me.lblSynchronizeCacheFolder.Location = New System.Drawing.Point(141, 74)
        Me.lblSynchronizeCacheFolder.Name = "lblSynchronizeCacheFolder"
        Me.lblSynchronizeCacheFolder.Size = New System.Drawing.Size(138, 13)
        Me.lblSynchronizeCacheFolder.TabIndex = 10
        Me.lblSynchronizeCacheFolder.Text = "C:\Program Files\Zallevia 4.0"
        '
        'lblSynchronizeUser
        '
        Me.lblSynchronizeUser.AutoSize = True
        Me.lblSynchronizeUser.Location = New System.Drawing.Point(141, 98)
        Me.lblSynchronizeUser.Name = "lblSynchronizeUser"
        Me.lblSynchronizeUser.Size = New System.Drawing.Size(41, 13)
        Me.lblSynchronizeUser.TabIndex = 9
        Me.lblSynchronizeUser.Text = "sa (11)"
        '
        'lblSynchronizeObject
        '
        Me.lblSynchronizeObject.AutoSize = True
        Me.lblSynchronizeObject.Location = New System.Drawing.Point(141, 122)
        Me.lblSynchronizeObject.Name = "lblSynchronizeObject"
        Me.lblSynchronizeObject.Size = New System.Drawing.Size(119, 13)
        Me.lblSynchronizeObject.TabIndex = 8
        Me.lblSynchronizeObject.Text = "Synchronize All Objects"
        '
        'lblSynchronizeTitle
        '
        Me.lblSynchronizeTitle.AutoSize = True
        Me.lblSynchronizeTitle.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSynchronizeTitle.Location = New System.Drawing.Point(5, 7)
        Me.lblSynchronizeTitle.Name = "lblSynchronizeTitle"
        Me.lblSynchronizeTitle.Size = New System.Drawing.Size(76, 13)
        Me.lblSynchronizeTitle.TabIndex = 7
        Me.lblSynchronizeTitle.Text = "Synchronize"
        '
        'chkBoxIncludeRelatedSyncs
        '
        Me.chkBoxIncludeRelatedSyncs.AutoSize = True
        Me.chkBoxIncludeRelatedSyncs.Checked = True
        Me.chkBoxIncludeRelatedSyncs.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkBoxIncludeRelatedSyncs.Location = New System.Drawing.Point(6, 121)
        Me.chkBoxIncludeRelatedSyncs.Name = "chkBoxIncludeRelatedSyncs"
        Me.chkBoxIncludeRelatedSyncs.Size = New System.Drawing.Size(132, 17)
        Me.chkBoxIncludeRelatedSyncs.TabIndex = 7
        Me.chkBoxIncludeRelatedSyncs.Text = "Include Related Syncs"
        Me.chkBoxIncludeRelatedSyncs.UseVisualStyleBackColor = True
        Me.chkBoxIncludeRelatedSyncs.Visible = False
        '
        'SynchronizerWizard
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(564, 409)
        Me.Controls.Add(Me.pnlLine)
        Me.Controls.Add(Me.btnFinish)
        Me.Controls.Add(Me.btnNext)
        Me.Controls.Add(Me.btnPrevious)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.pnlSynchronize)
        Me.Controls.Add(Me.pnlIntro)
        Me.Controls.Add(Me.pnlObjectGrid)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MinimumSize = New System.Drawing.Size(350, 38)
        Me.Name = "SynchronizerWizard"
        Me.Text = "Zallevia Object Repository Synchronizer"
        Me.pnlObjectGrid.ResumeLayout(False)
        Me.pnlObjectGrid.PerformLayout()
        CType(Me.flexObjects, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlIntro.ResumeLayout(False)
        Me.pnlIntro.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.pnlSynchronize.ResumeLayout(False)
        Me.pnlSynchronize.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnPrevious As System.Windows.Forms.Button
    Friend WithEvents btnNext As System.Windows.Forms.Button
    Friend WithEvents btnFinish As System.Windows.Forms.Button
    Friend WithEvents pnlLine As System.Windows.Forms.Panel
    Friend WithEvents pnlObjectGrid As System.Windows.Forms.Panel
    Friend WithEvents flexObjects As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents btnDeselectAllObjects As System.Windows.Forms.Button
    Friend WithEvents btnSelectAllObjects As System.Windows.Forms.Button
    Friend WithEvents lblSelectObjects As System.Windows.Forms.Label
    Friend WithEvents lblNumberOfObjects As System.Windows.Forms.Label
    Friend WithEvents pnlIntro As System.Windows.Forms.Panel
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents lblRepositoryUser As System.Windows.Forms.Label
    Friend WithEvents ddlRepositoryUser As System.Windows.Forms.ComboBox
    Friend WithEvents optSelectObjects As System.Windows.Forms.RadioButton
    Friend WithEvents optAllObjects As System.Windows.Forms.RadioButton
    Friend WithEvents btnObjectCacheFolder As System.Windows.Forms.Button
    Friend WithEvents lblCacheFolder As System.Windows.Forms.Label
    Friend WithEvents txtCacheFolder As System.Windows.Forms.TextBox
    Friend WithEvents dlgSelectFolder As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents lblWelcome As System.Windows.Forms.Label
    Friend WithEvents lblDescription As System.Windows.Forms.Label
    Friend WithEvents pnlSynchronize As System.Windows.Forms.Panel
    Friend WithEvents lblSynchronizeTitle As System.Windows.Forms.Label
    Friend WithEvents lblSynchronizeObject As System.Windows.Forms.Label
    Friend WithEvents lblSynchronizeStatusCaption As System.Windows.Forms.Label
    Friend WithEvents lblSynchronizeFinish As System.Windows.Forms.Label
    Friend WithEvents lblSynchronizeCacheFolder As System.Windows.Forms.Label
    Friend WithEvents lblSynchronizeUser As System.Windows.Forms.Label
    Friend WithEvents lblSynchronizeStatus As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents lblSynchronizeDescription As System.Windows.Forms.Label
    Friend WithEvents aptCustom As System.Windows.Forms.RadioButton
    Friend WithEvents lblObjectName As System.Windows.Forms.Label
    Friend WithEvents ddlSyncRepObjName As System.Windows.Forms.ComboBox
    Friend WithEvents chkBoxIncludeRelatedSyncs As System.Windows.Forms.CheckBox
End Class
