' A Windows Forms login dialog that collects a server name, a users database, an entities database
' and either trusted login or a user name and password. The caller sets the four visibility flags
' and the value properties before showing the form. On Load, the visible rows are stacked downward
' and the form height is fitted to the last one. The trusted/untrusted radio buttons and the
' blank-password and update-profile check boxes decide which inputs are enabled, through
' UpdateTrustedUITypes and the CheckedChanged handlers. OK checks for blank visible fields and
' sets DialogResult only when none is found, and Closing checks again and may ask before a
' password is saved.
Imports Zallevia.Framework.DataServices

Friend Class LoginDialog

	''' <summary>
	''' These flags are read only in LoginDialog_Load, so changing them after the form has loaded
	''' leaves the layout as it is.
	''' </summary>
	Private m_boolShowServer As Boolean = False
	Private m_boolShowUsersDb As Boolean = False
	Private m_boolShowEntitiesDbAlways As Boolean = False
	Private m_boolShowTrusted As Boolean = False

	Public Sub New()
		MyBase.New()

		'This call is required by the Windows Form Designer.
		InitializeComponent()

		'Add any initialization after the InitializeComponent() call

	End Sub

	Public Property ServerVisible() As Boolean
		Get
			Return m_boolShowServer
		End Get
		Set(ByVal Value As Boolean)
			m_boolShowServer = Value
		End Set
	End Property

	Public Property UsersDatabaseVisible() As Boolean
		Get
			Return m_boolShowUsersDb
		End Get
		Set(ByVal Value As Boolean)
			m_boolShowUsersDb = Value
		End Set
	End Property

	Public Property EntitiesDatabaseVisible() As Boolean
		Get
			Return m_boolShowEntitiesDbAlways
		End Get
		Set(ByVal Value As Boolean)
			m_boolShowEntitiesDbAlways = Value
		End Set
	End Property

	Public Property TrustedVisible() As Boolean
		Get
			Return m_boolShowTrusted
		End Get
		Set(ByVal Value As Boolean)
			m_boolShowTrusted = Value
		End Set
	End Property

	''' <summary>
	''' The value properties read and write the controls directly, so they can be filled before
	''' ShowDialog and read after the dialog closes.
	''' </summary>
	Public Property ServerName() As String
		Get
			Return Me.txtServer.Text
		End Get
		Set(ByVal Value As String)
			Me.txtServer.Text = Value
		End Set
	End Property

	Public Property UsersDatabaseName() As String
		Get
			Return Me.txtUsersDatabase.Text
		End Get
		Set(ByVal Value As String)
			Me.txtUsersDatabase.Text = Value
		End Set
	End Property

	Public Property EntitiesDatabaseName() As String
		Get
			Return Me.txtEntitiesDatabase.Text
		End Get
		Set(ByVal Value As String)
			Me.txtEntitiesDatabase.Text = Value
		End Set
	End Property

	Public Property TrustedSelected() As Boolean
		Get
			Return Me.optTrusted.Checked
		End Get
		Set(ByVal Value As Boolean)
			' Both radio buttons are written so the pair stays consistent, and each change raises
			' CheckedChanged, which reruns UpdateTrustedUITypes.
			Me.optTrusted.Checked = Value
			Me.optUntrusted.Checked = Not Value
		End Set
	End Property

	Public Property UserName() As String
		Get
			Return Me.txtUserName.Text
		End Get
		Set(ByVal Value As String)
			Me.txtUserName.Text = Value
		End Set
	End Property

	''' <summary>
	''' Returns the password in the UI even if it is set to be blank.
	''' </summary>
	''' <param name="SavePassword"></param>
	''' <value></value>
	Public Property Password(ByVal SavePassword As Boolean) As String
		Get
			Return Me.txtPassword.Text
		End Get
		Set(ByVal Value As String)
			' SavePassword matters only when setting. An empty value with SavePassword True checks
			' the blank-password box and disables the text box, and any other pair unchecks it and
			' enables the box. For example, Password(False) = "" leaves the box enabled and
			' unchecked, so OK will then ask for a password.
			Me.txtPassword.Text = Value
			If Value.Length = 0 And SavePassword Then
				Me.chkBlankPassword.Checked = True
				Me.txtPassword.Enabled = False
			Else
				Me.chkBlankPassword.Checked = False
				Me.txtPassword.Enabled = True
			End If
		End Set
	End Property

	''' <summary>
	''' Recomputes enabled states from the radio buttons. The user name and the blank-password box
	''' are enabled only for untrusted login, the password only when untrusted and not marked blank,
	''' and save-password only when untrusted and the profile update box is checked.
	''' </summary>
	Private Sub UpdateTrustedUITypes()
		Me.txtUserName.Enabled = Me.optUntrusted.Checked
		Me.txtPassword.Enabled = (Me.optUntrusted.Checked AndAlso Not Me.chkBlankPassword.Checked)
		Me.chkBlankPassword.Enabled = Me.optUntrusted.Checked
		Me.chkSavePassword.Enabled = (Me.optUntrusted.Checked AndAlso Me.chkUpdateLoginProfile.Checked)
		' Switching to trusted clears both password check boxes, so a blank or saved password
		' choice does not carry over.
		If Me.optTrusted.Checked Then
			Me.chkBlankPassword.Checked = False
			Me.chkSavePassword.Checked = False
		End If

		' get information about ui customization
		Dim cred As New UserCredentials("", "", "", False, -1, "", "", Nothing, False, -1, False)
		With cred.UI
			' if color scheme is not default, set it here
			Select Case .ColorScheme
				Case ZalleviaColorScheme.LightBlue
					Me.BackColor = System.Drawing.Color.FromArgb(227, 239, 255)
				Case ZalleviaColorScheme.Gray
					Me.BackColor = System.Drawing.Color.Gainsboro
				Case ZalleviaColorScheme.Silver
					Me.BackColor = System.Drawing.Color.Silver
			End Select
		End With
	End Sub

	''' <summary>
	''' On a switch between radio buttons, both handlers fire, because the one being unchecked also
	''' raises CheckedChanged, so UpdateTrustedUITypes runs twice per change.
	''' </summary>
	Private Sub optTrusted_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optTrusted.CheckedChanged
		UpdateTrustedUITypes()
	End Sub

	Private Sub optUntrusted_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optUntrusted.CheckedChanged
		UpdateTrustedUITypes()
	End Sub

	Private Sub LoginDialog_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
		' Each visible row is placed at the current Y, starting at 60, with its label 2 pixels
		' lower, and Y then advances by 25. intServerHeight tracks the bottom of the last shown
		' control and stays 382 if nothing is shown.
		Const EDITLOCATION = 60, GBLOCATION = 382 ' new location
		Dim intYLocation As Integer = EDITLOCATION
		Dim intServerHeight As Integer = GBLOCATION

		If Me.ServerVisible Then
			Me.txtServer.Location = New System.Drawing.Point(Me.txtServer.Location.X, intYLocation)
			Me.lblServer.Location = New System.Drawing.Point(Me.lblServer.Location.X, intYLocation + 2)
			intServerHeight = intYLocation + Me.txtServer.Size.Height
			intYLocation += 25
			Me.txtServer.Visible = True
			Me.lblServer.Visible = True
			Me.cmdDoServerDialog.Visible = True
		Else
			Me.txtServer.Visible = False
			Me.lblServer.Visible = False
			Me.cmdDoServerDialog.Visible = False
		End If

		If Me.UsersDatabaseVisible Then
			Me.txtUsersDatabase.Location = New System.Drawing.Point(Me.txtUsersDatabase.Location.X, intYLocation)
			Me.lblUsersDatabase.Location = New System.Drawing.Point(Me.lblUsersDatabase.Location.X, intYLocation + 2)
			intServerHeight = intYLocation + Me.txtUsersDatabase.Size.Height
			intYLocation += 25
			Me.txtUsersDatabase.Visible = True
			Me.lblUsersDatabase.Visible = True
		Else
			Me.txtUsersDatabase.Visible = False
			Me.lblUsersDatabase.Visible = False
		End If

		If Me.EntitiesDatabaseVisible Then
			Me.txtEntitiesDatabase.Location = New System.Drawing.Point(Me.txtEntitiesDatabase.Location.X, intYLocation)
			Me.lblEntitiesDatabase.Location = New System.Drawing.Point(Me.lblEntitiesDatabase.Location.X, intYLocation + 2)
			intServerHeight = intYLocation + Me.txtEntitiesDatabase.Size.Height
			intYLocation += 25
			Me.txtEntitiesDatabase.Visible = True
			Me.lblEntitiesDatabase.Visible = True
		Else
			Me.txtEntitiesDatabase.Visible = False
			Me.lblEntitiesDatabase.Visible = False
		End If

		' The group box comes last, so Y is not advanced after it.
		If Me.TrustedVisible Then
			Me.gbTrusted.Location = New System.Drawing.Point(Me.gbTrusted.Location.X, intYLocation)
			intServerHeight = intYLocation + Me.gbTrusted.Size.Height
			Me.gbTrusted.Visible = True
		Else
			Me.gbTrusted.Visible = False
		End If

		' Example: server, users database and group box shown, entities hidden. The rows sit at 60
		' and 85, the box at 110, and the form height is 110 + box height + 59. With nothing shown
		' the height is 382 + 59 = 441.
		Me.Size = New System.Drawing.Size(Me.Size.Width, intServerHeight + 59)
		' Runs after layout so that the enabled states and background color match the values the
		' caller set before showing.
		Call UpdateTrustedUITypes()

	End Sub

	Private Sub chkBlankPassword_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkBlankPassword.CheckedChanged
		' Checking blank password clears and disables the text box, and unchecking only re-enables
		' it, so earlier text is not restored.
		If Me.chkBlankPassword.Checked Then
			Me.txtPassword.Enabled = False
			Me.txtPassword.Text = vbNullString
		Else
			Me.txtPassword.Enabled = True
		End If
	End Sub

	Private Sub LoginDialog_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing

		' These checks run only when the form closes with OK. Unlike cmdOK_Click, they collect
		' every problem into one list rather than stopping at the first, and the server name is
		' not checked here.
		If Me.DialogResult = DialogResult.OK Then
			Dim strMessages As New ArrayList(8)
			If Me.txtUsersDatabase.Visible AndAlso Me.txtUsersDatabase.Text.Length = 0 Then
				strMessages.Add(LoginConstants.GetLocalizedString(LoginStrings.USERS_DB_BLANK_MSG))
			End If
			If Me.txtEntitiesDatabase.Visible AndAlso Me.txtEntitiesDatabase.Text.Length = 0 Then
				strMessages.Add(LoginConstants.GetLocalizedString(LoginStrings.ENTITIES_DB_BLANK_MSG))
			End If

			If Me.optUntrusted.Checked Then
				If Me.txtUserName.Text.Length = 0 Then
					strMessages.Add(LoginConstants.GetLocalizedString(LoginStrings.USERNAME_BLANK_MSG))
				End If

				' An empty password is accepted only when the blank-password box is checked.
				If (Me.txtPassword.Text.Length = 0 And Not Me.chkBlankPassword.Checked) Then
					strMessages.Add(LoginConstants.GetLocalizedString(LoginStrings.PASSWORD_BLANK_MSG))
				End If
			End If

			If strMessages.Count > 0 Then
				Dim objException As LoginException = LoginConstants.CreateMissingInformationException(strMessages)
				MessageBox.Show(objException.Message, Me.Text, MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation)
				' Cancelling the close keeps the dialog open with the entered values intact.
				e.Cancel = True 'let the user track down the problem
			ElseIf Me.chkSavePassword.Checked Then
				' The warning text receives three line breaks as its format arguments. Button2
				' makes No the default, and No cancels the close, so pressing Enter keeps the
				' dialog open.
				e.Cancel = (MessageBox.Show(String.Format(LoginConstants.GetLocalizedString(LoginStrings.WARNING_SAVING_PASSWORD_MSG), Environment.NewLine, Environment.NewLine, Environment.NewLine), Me.Text, MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = DialogResult.No)
			End If
		End If
	End Sub

	Private Sub chkUpdateLoginProfile_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkUpdateLoginProfile.CheckedChanged
		' Save-password becomes available only for untrusted login, and under trusted login it
		' stays disabled and cleared. Unchecking the profile box clears save-password but leaves
		' its enabled state unchanged.
		If Me.chkUpdateLoginProfile.Checked Then
			If Me.optUntrusted.Checked Then
				Me.chkSavePassword.Enabled = True
			Else
				Me.chkSavePassword.Enabled = False
				Me.chkSavePassword.Checked = False
			End If
		Else
			Me.chkSavePassword.Checked = False
		End If
	End Sub

	Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOK.Click
		Dim strError As New Text.StringBuilder
		' DialogResult is reset first so the form stays open when a check fails. Setting OK at the
		' end closes the form and starts the Closing checks.
		Me.DialogResult = DialogResult.None
		' Checks run in order (server, users database, entities database, user name, password),
		' and only the first failure is reported. The user name and password checks apply only
		' when the group box is shown and the inputs are enabled, which means untrusted mode.
		If Me.txtServer.Visible AndAlso Me.txtServer.Text.Length = 0 Then
			strError.AppendLine(LoginConstants.GetLocalizedString(LoginStrings.SERVER_BLANK_MSG))
		ElseIf Me.txtUsersDatabase.Visible AndAlso Me.txtUsersDatabase.Text.Length = 0 Then
			strError.AppendLine(LoginConstants.GetLocalizedString(LoginStrings.USERS_DB_BLANK_MSG))
		ElseIf Me.txtEntitiesDatabase.Visible AndAlso Me.txtEntitiesDatabase.Text.Length = 0 Then
			strError.AppendLine(LoginConstants.GetLocalizedString(LoginStrings.ENTITIES_DB_BLANK_MSG))
		ElseIf (Me.gbTrusted.Visible AndAlso Me.txtUserName.Enabled) AndAlso Me.txtUserName.Text.Length = 0 Then
			strError.AppendLine(LoginConstants.GetLocalizedString(LoginStrings.USERNAME_BLANK_MSG))
		ElseIf (Me.gbTrusted.Visible AndAlso Me.txtPassword.Enabled) AndAlso (Not Me.chkBlankPassword.Checked) AndAlso Me.txtPassword.Text.Length = 0 Then
			strError.AppendLine(LoginConstants.GetLocalizedString(LoginStrings.PASSWORD_BLANK_MSG))
		End If

		If strError.Length > 0 Then
			MsgBox(strError.ToString, MsgBoxStyle.OkOnly, Me.Text)
		Else
			Me.DialogResult = DialogResult.OK
		End If
	End Sub

	Private Sub txtServer_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtServer.Validating
		Dim strError As String = vbNullString
	End Sub

	Private Sub txtEntitiesDatabase_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtEntitiesDatabase.Validating
		Dim strError As String = vbNullString
		' Cancelling validation keeps focus in the entities database box while it is empty, so the
		' user cannot move on until it has text.
		If Me.txtEntitiesDatabase.Text.Length = 0 Then
			strError = LoginConstants.GetLocalizedString(LoginStrings.ENTITIES_DB_BLANK_MSG)
			e.Cancel = True
		End If
	End Sub

	Private Sub txtUsersDatabase_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtUsersDatabase.Validating
		Dim strError As String = vbNullString

		' Same rule for the users database box: focus stays there while it is empty.
		If Me.txtUsersDatabase.Text.Length = 0 Then
			strError = LoginConstants.GetLocalizedString(LoginStrings.USERS_DB_BLANK_MSG)
			e.Cancel = True
		End If
	End Sub

	Private Sub txtUserName_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtUserName.Validating
		If Me.txtUserName.Text.Length > 0 Then

		End If
	End Sub

	Private Sub txtPassword_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtPassword.Validating
		If Me.txtPassword.Text.Length > 0 Then

		End If
	End Sub

	Private Sub cmdDoServerDialog_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdDoServerDialog.Click
		' The server list is loaded from configuration, called with the argument False. If at
		' least one server exists, the list is shown modally, centered on this form.
		Dim dlg As New ServerListDialog
		dlg.LoadServersFromConfigFile(False)
		If (dlg.Servers.Count > 0) Then
			dlg.TopMost = False
			dlg.StartPosition = FormStartPosition.CenterParent
			dlg.ShowDialog(Me)
			' On OK, the chosen server is copied and focus moves to the next visible input: users
			' database, then entities database, then the untrusted radio button.
			If dlg.DialogResult = DialogResult.OK Then
				Me.txtServer.Text = dlg.ServerName
				If Me.txtUsersDatabase.Visible Then
					txtUsersDatabase.Focus()
				ElseIf Me.txtEntitiesDatabase.Visible Then
					Me.txtEntitiesDatabase.Focus()
				Else
					Me.optUntrusted.Focus()
				End If
			End If
		Else
			MsgBox("Zallevia needs to know the name of a server to connect to.  Please specify the name of a server in the blank Server Name edit box.", MsgBoxStyle.OkOnly, Me.Text)
		End If
		' The list dialog is disposed on both paths, whether or not any servers were found.
		dlg.Dispose()
	End Sub

	Private Sub txtServer_Validating1(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
		Dim strError As String = vbNullString
		' Unlike the other Validating handlers, this one moves focus back to the server box
		' instead of setting e.Cancel.
		If Me.txtServer.Text.Length = 0 Then
			strError = LoginConstants.GetLocalizedString(LoginStrings.SERVER_BLANK_MSG)
			Me.txtServer.Focus()
		End If
	End Sub
End Class
