Partial Class ObjectFileBrowser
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
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents lblType As System.Windows.Forms.Label
    Friend WithEvents btnNew As System.Windows.Forms.Button
    Friend WithEvents btnUpdate As System.Windows.Forms.Button
    Friend WithEvents imgListSmall As System.Windows.Forms.ImageList
    Friend WithEvents imgListLarge As System.Windows.Forms.ImageList
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents lvwMain As System.Windows.Forms.ListView
    Friend WithEvents btnUp As System.Windows.Forms.Button
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ObjectFileBrowser))
        Me.btnOK = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        Me.lvwMain = New System.Windows.Forms.ListView
        Me.imgListLarge = New System.Windows.Forms.ImageList(Me.components)
        Me.imgListSmall = New System.Windows.Forms.ImageList(Me.components)
        Me.lblType = New System.Windows.Forms.Label
        Me.btnNew = New System.Windows.Forms.Button
        Me.btnUpdate = New System.Windows.Forms.Button
        Me.btnUp = New System.Windows.Forms.Button
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog
        Me.SuspendLayout()
        '
        'btnOK
        '
        Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOK.Location = New System.Drawing.Point(269, 236)
        Me.btnOK.Name = StringDecoder.Decode("ᓋᓝᓗᒸᒴ")
        Me.btnOK.Size = New System.Drawing.Size(80, 21)
        Me.btnOK.TabIndex = 3
        Me.btnOK.Text = StringDecoder.Decode("ᒸᒴ")
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(355, 236)
        Me.btnCancel.Name = StringDecoder.Decode("ᓋᓝᓗᒬᓊᓗᓌᓎᓕ")
        Me.btnCancel.Size = New System.Drawing.Size(80, 21)
        Me.btnCancel.TabIndex = 4
        Me.btnCancel.Text = StringDecoder.Decode("ᒬᓊᓗᓌᓎᓕ")
        '
        'lvwMain
        '
        Me.lvwMain.HideSelection = False
        Me.lvwMain.LargeImageList = Me.imgListLarge
        Me.lvwMain.Location = New System.Drawing.Point(2, 24)
        Me.lvwMain.MultiSelect = False
        Me.lvwMain.Name = StringDecoder.Decode("ᓕᓟᓠᒶᓊᓒᓗ")
        Me.lvwMain.Size = New System.Drawing.Size(434, 207)
        Me.lvwMain.SmallImageList = Me.imgListSmall
        Me.lvwMain.TabIndex = 0
        Me.lvwMain.UseCompatibleStateImageBehavior = False
        Me.lvwMain.View = System.Windows.Forms.View.List
        '
        'imgListLarge
        '
        Me.imgListLarge.ColorDepth = System.Windows.Forms.ColorDepth.Depth8Bit
        Me.imgListLarge.ImageSize = New System.Drawing.Size(32, 32)
        Me.imgListLarge.TransparentColor = System.Drawing.Color.Transparent
        '
        'imgListSmall
        '
        Me.imgListSmall.ImageStream = CType(resources.GetObject(StringDecoder.Decode("ᓒᓖᓐᒵᓒᓜᓝᒼᓖᓊᓕᓕᒗᒲᓖᓊᓐᓎᒼᓝᓛᓎᓊᓖ")), System.Windows.Forms.ImageListStreamer)
        Me.imgListSmall.TransparentColor = System.Drawing.Color.Transparent
        Me.imgListSmall.Images.SetKeyName(0, "")
        Me.imgListSmall.Images.SetKeyName(1, "")
        Me.imgListSmall.Images.SetKeyName(2, "")
        Me.imgListSmall.Images.SetKeyName(3, "")
        Me.imgListSmall.Images.SetKeyName(4, "")
        '
        'lblType
        '
        Me.lblType.Location = New System.Drawing.Point(6, 4)
        Me.lblType.Name = StringDecoder.Decode("ᓕᓋᓕᒽᓢᓙᓎ")
        Me.lblType.Size = New System.Drawing.Size(398, 16)
        Me.lblType.TabIndex = 3
        Me.lblType.Text = StringDecoder.Decode("ᒸᓋᓓᓎᓌᓝᒉᒬᓘᓗᓝᓎᓡᓝᓜ")
        '
        'btnNew
        '
        Me.btnNew.Location = New System.Drawing.Point(4, 236)
        Me.btnNew.Name = StringDecoder.Decode("ᓋᓝᓗᒷᓎᓠ")
        Me.btnNew.Size = New System.Drawing.Size(80, 21)
        Me.btnNew.TabIndex = 1
        Me.btnNew.Text = StringDecoder.Decode("ᒏᒷᓎᓠ")
        '
        'btnUpdate
        '
        Me.btnUpdate.Location = New System.Drawing.Point(89, 236)
        Me.btnUpdate.Name = StringDecoder.Decode("ᓋᓝᓗᒾᓙᓍᓊᓝᓎ")
        Me.btnUpdate.Size = New System.Drawing.Size(80, 21)
        Me.btnUpdate.TabIndex = 2
        Me.btnUpdate.Text = StringDecoder.Decode("ᒏᒾᓙᓍᓊᓝᓎ")
        '
        'btnUp
        '
        Me.btnUp.ImageIndex = 4
        Me.btnUp.ImageList = Me.imgListSmall
        Me.btnUp.Location = New System.Drawing.Point(415, 1)
        Me.btnUp.Name = StringDecoder.Decode("ᓋᓝᓗᒾᓙ")
        Me.btnUp.Size = New System.Drawing.Size(21, 21)
        Me.btnUp.TabIndex = 5
        '
        'ObjectFileBrowser
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 14)
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(438, 260)
        Me.Controls.Add(Me.btnUp)
        Me.Controls.Add(Me.btnUpdate)
        Me.Controls.Add(Me.btnNew)
        Me.Controls.Add(Me.lblType)
        Me.Controls.Add(Me.lvwMain)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.Font = New System.Drawing.Font(StringDecoder.Decode("ᒽᓊᓑᓘᓖᓊ"), 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = StringDecoder.Decode("ᒸᓋᓓᓎᓌᓝᒻᓎᓙᓘᓜᓒᓝᓘᓛᓢᒭᓒᓊᓕᓘᓐ")
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = StringDecoder.Decode("ᒼᓎᓕᓎᓌᓝᒉᒸᓋᓓᓎᓌᓝᒉᒻᓎᓙᓘᓜᓒᓝᓘᓛᓢᒉᒸᓋᓓᓎᓌᓝ")
        Me.ResumeLayout(False)

    End Sub

End Class
