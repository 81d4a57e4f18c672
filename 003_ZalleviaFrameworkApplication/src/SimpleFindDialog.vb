' Provides a modal find dialog for one entity, built around a simple search control that produces
' a SQL statement and an entity list view that shows the matching rows. Config must run first,
' because it builds the application and data objects that every later step uses. ShowFindDialog
' then either shows the dialog or runs the search at once. The AfterExecuteSearch handler turns
' each finished search into a result, based on the mode: in Search mode the SQL is returned, and
' in SelectOnly mode the results grid is expanded and a record ID (and name, when available) is
' chosen. FormClosing makes the final checks on that result before the dialog closes.
Imports System.ComponentModel

Imports Zallevia.Framework.BusinessLogic
Imports Zallevia.Framework.Application.FindConstants

Public Class SimpleFindDialog

#Region " Component Constructor "

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

#End Region

#Region "Private variables"
    ''' <summary>
    ''' The finder, application, credentials and entity name are all set by Config, and the handlers
    ''' below rely on them.
    ''' </summary>
    Private mGenericFind As GenericFindBase
    Private mAptApp As ZalleviaApplication
    Private mUserCredentials As Zallevia.Framework.DataServices.UserCredentials
    Private mDataAction As Zallevia.Framework.DataServices.DataAction
    Private mEntityName As String
    Private mMode As FindMode
    Private mHiddenWhereClause As String = ""
    ''' <summary>
    ''' When True, a SelectOnly search with no data rows ends the dialog with DialogResult.Ignore
    ''' instead of leaving it open.
    ''' </summary>
    Private mDismissDialogOnNoResults As Boolean = False
    ''' <summary>
    ''' A value of zero or less means no record has been chosen, and FormClosing tests for exactly
    ''' that.
    ''' </summary>
    Private mSelectedID As Long
    Private mSelectedName As String
    Private mSQL As String
    ''' <summary>
    ''' The entity's name-field column, read in ShowFindDialog; when it is empty or missing from the
    ''' grid, SelectedName is not filled from the grid.
    ''' </summary>
    Private mNameFieldMergeCode As String
    Private mFindDT As DataTable
    Private mMRUDT As DataTable
    Private mNewFindDT As DataTable

    ''' <summary>
    ''' Bitmap.GetHicon creates an unmanaged icon handle that the caller must release, and this
    ''' declaration lets SetDialogIcon do that.
    ''' </summary>
    Private Declare Function DestroyIcon Lib "user32.dll" (ByVal hIcon As IntPtr) As Boolean
#End Region

#Region " Initialization "

    ''' <summary>
    ''' Must be called before ShowFindDialog. It stores the context, applies the colour scheme and
    ''' sizes the dialog down to the search strip only. It also sets the search control up, the
    ''' caption, the icon, and whether the Select button is shown.
    ''' </summary>
    Public Sub Config(ByVal GenericFind As GenericFindBase, _
        ByVal UserCredentials As Zallevia.Framework.DataServices.UserCredentials, _
        ByVal EntityName As String, _
        ByVal Mode As FindMode, _
        Optional ByVal HiddenWhereClause As String = "")

        mGenericFind = GenericFind
        mAptApp = New ZalleviaApplication(UserCredentials)
        mUserCredentials = UserCredentials
        mDataAction = New Zallevia.Framework.DataServices.DataAction(UserCredentials)
        ApplySkin()

        mEntityName = EntityName
        mMode = Mode
        mHiddenWhereClause = HiddenWhereClause

        ' set default height
        Me.Height = 75
        ' Setting the minimum and maximum sizes to the current size locks the dialog at 75 pixels
        ' high until a SelectOnly search expands it.
        Me.MinimumSize = New Size(Me.Width, Me.Height)
        Me.MaximumSize = New Size(Me.Width, Me.Height)

        Me.SizeGripStyle = Windows.Forms.SizeGripStyle.Hide
        Me.SplitContainer1.Panel2Collapsed = True

        Me.elvFind.TabStop = False

        simpleSearchCtl.Config(mGenericFind, mAptApp)
        simpleSearchCtl.EntityName = EntityName
        simpleSearchCtl.HiddenFilter = HiddenWhereClause
        ' The embedded control always runs in Search mode, so it only produces SQL; this dialog
        ' does the record selection itself from the grid.
        simpleSearchCtl.FindMode = FindMode.Search

        Me.SetEntityListViewCaption()

        Me.SetDialogIcon()

        If mMode = FindMode.SelectOnly Then
            Me.btnSelect.Visible = True
            ' In SelectOnly mode the search control stops 10 pixels left of the Select button;
            ' otherwise it stretches to 5 pixels short of the right edge.
            Me.simpleSearchCtl.Width = Me.btnSelect.Left - (Me.simpleSearchCtl.Left + 10)
        Else
            Me.btnSelect.Visible = False
            Me.simpleSearchCtl.Width = Me.Width - (Me.simpleSearchCtl.Left + 5)
        End If
    End Sub

    ''' <summary>
    ''' Any failure is swallowed, so the form keeps its existing icon if the icon name cannot be
    ''' resolved or the bitmap cannot be loaded.
    ''' </summary>
    Private Sub SetDialogIcon()
        Dim strIcon As String
        Try
            ' For an unknown entity (ID 0 or less) strIcon stays Nothing, and VB's Len(Nothing) is
            ' 0, so the repository lookup below is skipped.
            If mAptApp.GetEntityID(mEntityName) > 0 Then
                strIcon = mAptApp.Entity(mEntityName).EntityMetaData.Icon
                ' fall back to the entity attribute when the entity has no usable icon
                If Len(strIcon) = 0 Or String.Compare(strIcon, StringShifter.ShiftChars("ᒭᓎᓏᓊᓞᓕᓝ"), True) = 0 Then
                    Try
                        ' Errors while reading the fallback attribute are ignored, which leaves
                        ' strIcon as it was.
                        strIcon = mAptApp.GetEntityAttribute(StringShifter.ShiftChars("ᒪᓙᓙᓕᓒᓌᓊᓝᓒᓘᓗᓜ"), StringShifter.ShiftChars("ᒭᓎᓏᓊᓞᓕᓝᒹᓛᓘᓍᓞᓌᓝᒲᓌᓘᓗ"))
                    Catch ex As Exception
                    End Try
                End If
            End If
            ' Only a non-empty name that differs, ignoring case, from the StringShifter constant
            ' is looked up in the object repository.
            If String.Compare(strIcon, StringShifter.ShiftChars("ᒭᓎᓏᓊᓞᓕᓝ"), True) <> 0 And Len(strIcon) > 0 Then
                Dim ore As Zallevia.Framework.ObjectRepository.ZalleviaObjectRepository
                Dim strDefaultIcon As String
                ore = New Zallevia.Framework.ObjectRepository.ZalleviaObjectRepository(mUserCredentials)
                ' The repository result is converted to a string and passed to the Bitmap
                ' constructor, which treats it as a file path.
                strDefaultIcon = ore.RetrieveObjectByName(strIcon).ToString()
                If Len(strDefaultIcon) > 0 Then
                    Using bmp As New Bitmap(strDefaultIcon)
                        Dim hIcon As IntPtr = bmp.GetHicon()
                        Try
                            Using ico As Icon = Icon.FromHandle(hIcon)
                                ' Icon.FromHandle does not take ownership of the handle, so the
                                ' icon is cloned first and the raw handle is freed in the Finally
                                ' block.
                                Me.Icon = CType(ico.Clone(), Icon)
                            End Using
                        Finally
                            DestroyIcon(hIcon)
                        End Try
                    End Using
                End If
            End If

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Sets the form background to match the user's colour scheme; unknown schemes get the same
    ''' light blue as Blue. It does nothing without credentials, and any error leaves the default
    ''' colours in place.
    ''' </summary>
    Protected Overridable Sub ApplySkin()

        Try

            If mUserCredentials IsNot Nothing Then
                With mUserCredentials.UI
                    Dim elemColorBackgroundColor As Color, currentElemContentBackgroundcolor As Color
                    Select Case .ColorScheme
                        Case Framework.DataServices.ZalleviaColorScheme.Blue
                            elemColorBackgroundColor = System.Drawing.Color.FromArgb(227, 239, 255)
                            currentElemContentBackgroundcolor = Drawing.Color.White
                        Case Framework.DataServices.ZalleviaColorScheme.Silver
                            elemColorBackgroundColor = System.Drawing.Color.Gainsboro
                            currentElemContentBackgroundcolor = Drawing.Color.White
                        Case Framework.DataServices.ZalleviaColorScheme.Olive
                            elemColorBackgroundColor = System.Drawing.Color.Silver
                            currentElemContentBackgroundcolor = Drawing.Color.White
                        Case Else
                            elemColorBackgroundColor = System.Drawing.Color.FromArgb(227, 239, 255)
                            currentElemContentBackgroundcolor = Drawing.Color.White
                    End Select
                    Me.BackColor = elemColorBackgroundColor
                    ' The Select button keeps the standard control colour whatever the scheme is.
                    Me.btnSelect.BackColor = Drawing.SystemColors.Control
                End With
            End If

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Builds a caption such as "Customer - Find " from the entity's culture display name and a
    ''' localized suffix, and localizes the Select button text.
    ''' </summary>
    Private Sub SetEntityListViewCaption()
        Dim strEntity As String
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FindDialog))

        strEntity = mAptApp.Entity(mEntityName).DisplayNameWCulture

        Me.Text = strEntity & " - " & CultureUtility.GetCultureLocal("MSG_FIND_WINDOW_CAPTION", "Find ", mUserCredentials)

        Me.btnSelect.Text = CultureUtility.GetCultureLocal("BTN_SELECT", "Select", mUserCredentials)
    End Sub

    Private Sub EnableSelectButton(ByVal bEnable As Boolean)
        ' Select stays disabled until a search returns more than one record, which enables it.
        Me.btnSelect.Enabled = bEnable
        If bEnable = False Then
        End If
        ' Whatever bEnable is, this replaces the caption with the localized results prefix
        ' followed by the entity name, so after ShowFindDialog the title no longer has the form
        ' set in SetEntityListViewCaption.
        Me.Text = CultureUtility.GetCultureLocal("MSG_FIND_RESULT_WINDOW_CAPTION", "Find for Results - ", mUserCredentials) & mAptApp.Entity(mEntityName).DisplayNameWCulture
    End Sub

#End Region

    ''' <summary>
    ''' With no immediate search, the result of ShowDialog is returned. Otherwise the search runs
    ''' before the form is shown, and the handler decides the outcome. In SelectOnly mode, OK
    ''' (exactly one match) or Ignore (no matches with dismissal on) is returned without ever
    ''' showing the dialog; in other cases the dialog opens with the results. In Search mode only
    ''' the SQL matters, and an empty SQL gives Cancel.
    ''' </summary>
    Public Function ShowFindDialog(ByVal ParentForm As Form, ByVal ExecuteSearchImmediately As Boolean, ByVal DismissDialogOnNoResults As Boolean) As DialogResult
        EnableSelectButton(False)

        mNameFieldMergeCode = mAptApp.Entity(mEntityName).NameField
        mDismissDialogOnNoResults = DismissDialogOnNoResults
        If ExecuteSearchImmediately = False Then
            Return Me.ShowDialog(ParentForm)
        Else
            ' ExecuteSearch raises AfterExecuteSearch, which sets mSQL and DialogResult before the
            ' checks below read them.
            simpleSearchCtl.ExecuteSearch()
            ' if we get here, then the search is complete, so take action based on the find mode
            If mMode = FindMode.SelectOnly Then
                If Me.DialogResult = DialogResult.OK OrElse Me.DialogResult = DialogResult.Ignore Then
                    Return Me.DialogResult
                End If
                Return Me.ShowDialog(ParentForm)
            ElseIf mMode = FindMode.Search Then
                ' Search only mode - return OK, or Cancel when there is no SQL
                If Me.SQL Is Nothing OrElse Me.SQL.Length = 0 Then
                    Return DialogResult.Cancel
                End If
                Return DialogResult.OK
            End If
        End If
    End Function

    Public ReadOnly Property SQL() As String
        Get
            Return mSQL
        End Get
    End Property

    Public ReadOnly Property SelectedID() As Long
        Get
            Return mSelectedID
        End Get
    End Property

    Public ReadOnly Property SelectedName() As String
        Get
            Return mSelectedName
        End Get
    End Property


#Region " Event Handlers "
    ''' <summary>
    ''' Runs after every search in the control and ignores searches that produced no SQL. In
    ''' SelectOnly mode the first search unlocks and enlarges the form to at least 300 pixels high.
    ''' The result count then decides the outcome: no data rows, exactly one row (selected
    ''' automatically), or several (the user must choose).
    ''' </summary>
    Private Sub SearchDialog_AfterExecuteSearch(ByVal sender As Object, ByVal e As System.EventArgs) Handles simpleSearchCtl.AfterExecuteSearch
        If simpleSearchCtl.SQL.Length > 0 Then
            mSQL = simpleSearchCtl.SQL
            If mMode = FindMode.Search Then
                ' Search only mode - just return OK
                Me.DialogResult = Windows.Forms.DialogResult.OK
            ElseIf mMode = FindMode.SelectOnly Then
                ' Show the listview
                Me.ConfigureEntityListView()
                If Me.SplitContainer1.Panel2Collapsed = True Then
                    Me.SplitContainer1.Panel2Collapsed = False
                    Me.SplitContainer1.Panel2.Refresh()
                    Me.elvFind.TabStop = True
                    ' A size of (0, 0) removes the maximum limit, so the user can now resize the
                    ' expanded dialog.
                    Me.MaximumSize = New Size(0, 0)
                    Me.SizeGripStyle = Windows.Forms.SizeGripStyle.Auto
                    If Me.Height < 300 Then
                        Me.Height = 300
                    End If
                End If

                elvFind.ExecuteViewSQL(simpleSearchCtl.SQL, True)
                ' Find Mode: If the initial search returns only one record, or no records, we do not bother pulling up the dialog
                If elvFind.Rows <= 1 Then
                    btnSelect.Enabled = False
                    ' Inside this branch the mode is SelectOnly, so the message shows only when
                    ' the caller did not ask to dismiss on no results.
                    If Not mDismissDialogOnNoResults OrElse mMode = FindMode.Search Then
                        ' no find results in simple search
                        ZalleviaMessageBox.CultureMsgBox("MSG_FIND_NO_RECORDS_FOR_SQL",
                                                       GetNoRecordsFoundMessage,
                                                       mUserCredentials,
                                                       MsgBoxStyle.Information,
                                                       GetZalleviaFindCaption(),
                                                       "MSG_FIND_NO_RECORDS_FOR_SQL",
                                                       Nothing)
                    End If

                    If mDismissDialogOnNoResults Then
                        Me.DialogResult = Windows.Forms.DialogResult.Ignore
                    End If

                ElseIf elvFind.Rows = 2 Then
                    ' If the single row's ID is not numeric, DialogResult is left unchanged and
                    ' the dialog stays open.
                    If IsNumeric(elvFind.GetData(1, "ID")) Then
                        mSelectedID = elvFind.GetData(1, "ID")
                        If mNameFieldMergeCode <> "" Then
                            If elvFind.Columns.Contains(mNameFieldMergeCode) Then mSelectedName = elvFind.GetData(1, mNameFieldMergeCode).ToString
                        End If
                        Me.DialogResult = Windows.Forms.DialogResult.OK
                    End If
                Else
                    ' Several matches: enable Select and put the cursor on the first data row so
                    ' that Return or a double-click can pick it.
                    Me.btnSelect.Enabled = True

                    elvFind.Row = 1
                    elvFind.Focus()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Called before each grid query in SelectOnly mode; it binds the grid to the entity and user
    ''' and shows results in pages of 250 rows.
    ''' </summary>
    Protected Overridable Sub ConfigureEntityListView()
        elvFind.UserCredentials = mUserCredentials
        elvFind.EntityName = mEntityName
        elvFind.EnablePaging = True
        elvFind.PageSize = 250
    End Sub

    ''' <summary>
    ''' The grid's default double-click action is always cancelled. A positive numeric ID is taken
    ''' as the selection and closes the dialog with OK; any other row leaves the dialog open.
    ''' </summary>
    Private Sub elvFind_BeforeDoubleClickEx(ByVal sender As Object, ByVal e As Zallevia.Framework.WindowsControls.ELVCancelEventArgs) Handles elvFind.BeforeDoubleClickEx
        If IsNumeric(e.RowInfo("ID")) Then
            Dim lID As Long = CType(e.RowInfo("ID"), Long)

            If lID > 0 Then
                mSelectedID = lID
                If mNameFieldMergeCode <> "" Then
                    If e.RowInfo.IndexOfColumn(mNameFieldMergeCode) >= 0 Then mSelectedName = e.RowInfo(mNameFieldMergeCode).ToString()
                End If
                Me.DialogResult = Windows.Forms.DialogResult.OK
            End If
        End If
        e.Cancel = True
    End Sub

    ''' <summary>
    ''' Checks only closes that carry OK. In Search mode it takes the control's SQL if none was
    ''' stored, and turns the result into Cancel if there is still no SQL. In SelectOnly mode, for
    ''' user or unspecified closes, it falls back to the control's selection and blocks the close
    ''' with a message if no positive ID exists.
    ''' </summary>
    Private Sub SearchDialog_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        If Me.DialogResult = Windows.Forms.DialogResult.OK Then
            If mMode = FindMode.Search Then
                ' Search mode - return the SQL statement
                If Me.SQL Is Nothing AndAlso simpleSearchCtl.SQL IsNot Nothing Then
                    mSQL = simpleSearchCtl.SQL
                End If
                If Me.SQL Is Nothing OrElse Me.SQL.Length = 0 Then
                    Me.DialogResult = Windows.Forms.DialogResult.Cancel
                End If
            ElseIf mMode = FindMode.SelectOnly Then
                If e.CloseReason = Windows.Forms.CloseReason.None OrElse _
                    e.CloseReason = Windows.Forms.CloseReason.UserClosing Then
                    If Me.SelectedID <= 0 AndAlso simpleSearchCtl.SelectedID > 0 Then
                        Me.mSelectedID = simpleSearchCtl.SelectedID
                    End If
                    If Me.SelectedName Is Nothing OrElse Me.SelectedName.Length = 0 Then
                        Me.mSelectedName = simpleSearchCtl.SelectedName
                    End If
                    If Me.SelectedID <= 0 Then
                        ' no selection made, so stop the closing
                        e.Cancel = True

                        ' localized message that can be customized
                        ZalleviaMessageBox.CultureMsgBox("MSG_FIND_NO_SELECTION_NONE_MADE",
                                                       "Please search for a record, or click Cancel.",
                                                       mUserCredentials,
                                                       Me,
                                                       MsgBoxStyle.Information,
                                                       Me.Text,
                                                       "MSG_FIND_NO_SELECTION_NONE_MADE",
                                                       Nothing)
                    End If
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Stores the ID and name of the current grid row as the selection, ignoring rows with an ID of
    ''' zero or less. This handler does not set DialogResult, so closing and its checks are left to
    ''' FormClosing.
    ''' </summary>
    Private Sub FindDialog_SelectClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSelect.Click
        If elvFind.Row >= 1 Then
            Dim lID As Long = elvFind.GetData(elvFind.Row, "ID")
            If lID > 0 Then
                mSelectedID = lID
                If mNameFieldMergeCode <> "" Then
                    If elvFind.Columns.Contains(mNameFieldMergeCode) Then mSelectedName = elvFind.GetData(elvFind.Row, mNameFieldMergeCode).ToString()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Escape cancels the dialog. Return triggers Select only when the button can be used and the
    ''' search box does not have focus, so Return typed in the box still goes to the search control.
    ''' Tab in a changed search box runs a search, unless one is already running.
    ''' </summary>
    Private Sub SimpleFindDialog_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Escape Then
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
        ElseIf e.KeyCode = Keys.Return Then
            If Me.btnSelect.Enabled AndAlso Me.btnSelect.Visible AndAlso simpleSearchCtl.Controls("txtSearch").Focused = False Then
                e.Handled = True
                Me.btnSelect.PerformClick()
            End If
        ElseIf e.KeyCode = Keys.Tab Then
            ' execute search if tab pressed in search text box
            If simpleSearchCtl.Controls("txtSearch").Focused = True Then
                If simpleSearchCtl.SearchTextIsDirty = True Then
                    If simpleSearchCtl.SearchInProgress = False Then
                        e.Handled = True
                        simpleSearchCtl.ExecuteSearch()
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' To show the find results
    ''' </summary>
    Private Sub SimpleFindDialog_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        ' After an immediate SelectOnly search that found several rows, the dialog opens with the
        ' first data row focused.
        If elvFind.Rows > 1 AndAlso elvFind.Visible = True Then
            ' set the focus to the first row
            elvFind.TabStop = True
            elvFind.Row = 1
            elvFind.Focus()
        End If
    End Sub

#End Region

End Class
