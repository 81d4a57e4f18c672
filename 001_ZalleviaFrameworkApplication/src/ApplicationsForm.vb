' Lets the user choose which applications go into a selection, with two grids side by side:
' available on the left and selected on the right. Config must be called first. It stores the
' credentials, localizes and skins the form, then fills both grids from a database view. Rows move
' between the grids through MoveAllItems and MoveItem, and every change enables OK. On an OK
' close, the Closing handler checks the selection size and copies the selected rows into
' m_aApplicationInfo, which callers read through ApplicationIDs.
Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Data
Imports C1.Win.C1FlexGrid
Imports Zallevia.Framework.BusinessLogic
Imports Zallevia.Framework.ExceptionManagement
Imports Zallevia.Framework.DataServices
Imports Zallevia.Framework.ObjectRepository
Partial Public Class ApplicationsForm
	Inherits System.Windows.Forms.Form
	''' <summary>
	''' Set by Config and used by every later step for credentials, icons, culture and the base
	''' database name.
	''' </summary>
	Private m_oApplication As ValroVan
	Private m_oUserCredentials As UserCredentials
	Private m_oDataAction As DataAction
	''' <summary>
	''' Database name placed in front of the listing view as "name..view", which uses the default
	''' schema of that database.
	''' </summary>
	Private m_sBaseDatabase As String

	''' <summary>
	''' One selected application as returned to the caller: its ID from grid column 1 and its two
	''' checkbox flags from columns 4 and 5.
	''' </summary>
	Public Structure oApplicationInfo
		Public i64ApplicationID As Int64
		Public bInRibbon As Boolean
		Public bInAppTool As Boolean
	End Structure
	''' <summary>
	''' Stays Nothing until the form closes with OK; after that it always holds at least one
	''' element.
	''' </summary>
	Private m_aApplicationInfo As oApplicationInfo()

	' Compares two list view items by the text of one column
	Private Class ListViewItemComparer
		Inherits Object
		Implements IComparer

		Private ColumnToSort As Integer = 0
		Private OrderOfSort As SortOrder = SortOrder.Ascending

		Public Sub New()
		End Sub

		Public Sub New(ByVal SortColumn As Integer)
			ColumnToSort = SortColumn
		End Sub

		Public Sub New(ByVal SortColumn As Integer, ByVal SortOrder As SortOrder)
			ColumnToSort = SortColumn
			OrderOfSort = SortOrder
		End Sub

		''' <summary>
		''' Uses culture-sensitive String.Compare on the chosen column's text, then flips the sign
		''' for descending order; for "a" against "b", this gives a negative result ascending and a
		''' positive one descending.
		''' </summary>
		Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
			' Compare the two items.
			Dim icompare As Integer = [String].Compare(CType(x, ListViewItem).SubItems(ColumnToSort).Text, CType(y, ListViewItem).SubItems(ColumnToSort).Text)
			' Sort in descending order if the value of OrderOfSort 
			' is descending.
			If (OrderOfSort = SortOrder.Descending) Then
				icompare *= -1
			End If
			Return icompare
		End Function
	End Class

	Private m_iSortColumn As Integer = 0
	Private m_eSortOrder As SortOrder = SortOrder.Ascending
	Private m_iSortIndex As Integer = 0

	Public Sub New()
		MyBase.New()

		'This call is required by the Windows Form Designer.
		InitializeComponent()

		'Add any initialization after the InitializeComponent() call
	End Sub

	''' <summary>
	''' Both grids share one column layout: 1 is the ID, 2 the image index, 3 the display name with
	''' its icon, 4 In Ribbon, 5 In App Toolbar and 6 the object name. Only the header row (row 0)
	''' is relabelled here.
	''' </summary>
	Private Sub ReconfigureForm()
		btnOK.Text = CultureUtility.GetCultureLocal("btnOK", "OK", m_oUserCredentials)
		btnCancel.Text = CultureUtility.GetCultureLocal("btnCancel", "Cancel", m_oUserCredentials)

		fxgSelected.Rows(0)(3) = CultureUtility.GetCultureLocal("fxgSelectedHeaders", "Name", m_oUserCredentials)
		fxgSelected.Rows(0)(6) = CultureUtility.GetCultureLocal("fxgSelectedHeadersObjectName", "Object Name", m_oUserCredentials)
		fxgSelected.Rows(0)(4) = CultureUtility.GetCultureLocal("fxgSelectedHeadersInRibbon", "In Ribbon", m_oUserCredentials)
		fxgSelected.Rows(0)(5) = CultureUtility.GetCultureLocal("fxgSelectedHeadersInAppToolbar", "In App Toolbar", m_oUserCredentials)

		fxgAvailable.Rows(0)(3) = CultureUtility.GetCultureLocal("fxgSelectedHeaders", "Name", m_oUserCredentials)
		fxgAvailable.Rows(0)(6) = CultureUtility.GetCultureLocal("fxgSelectedHeadersObjectName", "Object Name", m_oUserCredentials)
		fxgAvailable.Rows(0)(4) = CultureUtility.GetCultureLocal("fxgSelectedHeadersInRibbon", "In Ribbon", m_oUserCredentials)
		fxgAvailable.Rows(0)(5) = CultureUtility.GetCultureLocal("fxgSelectedHeadersInAppToolbar", "In App Toolbar", m_oUserCredentials)

		Me.Text = CultureUtility.GetCultureLocal("ApplicationsForm", "Applications", m_oUserCredentials)

	End Sub

	''' <summary>
	''' The order matters: credentials must be set before ReconfigureForm and ApplySkin read them,
	''' and the base database and data action must exist before PopulateGrids runs its queries.
	''' </summary>
	Public Sub Config(ByVal Application As ValroVan)
		m_oApplication = Application
		If Not IsNothing(m_oApplication) Then
			m_oUserCredentials = m_oApplication.UserCredentials
		End If
		m_oApplication.LoadBrandIcon(Me, "")
		ReconfigureForm()
		'define the base DA object for all SQL execution
		m_oDataAction = New DataAction(Application.UserCredentials)

		m_sBaseDatabase = m_oApplication.GetEntityBaseDatabase("Applications")

		' OK starts disabled and is enabled only by a move, edit, drag or sort, so an unchanged
		' dialog cannot be confirmed.
		btnOK.Enabled = False

		'inilize Application themes
		ApplySkin()

		'populate the applications grids with All active and non-active application
		PopulateGrids()
	End Sub
	''' <summary>
	''' Read this after an OK close. A single element with ID -1 means nothing was selected.
	''' </summary>
	Public ReadOnly Property ApplicationIDs() As oApplicationInfo()
		Get
			Return m_aApplicationInfo
		End Get
	End Property
	''' <summary>
	''' Reloads both grids from scratch. Any exception is published rather than thrown, and the
	''' cursor is restored in the Finally block either way.
	''' </summary>
	Private Sub PopulateGrids()
		Dim displayName As String
		Dim dtAvailableApplications As DataTable = Nothing
		'Change the mouse Pointer
		Dim MyCursor As Cursor = Cursor.Current

		Try
			'Fill the grid with all the application in the system
			fxgSelected.AutoResize = True
			fxgSelected.SelectionMode = SelectionModeEnum.ListBox
			'Remove all the rows (clear the Grid) except the header row
			fxgSelected.Rows.RemoveRange(1, fxgSelected.Rows.Count - 1)

			fxgAvailable.AutoResize = True
			fxgAvailable.SelectionMode = SelectionModeEnum.ListBox
			'Remove all the rows (clear the Grid) except the header row
			fxgAvailable.Rows.RemoveRange(1, fxgAvailable.Rows.Count - 1)

			'Change the mouse pointer
			Cursor.Current = Cursors.WaitCursor
			' The culture ID from the credentials limits the listing to rows for the user's
			' culture.
			Dim strSQL As String = "SELECT * FROM " + m_sBaseDatabase + "..vwSystemApplicationListings WHERE CultureID=" + m_oApplication.UserCredentials.CultureID.ToString()
			dtAvailableApplications = m_oDataAction.GetDataTable(strSQL, IZalleviaDataAction.DSLCacheSetting.UseCache)

			Dim iSelectionCount As Integer = 0
			Dim iAvailableCount As Integer = 0
			' SA logins see every listed application; other logins keep only the applications that
			' appear in their own or the system-wide list.
			If ((Not dtAvailableApplications Is Nothing) AndAlso (Not dtAvailableApplications.Rows Is Nothing) AndAlso (dtAvailableApplications.Rows.Count > 0)) Then
				'Get the applications selected for the logged in user and system wide (UserID IS NULL)
				'and remove the available applications that are not among them
				If m_oUserCredentials.SQLLogin.ToUpper <> "SA" Then
					Dim strQuery As String = "SELECT ApplicationID, ApplicationName FROM vwSystemUserSelectedApplicationList WHERE (UserID=" + m_oUserCredentials.ZalleviaUserID.ToString() + " OR UserID IS NULL)  ORDER BY ApplicationName "
					Dim SelectionData As DataTable = m_oDataAction.GetDataTable(strQuery, IZalleviaDataAction.DSLCacheSetting.BypassCache)

					' The loop runs backwards so that RemoveAt(i) does not shift rows that have
					' not been checked yet.
					For i As Integer = dtAvailableApplications.Rows.Count - 1 To 0 Step -1
						If (Not dtAvailableApplications.Rows(i)("ApplicationID") Is Nothing) AndAlso (Not IsDBNull(dtAvailableApplications.Rows(i)("ApplicationID"))) AndAlso (dtAvailableApplications.Rows(i)("ApplicationID").ToString <> "") Then
							Dim strApplicationName As String = ""
							Dim blnRemoveRow As Boolean = False
							strApplicationName = dtAvailableApplications.Rows(i)("ApplicationName").ToString()
							' PageBuilder has no entry of its own in the user list. It is kept if
							' the list contains "Portals", and otherwise only if it contains
							' "Management Studio".
							If strApplicationName = "PageBuilder" Then
								strApplicationName = "Portals"
								For Each drRow As DataRow In SelectionData.Rows
									If drRow("ApplicationName").ToString() = strApplicationName Then
										blnRemoveRow = True
										Exit For
									End If
								Next
								If (blnRemoveRow = False) Then
									strApplicationName = "Management Studio"
									For Each drRow As DataRow In SelectionData.Rows
										If (drRow("ApplicationName").ToString() = strApplicationName) Then
											blnRemoveRow = True
											Exit For
										End If
									Next
								End If
							Else
								For Each drRow As DataRow In SelectionData.Rows
									If drRow("ApplicationName").ToString() = strApplicationName Then
										blnRemoveRow = True
										Exit For
									End If
								Next
							End If
							If (blnRemoveRow = False) Then
								dtAvailableApplications.Rows.RemoveAt(i)
							End If
						End If
					Next
				End If
			End If

			For Each drRow As DataRow In dtAvailableApplications.Rows
				' Only positive IDs are looked up for a localized name. If the lookup throws, or
				' the ID is zero or negative, the raw ApplicationName is shown.
				If CType(drRow("ApplicationID"), Long) > 0 Then
					Try
						displayName = CultureUtility.GetDisplayNameWithCulture(CType(drRow("ApplicationID"), Long), m_oApplication.UserCredentials.CultureID, drRow("ApplicationName").ToString, m_oApplication.UserCredentials)
					Catch
						displayName = drRow("ApplicationName").ToString()
					End Try
				Else
					displayName = drRow("ApplicationName").ToString()
				End If
				Dim Values(6) As Object
				Values(1) = CType(drRow("ID"), Long)
				Values(3) = displayName
				Values(4) = CType(drRow("AddToToolbarRibbon"), Boolean)
				Values(5) = CType(drRow("AddtoApplicationToolbar"), Boolean)
				Values(6) = drRow("ObjectName").ToString
				Dim imageIndex As Integer = 0
				' Icons are cached in imgApplication by their name. An icon not yet in the list is
				' fetched from the object repository as a file path and appended, so its index is
				' Count - 1. A blank result falls back to image 0.
				If drRow("Icon").ToString <> "" Then

					'get icon info from Object Repository if stored
					imageIndex = imgApplication.Images.IndexOfKey(drRow("Icon").ToString)
					If imageIndex = -1 Then
						Dim obj As New ZalleviaObjectRepository(m_oApplication.UserCredentials)
						Dim img As String
						img = obj.RetrieveObjectByName(drRow("Icon").ToString)
						If Len(img) > 0 Then
							imgApplication.Images.Add(drRow("Icon").ToString, Image.FromFile(img))
							imageIndex = imgApplication.Images.Count - 1
						Else
							imageIndex = 0
						End If
					End If
				End If
				Values(2) = imageIndex
				' A non-numeric ExitCode or a value of -1 sends the row to the available grid; any
				' other number puts it in the selected grid.
				If Not IsNumeric(drRow("ExitCode")) OrElse CType(drRow("ExitCode"), Integer) = -1 Then
					fxgAvailable.AddItem(Values)
					' The running count plus one gives the grid row index, because row 0 is the
					' header; the first data row added is row 1.
					fxgAvailable.SetCellImage(iAvailableCount + 1, 3, imgApplication.Images(imageIndex))
					iAvailableCount = iAvailableCount + 1
					fxgAvailable.Rows(iAvailableCount).Height = 34
				Else
					fxgSelected.AddItem(Values)
					fxgSelected.SetCellImage(iSelectionCount + 1, 3, imgApplication.Images(imageIndex))
					iSelectionCount = iSelectionCount + 1
					fxgSelected.Rows(iSelectionCount).Height = 34
				End If
			Next

			' Rows.Count includes the header, so a count above 1 means at least one application
			' row. Each button is enabled only when its source grid has something to move.
			If fxgSelected.Rows.Count > 1 Then
				fxgSelected.Sort(SortFlags.Ascending, fxgSelected.Cols(3).Index)
				btnRemoveApplication.Enabled = True
			Else
				btnRemoveApplication.Enabled = False
			End If

			If fxgAvailable.Rows.Count > 1 Then
				fxgAvailable.Sort(SortFlags.Ascending, fxgAvailable.Cols(3).Index)
				btnSelectApplication.Enabled = True
			Else
				btnSelectApplication.Enabled = False
			End If

		Catch ex As Exception
			'publish the error message
			ExceptionManager.Publish(ex)

		Finally
			' The table is disposed here whether loading succeeded or not, since the grids hold
			' copies of the values.
			If Not dtAvailableApplications Is Nothing Then
				dtAvailableApplications.Dispose()
			End If

			'change the mouse pointer back
			Cursor.Current = MyCursor
		End Try
	End Sub

	Private Sub ApplicationsForm_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing

		' Only an OK close is validated and captured; Cancel leaves m_aApplicationInfo as it was.
		If Me.DialogResult = Windows.Forms.DialogResult.OK Then
			' Rows.Count includes the header row, so 99 selected applications give a count of 100
			' and cancel the close. That same Rows.Count is the {0} shown in the message.
			If fxgSelected.Rows.Count > 99 Then
				Dim RArgs(0) As String
				RArgs(0) = CStr(fxgSelected.Rows.Count)
				ZalleviaMessageBox.CultureMsgBox("ApplicationsRoleGroupsMaxApplicationsNumber", "The maximum number of applications to be grouped in is one hundred.  You have currently selected {0} applications.  Please revise your selection to ninety nine applications or less.", m_oUserCredentials, MsgBoxStyle.Exclamation, Me.Text, "ApplicationsForm", RArgs)
				e.Cancel = True
			Else
				If fxgSelected.Rows.Count = 1 Then
					' An empty selection is reported as a single entry with ID -1, not as an empty
					' array.
					ReDim m_aApplicationInfo(0)
					m_aApplicationInfo(0).i64ApplicationID = -1
				Else
					' The array has one slot per data row: with 4 rows in total (header plus 3),
					' the upper bound is 2 and grid rows 1 to 3 map to slots 0 to 2.
					ReDim m_aApplicationInfo(fxgSelected.Rows.Count - 2)
					For iRow As Integer = 1 To fxgSelected.Rows.Count - 1

						m_aApplicationInfo(iRow - 1).i64ApplicationID = fxgSelected.Rows(iRow).Item(1)
						m_aApplicationInfo(iRow - 1).bInRibbon = fxgSelected.Rows(iRow).Item(4)
						m_aApplicationInfo(iRow - 1).bInAppTool = fxgSelected.Rows(iRow).Item(5)
					Next iRow
				End If
			End If
		End If
	End Sub

	''' <summary>
	''' Moves the highlighted available rows into the selected grid, then resets both buttons from
	''' the new row counts.
	''' </summary>
	Private Sub btnSelectApplication_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSelectApplication.Click
		MoveAllItems(fxgAvailable, fxgSelected, True)
		If fxgSelected.Rows.Count > 1 Then
			btnRemoveApplication.Enabled = True
		Else
			btnRemoveApplication.Enabled = False
		End If
		If fxgAvailable.Rows.Count > 1 Then
			btnSelectApplication.Enabled = True
		Else
			btnSelectApplication.Enabled = False
		End If
	End Sub

	''' <summary>
	''' Moves the highlighted selected rows back into the available grid.
	''' </summary>
	Private Sub btnRemoveApplication_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnRemoveApplication.Click
		MoveAllItems(fxgAvailable, fxgSelected, False)
		If fxgSelected.Rows.Count > 1 Then
			btnRemoveApplication.Enabled = True
		Else
			btnRemoveApplication.Enabled = False
		End If
		If fxgAvailable.Rows.Count > 1 Then
			btnSelectApplication.Enabled = True
		Else
			btnSelectApplication.Enabled = False
		End If
	End Sub

	''' <summary>
	''' Appends a copy of one row to the end of the receiving grid, then deletes the source row.
	''' Values are read before RemoveItem, because the With block refers to the row that is being
	''' removed.
	''' </summary>
	Private Sub MoveItem(ByRef SenderList As C1FlexGrid, ByRef ReceiverList As C1FlexGrid, ByVal Index As Integer)
		Dim Values(6) As Object
		Dim ImageIndex As Integer

		With SenderList.Rows(Index)
			Values(1) = .Item(1)
			Values(2) = .Item(2)
			Values(3) = .Item(3)
			Values(6) = .Item(6)
			'an empty checkbox cell is taken as checked
			Values(4) = CBool(IIf(.Item(4).ToString = "", True, .Item(4)))
			Values(5) = CBool(IIf(.Item(5).ToString = "", True, .Item(5)))

			ReceiverList.AddItem(Values)
			'Set the last added row to have a height of 34
			ReceiverList.Rows(ReceiverList.Rows.Count - 1).Height = 34
			' Column 2 holds the index into imgApplication, so the moved row gets the same icon
			' again in its name cell.
			ImageIndex = CType(.Item(2), Integer)
			ReceiverList.SetCellImage(ReceiverList.Rows.Count - 1, 3, imgApplication.Images(ImageIndex))

		End With

		If btnOK.Enabled = False Then
			btnOK.Enabled = True
		End If
		'Remove the row from the source list
		SenderList.RemoveItem(Index)
	End Sub
	''' <summary>
	''' The grids are always passed as available first and selected second; moveToSecond picks the
	''' direction. Both loops run from the bottom up so that removing a row does not shift rows not
	''' yet visited, and they stop at row 1 to skip the header.
	''' </summary>
	Private Sub MoveAllItems(ByRef FirstList As C1FlexGrid, ByRef SecondList As C1FlexGrid, ByVal moveToSecond As Boolean)
		Try
			If moveToSecond = True Then
				Dim Values(6) As Object
				For iRow As Integer = FirstList.Rows.Count - 1 To 1 Step -1
					If FirstList.Rows(iRow).Selected = True Then
						MoveItem(FirstList, SecondList, iRow)
					End If
				Next iRow
			Else
				For iRow As Integer = SecondList.Rows.Count - 1 To 1 Step -1
					If SecondList.Rows(iRow).Selected = True Then
						MoveItem(SecondList, FirstList, iRow)
					End If
				Next iRow
			End If

		Catch ex As Exception
			' publish the error message
			ExceptionManager.Publish(ex)

		End Try
	End Sub


	''' <summary>
	''' Any edit in the selected grid, such as toggling a checkbox, counts as a change and enables
	''' OK.
	''' </summary>
	Private Sub fxgAvailable_RowColChange(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles fxgSelected.AfterEdit
		If btnOK.Enabled = False Then
			btnOK.Enabled = True
		End If
	End Sub

	''' <summary>
	''' Double-clicking the selected grid sends its highlighted rows back to the available grid.
	''' </summary>
	Private Sub fxgSelected_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles fxgSelected.DoubleClick
		MoveAllItems(fxgAvailable, fxgSelected, False)
		If fxgSelected.Rows.Count > 1 Then
			btnRemoveApplication.Enabled = True
		Else
			btnRemoveApplication.Enabled = False
		End If
		If fxgAvailable.Rows.Count > 1 Then
			btnSelectApplication.Enabled = True
		Else
			btnSelectApplication.Enabled = False
		End If
	End Sub

	''' <summary>
	''' Reordering selected rows by dragging counts as a change, since the row order is the order of
	''' the returned array.
	''' </summary>
	Private Sub fxgSelected_DragRow(ByVal sender As Object, ByVal e As System.EventArgs) Handles fxgSelected.AfterDragRow
		If btnOK.Enabled = False Then
			btnOK.Enabled = True
		End If
	End Sub
	''' <summary>
	''' A sort also changes the row order of the returned array, so it enables OK.
	''' </summary>
	Private Sub fxgSelected_SortCol(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.SortColEventArgs) Handles fxgSelected.AfterSort
		If btnOK.Enabled = False Then
			btnOK.Enabled = True
		End If
	End Sub

	''' <summary>
	''' Anchors are cleared so that layout is set by hand here. Each grid gets half of the client
	''' width less 58 pixels for the gaps and button column; at a width of 658, each grid is 300
	''' wide.
	''' </summary>
	Protected Overrides Sub OnResize(ByVal e As EventArgs)

		'set the anchor to default to be turned off to prevent unwanted resizting while resizing the form 
		fxgAvailable.Anchor = AnchorStyles.None
		fxgSelected.Anchor = AnchorStyles.None

		' The grids are 30 pixels shorter than the client area, which leaves a strip free along
		' the bottom.
		fxgAvailable.SetBounds(2, 2, CInt((Me.ClientSize.Width - 58) / 2), Me.ClientSize.Height - 30)
		' Places the select button's bottom edge at the grid's vertical midpoint, with the remove
		' button 6 pixels below it.
		btnSelectApplication.Top = CInt(fxgAvailable.Height / 2) - btnSelectApplication.Height
		btnSelectApplication.Left = fxgAvailable.Right + 8

		btnRemoveApplication.Top = btnSelectApplication.Bottom + 6
		btnRemoveApplication.Left = btnSelectApplication.Left

		' The selected grid starts 9 pixels right of the button column and has the same width and
		' height as the available grid.
		fxgSelected.SetBounds(btnSelectApplication.Right + 9, 2, CInt((Me.ClientSize.Width - 58) / 2), Me.ClientSize.Height - 30)

	End Sub

	''' <summary>
	''' Maps the user's colour scheme to a grid visual style and a shared back colour for the form
	''' and its buttons. Unknown schemes use the Light values, and nothing changes if no credentials
	''' are set.
	''' </summary>
	Protected Sub ApplySkin()
		' inilize Application themes
		Try
			If Not m_oUserCredentials Is Nothing Then
				Dim clrBack As Color
				Dim clrFore As Color
				Select Case m_oUserCredentials.UI.ColorScheme
					Case ZalleviaColorScheme.Light     ' Light
						clrBack = Color.FromArgb(227, 239, 255)
						clrFore = Color.White
						fxgSelected.VisualStyle = VisualStyle.Office2007Blue
						fxgAvailable.VisualStyle = VisualStyle.Office2007Blue

					Case ZalleviaColorScheme.Dark     ' Dark
						clrBack = Color.Gainsboro
						clrFore = Color.White
						fxgSelected.VisualStyle = VisualStyle.Office2007Silver
						fxgAvailable.VisualStyle = VisualStyle.Office2007Silver

					Case ZalleviaColorScheme.High_Contrast     ' High Contrast
						clrBack = Color.Silver
						clrFore = Color.White
						fxgSelected.VisualStyle = VisualStyle.Office2007Black
						fxgAvailable.VisualStyle = VisualStyle.Office2007Black

					Case Else
						clrBack = Color.FromArgb(227, 239, 255)
						clrFore = Color.White
						fxgSelected.VisualStyle = VisualStyle.Office2007Blue
						fxgAvailable.VisualStyle = VisualStyle.Office2007Blue
				End Select

				Me.BackColor = clrBack
				Me.btnCancel.BackColor = clrBack
				Me.btnOK.BackColor = clrBack
				Me.btnRemoveApplication.BackColor = clrBack
				Me.btnSelectApplication.BackColor = clrBack
			End If
		Catch ex As Exception
			ExceptionManager.Publish(ex)
		End Try
	End Sub
	''' <summary>
	''' Double-clicking the available grid sends its highlighted rows to the selected grid, the same
	''' as the select button.
	''' </summary>
	Private Sub fxgAvailable_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles fxgAvailable.DoubleClick
		MoveAllItems(fxgAvailable, fxgSelected, True)
		If fxgSelected.Rows.Count > 1 Then
			btnRemoveApplication.Enabled = True
		Else
			btnRemoveApplication.Enabled = False
		End If
		If fxgAvailable.Rows.Count > 1 Then
			btnSelectApplication.Enabled = True
		Else
			btnSelectApplication.Enabled = False
		End If
	End Sub
End Class
