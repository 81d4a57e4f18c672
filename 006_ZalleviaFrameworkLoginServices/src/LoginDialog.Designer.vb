Partial Class LoginDialog
	Inherits System.Windows.Forms.Form

	'Form overrides dispose to clean up the component list.
	Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)

		If disposing Then
			If Not (components Is Nothing) Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(disposing)

		GC.Collect()
		GC.WaitForPendingFinalizers()

	End Sub

	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer

	'NOTE: The following procedure is required by the Windows Form Designer
	'
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(LoginDialog))
		Me.cmdOK = New System.Windows.Forms.Button
		Me.cmdCancel = New System.Windows.Forms.Button
		Me.txtServer = New System.Windows.Forms.TextBox
		Me.lblServer = New System.Windows.Forms.Label
		Me.txtUsersDatabase = New System.Windows.Forms.TextBox
		Me.lblUsersDatabase = New System.Windows.Forms.Label
		Me.txtEntitiesDatabase = New System.Windows.Forms.TextBox
		Me.lblEntitiesDatabase = New System.Windows.Forms.Label
		Me.gbTrusted = New System.Windows.Forms.GroupBox
		Me.chkBlankPassword = New System.Windows.Forms.CheckBox
		Me.chkSavePassword = New System.Windows.Forms.CheckBox
		Me.txtPassword = New System.Windows.Forms.TextBox
		Me.lblPassword = New System.Windows.Forms.Label
		Me.txtUserName = New System.Windows.Forms.TextBox
		Me.lblUserName = New System.Windows.Forms.Label
		Me.optTrusted = New System.Windows.Forms.RadioButton
		Me.optUntrusted = New System.Windows.Forms.RadioButton
		Me.chkUpdateLoginProfile = New System.Windows.Forms.CheckBox
		Me.ErrorProvider1 = New System.Windows.Forms.ErrorProvider(Me.components)
		Me.cmdDoServerDialog = New System.Windows.Forms.Button
		Me.Panel1 = New System.Windows.Forms.Panel
		Me.gbTrusted.SuspendLayout()
		CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.SuspendLayout()
		'
		'cmdOK
		'
		resources.ApplyResources(Me.cmdOK, "cmdOK")
		Me.cmdOK.DialogResult = System.Windows.Forms.DialogResult.OK
		Me.cmdOK.Name = "cmdOK"
		'
		'cmdCancel
		'
		resources.ApplyResources(Me.cmdCancel, "cmdCancel")
		Me.cmdCancel.CausesValidation = False
		Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
		Me.cmdCancel.Name = "cmdCancel"
		'
		'txtServer
		'
		resources.ApplyResources(Me.txtServer, "txtServer")
		Me.txtServer.Name = "txtServer"
		'
		'lblServer
		'
		Me.lblServer.BackColor = System.Drawing.Color.Transparent
		resources.ApplyResources(Me.lblServer, "lblServer")
		Me.lblServer.Name = "lblServer"
		'
		'txtUsersDatabase
		'
		resources.ApplyResources(Me.txtUsersDatabase, "txtUsersDatabase")
		Me.txtUsersDatabase.Name = "txtUsersDatabase"
		'
		'lblUsersDatabase
		'
		Me.lblUsersDatabase.BackColor = System.Drawing.Color.Transparent
		resources.ApplyResources(Me.lblUsersDatabase, "lblUsersDatabase")
		Me.lblUsersDatabase.Name = "lblUsersDatabase"
		'
		'txtEntitiesDatabase
		'
		resources.ApplyResources(Me.txtEntitiesDatabase, "txtEntitiesDatabase")
		Me.txtEntitiesDatabase.Name = "txtEntitiesDatabase"
		'
		'lblEntitiesDatabase
		'
		Me.lblEntitiesDatabase.BackColor = System.Drawing.Color.Transparent
		resources.ApplyResources(Me.lblEntitiesDatabase, "lblEntitiesDatabase")
		Me.lblEntitiesDatabase.Name = "lblEntitiesDatabase"
		'
		'gbTrusted
		'
		Me.gbTrusted.BackColor = System.Drawing.Color.Transparent
		Me.gbTrusted.Controls.Add(Me.chkBlankPassword)
		Me.gbTrusted.Controls.Add(Me.chkSavePassword)
		Me.gbTrusted.Controls.Add(Me.txtPassword)
		Me.gbTrusted.Controls.Add(Me.lblPassword)
		Me.gbTrusted.Controls.Add(Me.txtUserName)
		Me.gbTrusted.Controls.Add(Me.lblUserName)
		Me.gbTrusted.Controls.Add(Me.optTrusted)
		Me.gbTrusted.Controls.Add(Me.optUntrusted)
		resources.ApplyResources(Me.gbTrusted, "gbTrusted")
		Me.gbTrusted.Name = "gbTrusted"
		Me.gbTrusted.TabStop = False
		'
		'chkBlankPassword
		'
		resources.ApplyResources(Me.chkBlankPassword, "chkBlankPassword")
		Me.chkBlankPassword.Name = "chkBlankPassword"
		'
		'chkSavePassword
		'
		resources.ApplyResources(Me.chkSavePassword, "chkSavePassword")
		Me.chkSavePassword.Name = "chkSavePassword"
		'
		'txtPassword
		'
		resources.ApplyResources(Me.txtPassword, "txtPassword")
		Me.txtPassword.Name = "txtPassword"
		'
		'lblPassword
		'
		Me.lblPassword.BackColor = System.Drawing.Color.Transparent
		resources.ApplyResources(Me.lblPassword, "lblPassword")
		Me.lblPassword.Name = "lblPassword"
		'
		'txtUserName
		'
		resources.ApplyResources(Me.txtUserName, "txtUserName")
		Me.txtUserName.Name = "txtUserName"
		'
		'lblUserName
		'
		Me.lblUserName.BackColor = System.Drawing.Color.Transparent
		resources.ApplyResources(Me.lblUserName, "lblUserName")
		Me.lblUserName.Name = "lblUserName"
		'
		'optTrusted
		'
		Me.optTrusted.Checked = True
		resources.ApplyResources(Me.optTrusted, "optTrusted")
		Me.optTrusted.Name = "optTrusted"
		Me.optTrusted.TabStop = True
		'
		'optUntrusted
		'
		resources.ApplyResources(Me.optUntrusted, "optUntrusted")
		Me.optUntrusted.Name = "optUntrusted"
		'
		'chkUpdateLoginProfile
		'
		resources.ApplyResources(Me.chkUpdateLoginProfile, "chkUpdateLoginProfile")
		Me.chkUpdateLoginProfile.BackColor = System.Drawing.Color.Transparent
		Me.chkUpdateLoginProfile.Name = "chkUpdateLoginProfile"
		Me.chkUpdateLoginProfile.UseVisualStyleBackColor = False
		'
		'ErrorProvider1
		'
		Me.ErrorProvider1.ContainerControl = Me
		resources.ApplyResources(Me.ErrorProvider1, "ErrorProvider1")
		'
		'cmdDoServerDialog
		'
		Me.cmdDoServerDialog.BackColor = System.Drawing.SystemColors.Control
		resources.ApplyResources(Me.cmdDoServerDialog, "cmdDoServerDialog")
		Me.cmdDoServerDialog.Name = "cmdDoServerDialog"
		Me.cmdDoServerDialog.UseVisualStyleBackColor = False
		'
		'Panel1
		'
		resources.ApplyResources(Me.Panel1, "Panel1")
		Me.Panel1.BackgroundImage = My.Resources.Resources.Zallevia_400_pix
		Me.Panel1.Name = "Panel1"
		'
		'LoginDialog
		'
		Me.AcceptButton = Me.cmdOK
		resources.ApplyResources(Me, "$this")
		Me.CancelButton = Me.cmdCancel
		Me.ControlBox = False
		Me.Controls.Add(Me.Panel1)
		Me.Controls.Add(Me.cmdDoServerDialog)
		Me.Controls.Add(Me.chkUpdateLoginProfile)
		Me.Controls.Add(Me.gbTrusted)
		Me.Controls.Add(Me.txtEntitiesDatabase)
		Me.Controls.Add(Me.txtUsersDatabase)
		Me.Controls.Add(Me.txtServer)
		Me.Controls.Add(Me.lblEntitiesDatabase)
		Me.Controls.Add(Me.lblUsersDatabase)
		Me.Controls.Add(Me.cmdCancel)
		Me.Controls.Add(Me.cmdOK)
		Me.Controls.Add(Me.lblServer)
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "ALoginForm"
		Me.gbTrusted.ResumeLayout(False)
		Me.gbTrusted.PerformLayout()
		CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).EndInit()
		Me.ResumeLayout(False)
		Me.PerformLayout()

	End Sub
	Friend WithEvents cmdDoServerDialog As System.Windows.Forms.Button
	Friend WithEvents Panel1 As System.Windows.Forms.Panel
	Friend WithEvents cmdOK As System.Windows.Forms.Button
	Friend WithEvents cmdCancel As System.Windows.Forms.Button
	Friend WithEvents txtServer As System.Windows.Forms.TextBox
	Friend WithEvents lblServer As System.Windows.Forms.Label
	Friend WithEvents txtUsersDatabase As System.Windows.Forms.TextBox
	Friend WithEvents lblUsersDatabase As System.Windows.Forms.Label
	Friend WithEvents txtEntitiesDatabase As System.Windows.Forms.TextBox
	Friend WithEvents lblEntitiesDatabase As System.Windows.Forms.Label
	Friend WithEvents gbTrusted As System.Windows.Forms.GroupBox
	Friend WithEvents optTrusted As System.Windows.Forms.RadioButton
	Friend WithEvents txtUserName As System.Windows.Forms.TextBox
	Friend WithEvents lblUserName As System.Windows.Forms.Label
	Friend WithEvents txtPassword As System.Windows.Forms.TextBox
	Friend WithEvents lblPassword As System.Windows.Forms.Label
	Friend WithEvents optUntrusted As System.Windows.Forms.RadioButton
	Friend WithEvents chkUpdateLoginProfile As System.Windows.Forms.CheckBox
	Friend WithEvents chkSavePassword As System.Windows.Forms.CheckBox
	Friend WithEvents chkBlankPassword As System.Windows.Forms.CheckBox
	Friend WithEvents ErrorProvider1 As System.Windows.Forms.ErrorProvider
End Class
