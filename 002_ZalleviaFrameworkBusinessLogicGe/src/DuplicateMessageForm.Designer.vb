Partial Class DuplicateMessageForm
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

    Friend WithEvents lblMessage As System.Windows.Forms.Label
    Friend WithEvents btnCancelSave As System.Windows.Forms.Button
    Friend WithEvents btnSaveRecord As System.Windows.Forms.Button
    Friend WithEvents btnViewDuplicates As System.Windows.Forms.Button

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(DuplicateMessageForm))
        Me.lblMessage = New System.Windows.Forms.Label
        Me.btnCancelSave = New System.Windows.Forms.Button
        Me.btnSaveRecord = New System.Windows.Forms.Button
        Me.btnViewDuplicates = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'lblMessage
        '
        Me.lblMessage.AccessibleDescription = resources.GetString("lblMessage.AccessibleDescription")
        Me.lblMessage.AccessibleName = resources.GetString("lblMessage.AccessibleName")
        Me.lblMessage.Anchor = CType(resources.GetObject("lblMessage.Anchor"), System.Windows.Forms.AnchorStyles)
        Me.lblMessage.AutoSize = CType(resources.GetObject("lblMessage.AutoSize"), Boolean)
        Me.lblMessage.Dock = CType(resources.GetObject("lblMessage.Dock"), System.Windows.Forms.DockStyle)
        Me.lblMessage.Enabled = CType(resources.GetObject("lblMessage.Enabled"), Boolean)
        Me.lblMessage.Font = CType(resources.GetObject("lblMessage.Font"), System.Drawing.Font)
        Me.lblMessage.Image = CType(resources.GetObject("lblMessage.Image"), System.Drawing.Image)
        Me.lblMessage.ImageAlign = CType(resources.GetObject("lblMessage.ImageAlign"), System.Drawing.ContentAlignment)
        Me.lblMessage.ImageIndex = CType(resources.GetObject("lblMessage.ImageIndex"), Integer)
        Me.lblMessage.ImeMode = CType(resources.GetObject("lblMessage.ImeMode"), System.Windows.Forms.ImeMode)
        Me.lblMessage.Location = CType(resources.GetObject("lblMessage.Location"), System.Drawing.Point)
        Me.lblMessage.Name = "lblMessage"
        Me.lblMessage.RightToLeft = CType(resources.GetObject("lblMessage.RightToLeft"), System.Windows.Forms.RightToLeft)
        Me.lblMessage.Size = CType(resources.GetObject("lblMessage.Size"), System.Drawing.Size)
        Me.lblMessage.TabIndex = CType(resources.GetObject("lblMessage.TabIndex"), Integer)
        Me.lblMessage.Text = resources.GetString("lblMessage.Text")
        Me.lblMessage.TextAlign = CType(resources.GetObject("lblMessage.TextAlign"), System.Drawing.ContentAlignment)
        Me.lblMessage.Visible = CType(resources.GetObject("lblMessage.Visible"), Boolean)
        '
        'btnCancelSave
        '
        Me.btnCancelSave.AccessibleDescription = resources.GetString("btnCancelSave.AccessibleDescription")
        Me.btnCancelSave.AccessibleName = resources.GetString("btnCancelSave.AccessibleName")
        Me.btnCancelSave.Anchor = CType(resources.GetObject("btnCancelSave.Anchor"), System.Windows.Forms.AnchorStyles)
        Me.btnCancelSave.BackgroundImage = CType(resources.GetObject("btnCancelSave.BackgroundImage"), System.Drawing.Image)
        Me.btnCancelSave.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancelSave.Dock = CType(resources.GetObject("btnCancelSave.Dock"), System.Windows.Forms.DockStyle)
        Me.btnCancelSave.Enabled = CType(resources.GetObject("btnCancelSave.Enabled"), Boolean)
        Me.btnCancelSave.FlatStyle = CType(resources.GetObject("btnCancelSave.FlatStyle"), System.Windows.Forms.FlatStyle)
        Me.btnCancelSave.Font = CType(resources.GetObject("btnCancelSave.Font"), System.Drawing.Font)
        Me.btnCancelSave.Image = CType(resources.GetObject("btnCancelSave.Image"), System.Drawing.Image)
        Me.btnCancelSave.ImageAlign = CType(resources.GetObject("btnCancelSave.ImageAlign"), System.Drawing.ContentAlignment)
        Me.btnCancelSave.ImageIndex = CType(resources.GetObject("btnCancelSave.ImageIndex"), Integer)
        Me.btnCancelSave.ImeMode = CType(resources.GetObject("btnCancelSave.ImeMode"), System.Windows.Forms.ImeMode)
        Me.btnCancelSave.Location = CType(resources.GetObject("btnCancelSave.Location"), System.Drawing.Point)
        Me.btnCancelSave.Name = "btnCancelSave"
        Me.btnCancelSave.RightToLeft = CType(resources.GetObject("btnCancelSave.RightToLeft"), System.Windows.Forms.RightToLeft)
        Me.btnCancelSave.Size = CType(resources.GetObject("btnCancelSave.Size"), System.Drawing.Size)
        Me.btnCancelSave.TabIndex = CType(resources.GetObject("btnCancelSave.TabIndex"), Integer)
        Me.btnCancelSave.Text = resources.GetString("btnCancelSave.Text")
        Me.btnCancelSave.TextAlign = CType(resources.GetObject("btnCancelSave.TextAlign"), System.Drawing.ContentAlignment)
        Me.btnCancelSave.Visible = CType(resources.GetObject("btnCancelSave.Visible"), Boolean)
        '
        'btnSaveRecord
        '
        Me.btnSaveRecord.AccessibleDescription = resources.GetString("btnSaveRecord.AccessibleDescription")
        Me.btnSaveRecord.AccessibleName = resources.GetString("btnSaveRecord.AccessibleName")
        Me.btnSaveRecord.Anchor = CType(resources.GetObject("btnSaveRecord.Anchor"), System.Windows.Forms.AnchorStyles)
        Me.btnSaveRecord.BackgroundImage = CType(resources.GetObject("btnSaveRecord.BackgroundImage"), System.Drawing.Image)
        Me.btnSaveRecord.Dock = CType(resources.GetObject("btnSaveRecord.Dock"), System.Windows.Forms.DockStyle)
        Me.btnSaveRecord.Enabled = CType(resources.GetObject("btnSaveRecord.Enabled"), Boolean)
        Me.btnSaveRecord.FlatStyle = CType(resources.GetObject("btnSaveRecord.FlatStyle"), System.Windows.Forms.FlatStyle)
        Me.btnSaveRecord.Font = CType(resources.GetObject("btnSaveRecord.Font"), System.Drawing.Font)
        Me.btnSaveRecord.Image = CType(resources.GetObject("btnSaveRecord.Image"), System.Drawing.Image)
        Me.btnSaveRecord.ImageAlign = CType(resources.GetObject("btnSaveRecord.ImageAlign"), System.Drawing.ContentAlignment)
        Me.btnSaveRecord.ImageIndex = CType(resources.GetObject("btnSaveRecord.ImageIndex"), Integer)
        Me.btnSaveRecord.ImeMode = CType(resources.GetObject("btnSaveRecord.ImeMode"), System.Windows.Forms.ImeMode)
        Me.btnSaveRecord.Location = CType(resources.GetObject("btnSaveRecord.Location"), System.Drawing.Point)
        Me.btnSaveRecord.Name = "btnSaveRecord"
        Me.btnSaveRecord.RightToLeft = CType(resources.GetObject("btnSaveRecord.RightToLeft"), System.Windows.Forms.RightToLeft)
        Me.btnSaveRecord.Size = CType(resources.GetObject("btnSaveRecord.Size"), System.Drawing.Size)
        Me.btnSaveRecord.TabIndex = CType(resources.GetObject("btnSaveRecord.TabIndex"), Integer)
        Me.btnSaveRecord.Text = resources.GetString("btnSaveRecord.Text")
        Me.btnSaveRecord.TextAlign = CType(resources.GetObject("btnSaveRecord.TextAlign"), System.Drawing.ContentAlignment)
        Me.btnSaveRecord.Visible = CType(resources.GetObject("btnSaveRecord.Visible"), Boolean)
        '
        'btnViewDuplicates
        '
        Me.btnViewDuplicates.AccessibleDescription = resources.GetString("btnViewDuplicates.AccessibleDescription")
        Me.btnViewDuplicates.AccessibleName = resources.GetString("btnViewDuplicates.AccessibleName")
        Me.btnViewDuplicates.Anchor = CType(resources.GetObject("btnViewDuplicates.Anchor"), System.Windows.Forms.AnchorStyles)
        Me.btnViewDuplicates.BackgroundImage = CType(resources.GetObject("btnViewDuplicates.BackgroundImage"), System.Drawing.Image)
        Me.btnViewDuplicates.Dock = CType(resources.GetObject("btnViewDuplicates.Dock"), System.Windows.Forms.DockStyle)
        Me.btnViewDuplicates.Enabled = CType(resources.GetObject("btnViewDuplicates.Enabled"), Boolean)
        Me.btnViewDuplicates.FlatStyle = CType(resources.GetObject("btnViewDuplicates.FlatStyle"), System.Windows.Forms.FlatStyle)
        Me.btnViewDuplicates.Font = CType(resources.GetObject("btnViewDuplicates.Font"), System.Drawing.Font)
        Me.btnViewDuplicates.Image = CType(resources.GetObject("btnViewDuplicates.Image"), System.Drawing.Image)
        Me.btnViewDuplicates.ImageAlign = CType(resources.GetObject("btnViewDuplicates.ImageAlign"), System.Drawing.ContentAlignment)
        Me.btnViewDuplicates.ImageIndex = CType(resources.GetObject("btnViewDuplicates.ImageIndex"), Integer)
        Me.btnViewDuplicates.ImeMode = CType(resources.GetObject("btnViewDuplicates.ImeMode"), System.Windows.Forms.ImeMode)
        Me.btnViewDuplicates.Location = CType(resources.GetObject("btnViewDuplicates.Location"), System.Drawing.Point)
        Me.btnViewDuplicates.Name = "btnViewDuplicates"
        Me.btnViewDuplicates.RightToLeft = CType(resources.GetObject("btnViewDuplicates.RightToLeft"), System.Windows.Forms.RightToLeft)
        Me.btnViewDuplicates.Size = CType(resources.GetObject("btnViewDuplicates.Size"), System.Drawing.Size)
        Me.btnViewDuplicates.TabIndex = CType(resources.GetObject("btnViewDuplicates.TabIndex"), Integer)
        Me.btnViewDuplicates.Text = resources.GetString("btnViewDuplicates.Text")
        Me.btnViewDuplicates.TextAlign = CType(resources.GetObject("btnViewDuplicates.TextAlign"), System.Drawing.ContentAlignment)
        Me.btnViewDuplicates.Visible = CType(resources.GetObject("btnViewDuplicates.Visible"), Boolean)
        '
        'DuplicateMessageForm
        '
        Me.AcceptButton = Me.btnViewDuplicates
        Me.AccessibleDescription = resources.GetString("$this.AccessibleDescription")
        Me.AccessibleName = resources.GetString("$this.AccessibleName")
        Me.AutoScaleBaseSize = CType(resources.GetObject("$this.AutoScaleBaseSize"), System.Drawing.Size)
        Me.AutoScroll = CType(resources.GetObject("$this.AutoScroll"), Boolean)
        Me.AutoScrollMargin = CType(resources.GetObject("$this.AutoScrollMargin"), System.Drawing.Size)
        Me.AutoScrollMinSize = CType(resources.GetObject("$this.AutoScrollMinSize"), System.Drawing.Size)
        Me.BackgroundImage = CType(resources.GetObject("$this.BackgroundImage"), System.Drawing.Image)
        Me.CancelButton = Me.btnCancelSave
        Me.ClientSize = CType(resources.GetObject("$this.ClientSize"), System.Drawing.Size)
        Me.ControlBox = False
        Me.Controls.Add(Me.btnViewDuplicates)
        Me.Controls.Add(Me.btnSaveRecord)
        Me.Controls.Add(Me.btnCancelSave)
        Me.Controls.Add(Me.lblMessage)
        Me.Enabled = CType(resources.GetObject("$this.Enabled"), Boolean)
        Me.Font = CType(resources.GetObject("$this.Font"), System.Drawing.Font)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.ImeMode = CType(resources.GetObject("$this.ImeMode"), System.Windows.Forms.ImeMode)
        Me.Location = CType(resources.GetObject("$this.Location"), System.Drawing.Point)
        Me.MaximizeBox = False
        Me.MaximumSize = CType(resources.GetObject("$this.MaximumSize"), System.Drawing.Size)
        Me.MinimizeBox = False
        Me.MinimumSize = CType(resources.GetObject("$this.MinimumSize"), System.Drawing.Size)
        Me.Name = "DuplicateMessageForm"
        Me.RightToLeft = CType(resources.GetObject("$this.RightToLeft"), System.Windows.Forms.RightToLeft)
        Me.ShowInTaskbar = False
        Me.StartPosition = CType(resources.GetObject("$this.StartPosition"), System.Windows.Forms.FormStartPosition)
        Me.Text = resources.GetString("$this.Text")
        Me.ResumeLayout(False)

    End Sub

End Class
