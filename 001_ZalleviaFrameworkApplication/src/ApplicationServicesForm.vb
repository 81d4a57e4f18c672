' Lets a user choose which licensed services belong to an application, using two grids: available
' services in one and chosen services, each with a ribbon flag, in the other. Config must be
' called first. It reads credentials, localizes and skins the form, and runs FillGrids, which
' loads services from a stored procedure, keeps only licensed ones and splits them by a marker
' column. Buttons and double-clicks move selected rows between the grids through MoveSelectedRows
' and MoveRow. Any move, and edits, drags or sorts in the chosen grid, enable OK. On an OK close
' the chosen rows are copied into an array that the caller reads through UserEntitys.
Imports System.ComponentModel
Imports Zallevia.Framework.ExceptionManagement
Imports Zallevia.Framework.BusinessLogic.GenericEntity
Imports Zallevia.Framework.Licensing
Imports Zallevia.Framework.DataServices
Imports Microsoft.VisualBasic.CallType
Imports Zallevia.Framework.ObjectRepository
Imports Zallevia.Framework.BusinessLogic

Public Class ApplicationServicesForm
    Inherits System.Windows.Forms.Form

    Private ap As ValroVan
    ''' <summary>
    ''' Credentials read for localization, data access lookups, skinning and message boxes.
    ''' </summary>
    Private moUserInfo As UserCredentials
    ''' <summary>
    ''' Data access object created in Config; FillGrids runs its query through it.
    ''' </summary>
    Private moDAO As DataAction

    ''' <summary>
    ''' One chosen service as returned to the caller: its ID and its ribbon flag, read from grid
    ''' columns 1 and 4 when the form closes with OK.
    ''' </summary>
    Public Structure oApplicationUserInfo
        Dim i64ServiceID As Long
        Dim bInRibbon As Boolean
    End Structure

    Private mstrDatabaseName As String
    Private mlngApplicationID As Long
    ''' <summary>
    ''' Filled only by the Closing handler on an OK result and Nothing until then; when nothing is
    ''' chosen it holds a single element with service ID -1.
    ''' </summary>
    Private mApplicationUserInfo() As oApplicationUserInfo
    Private mintSortCol As Integer = 0

    Public Sub New()

        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call


    End Sub

    Dim mSortOrder As SortOrder = SortOrder.Descending

    ''' <summary>
    ''' Header row 0 gets localized captions in columns 3, 4 and 5 (service name, ribbon flag,
    ''' category), which matches the cell layout that FillGrids and MoveRow write. It reads
    ''' moUserInfo, so Config calls it only after credentials are taken.
    ''' </summary>
    Private Sub LocalizeForm()
        btnOK.Text = CultureUtility.GetCultureLocal(BusinessLogic.cKey_ApplicationServicesFormButtons, _
                                                         BusinessLogic.cKey_ApplicationServicesFormOKButton, _
                                                         moUserInfo)
        btnCancel.Text = CultureUtility.GetCultureLocal(BusinessLogic.cKey_ApplicationServicesFormButtons, _
                                                         BusinessLogic.cKey_ApplicationServicesFormCancelButton, _
                                                         moUserInfo)

        fxgSelected.Rows(0)(3) = CultureUtility.GetCultureLocal(BusinessLogic.cKey_ApplicationServicesForm, _
                                                                BusinessLogic.cKey_ApplicationServicesFormServiceColumn, _
                                                                moUserInfo)

        fxgSelected.Rows(0)(5) = CultureUtility.GetCultureLocal(BusinessLogic.cKey_ApplicationServicesForm, _
                                                                 BusinessLogic.cKey_ApplicationServicesFormCategoryColumn, _
                                                                 moUserInfo)

        fxgSelected.Rows(0)(4) = CultureUtility.GetCultureLocal(BusinessLogic.cKey_ApplicationServicesForm, _
                                                                 BusinessLogic.cKey_ApplicationServicesFormRibbonColumn, _
                                                                 moUserInfo)

        fxgAvailable.Rows(0)(3) = CultureUtility.GetCultureLocal(BusinessLogic.cKey_ApplicationServicesForm, _
                                                                 BusinessLogic.cKey_ApplicationServicesFormServiceColumn, _
                                                                 moUserInfo)

        fxgAvailable.Rows(0)(5) = CultureUtility.GetCultureLocal(BusinessLogic.cKey_ApplicationServicesForm, _
                                                                 BusinessLogic.cKey_ApplicationServicesFormCategoryColumn, _
                                                                 moUserInfo)

        fxgAvailable.Rows(0)(4) = CultureUtility.GetCultureLocal(BusinessLogic.cKey_ApplicationServicesForm, _
                                                                 BusinessLogic.cKey_ApplicationServicesFormRibbonColumn, _
                                                                 moUserInfo)

        Me.Text = CultureUtility.GetCultureLocal(BusinessLogic.cKey_ApplicationServicesForm, _
                                                 BusinessLogic.cKey_ApplicationServicesFormApplicationServicesFormText, _
                                                 moUserInfo)

    End Sub

    ''' <summary>
    ''' Order matters. Credentials come first because LocalizeForm and ApplySkin read them, and the
    ''' data object and database name must exist before FillGrids builds its query. OK starts
    ''' disabled and is enabled only once the user changes something.
    ''' </summary>
    Public Sub Config(ByVal Application As ValroVan, ByVal ApplicationID As Long)

        ap = Application
        If Not IsNothing(ap) Then
            moUserInfo = ap.UserCredentials
        End If
        ap.LoadBrandIcon(Me, "")

        LocalizeForm()

        moDAO = New DataAction(Application.UserCredentials)
        mlngApplicationID = ApplicationID
        mstrDatabaseName = ap.GetEntityBaseDatabase(BusinessLogic.Application)
        btnOK.Enabled = False
        ApplySkin()
        FillGrids()
    End Sub

    Public ReadOnly Property ApplicationID() As Long
        Get
            Return mlngApplicationID
        End Get
    End Property

    ''' <summary>
    ''' Read after the dialog closes with OK; element order follows the chosen grid's row order at
    ''' close time, which dragging and sorting can change.
    ''' </summary>
    Public ReadOnly Property UserEntitys() As oApplicationUserInfo()
        Get
            Return mApplicationUserInfo
        End Get
    End Property

    ''' <summary>
    ''' Rebuilds both grids from the stored procedure result. A row is kept only if the licensing
    ''' manager reports it licensed and its ID is not already in either grid, so a repeated ID in
    ''' the result appears once. Rows whose column 9 is non-numeric or -1 go to the available grid;
    ''' the rest go to the chosen grid.
    ''' </summary>
    Private Sub FillGrids()

        Dim dtServicesOfApplication As DataTable = Nothing
        Dim nCurSelIndex As Integer = 0

        Dim nIconIndex As Integer = 0
        Dim strImageFile As String
        Dim strSQL As String
        Dim strName As String = ""
        'licensing part
        Dim m_licensing5Mgr As Object
        
        Dim previousSelectionCursor As Cursor = Cursor.Current

        Try
            ' Declared as Object, so IsLicensed is bound at run time.
            m_licensing5Mgr = InstanceCreator.CreateInstance(LICENSING_ASSEMBLY, LICENSING_MANAGER_CLASS, moUserInfo)
            fxgSelected.AutoResize = True
            fxgSelected.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.ListBox
            'Rows.Count = 1 works not proper
            fxgSelected.Rows.RemoveRange(1, fxgSelected.Rows.Count - 1)

            fxgAvailable.AutoResize = True
            fxgAvailable.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.ListBox
            'Rows.Count = 1 works not proper
            fxgAvailable.Rows.RemoveRange(1, fxgSelected.Rows.Count - 1)


            ' Display wait cursor while collecting child records
            Cursor.Current = Cursors.WaitCursor

            ' Get a list of services for the application
            strSQL = mstrDatabaseName & "..spAppsCheckBoxListServices '" & Me.ap.UserCredentials.ZalleviaUserID.ToString & "','" & _
            mlngApplicationID.ToString & "'"

            ' The procedure receives the user ID and the application ID as quoted strings,
            ' prefixed by the database name found in Config; the cache is bypassed so rows are
            ' read fresh.
            dtServicesOfApplication = moDAO.GetDataTable(strSQL, IZalleviaDataAction.DSLCacheSetting.BypassCache)
            Dim nSelectedID As Integer = 0
            Dim nCurAvailIndex As Integer = 0
            Dim strServiceName As String = ""

            Dim bFound As Boolean
            Dim drServicesOfApplication As DataRow

            ' Result columns used: 0 ID, 1 name for the license key, 2 icon key, 3 category, 7
            ' fallback display name, 9 placement marker, 10 culture lookup ID, 11 ribbon flag.
            For Each drServicesOfApplication In dtServicesOfApplication.Rows
                nSelectedID = CInt(drServicesOfApplication(0))
                strName = drServicesOfApplication(1).ToString

                ' The license key joins the ID, the column 1 name and a fixed suffix with tildes;
                ' for ID 12 named X it is "12~X~26".
                If (m_licensing5Mgr.IsLicensed(nSelectedID.ToString & "~" & strName & "~26", Nothing)) Then

                    ' Find the service from both lists.
                    Dim Row As C1.Win.C1FlexGrid.Row
                    bFound = False

                    ' IsNumeric skips the header row, whose column 1 holds no number.
                    For Each Row In fxgAvailable.Rows
                        If IsNumeric(Row(1)) Then
                            If CLng(Row(1)) = CLng(drServicesOfApplication(0)) Then
                                bFound = True
                                Exit For
                            End If
                        End If
                    Next

                    If bFound = False Then

                        For Each Row In fxgSelected.Rows
                            If IsNumeric(Row(1)) Then
                                If CLng(Row(1)) = CLng(drServicesOfApplication(0)) Then
                                    bFound = True
                                    Exit For
                                End If
                            End If
                        Next

                    End If


                    If bFound = False Then
                        ' A positive column 10 triggers a culture-specific name lookup. If that
                        ' lookup throws, or column 10 is zero or less, the column 7 name is used
                        ' as is.
                        If CLng(drServicesOfApplication(10)) > 0 Then
                            Try
                                strServiceName = CultureUtility.GetDisplayNameWithCulture(CLng(drServicesOfApplication(10)), ap.UserCredentials.CultureID, drServicesOfApplication(7).ToString, ap.UserCredentials)
                            Catch ex As Exception
                                strServiceName = drServicesOfApplication(7).ToString
                            End Try
                        Else
                            strServiceName = drServicesOfApplication(7).ToString
                        End If

                        ' Grid cell layout: 1 service ID, 2 icon index into imgApplication, 3
                        ' display name with the icon drawn, 4 ribbon flag, 5 category; column 0
                        ' and index 6 stay empty.
                        Dim obj() As Object = New Object(6) {}
                        obj(1) = CLng(drServicesOfApplication(0))
                        obj(3) = strServiceName
                        obj(4) = CBool(drServicesOfApplication(11))
                        obj(5) = drServicesOfApplication(3).ToString

                        ' Get the service's icon index
                        nIconIndex = 0

                        ' Use the first icon if it doesn't have one
                        ' The first icon is the default which signifies no bitmap for that object

                        If drServicesOfApplication(2).ToString <> "" Then
                            ' IndexOfKey returns -1 when no image has this key yet. The file is
                            ' then fetched by name from the object repository, loaded and added
                            ' under the key, so later services with the same key reuse it. With 5
                            ' images already loaded, the new one gets index 5. An empty path, or a
                            ' blank key, leaves index 0, the default icon.
                            nIconIndex = imgApplication.Images.IndexOfKey(drServicesOfApplication(2).ToString)
                            If nIconIndex = -1 Then
                                Dim objRepository As New ZalleviaObjectRepository(ap.UserCredentials)
                                strImageFile = objRepository.RetrieveObjectByName(drServicesOfApplication(2).ToString)
                                If Len(strImageFile) > 0 Then
                                    imgApplication.Images.Add(drServicesOfApplication(2).ToString, Image.FromFile(strImageFile))
                                    nIconIndex = imgApplication.Images.Count - 1
                                Else
                                    nIconIndex = 0
                                End If
                            End If
                        End If
                        ' Stored in the row so that MoveRow can draw the same icon in the other
                        ' grid.
                        obj(2) = nIconIndex

                        ' Fill the available grid with available services
                        If IsNumeric(drServicesOfApplication(9)) = False OrElse CInt(drServicesOfApplication(9)) = -1 Then

                            fxgAvailable.AddItem(obj)
                            ' The counter tracks data rows only. After the first AddItem the new
                            ' row is 1, because row 0 is the header, so the image goes to counter
                            ' + 1 before the counter is increased. A height of 34 leaves room for
                            ' the icon.
                            fxgAvailable.SetCellImage(nCurAvailIndex + 1, 3, imgApplication.Images(nIconIndex))
                            nCurAvailIndex = nCurAvailIndex + 1
                            fxgAvailable.Rows(nCurAvailIndex).Height = 34
                        Else

                            fxgSelected.AddItem(obj)
                            fxgSelected.SetCellImage(nCurSelIndex + 1, 3, imgApplication.Images(nIconIndex))
                            nCurSelIndex = nCurSelIndex + 1
                            fxgSelected.Rows(nCurSelIndex).Height = 34

                        End If
                    End If
                End If
            Next

            ' Both grids are sorted by name, and each move button is enabled only when its source
            ' grid has a data row below the header.
            If fxgSelected.Rows.Count > 1 Then
                fxgSelected.Sort(C1.Win.C1FlexGrid.SortFlags.Ascending, fxgSelected.Cols(3).Index)
                btnRemoveService.Enabled = True
            Else
                btnRemoveService.Enabled = False
            End If

            If fxgAvailable.Rows.Count > 1 Then
                fxgAvailable.Sort(C1.Win.C1FlexGrid.SortFlags.Ascending, fxgAvailable.Cols(3).Index)
                btnSelectService.Enabled = True
            Else
                btnSelectService.Enabled = False
            End If
        Catch ex As Exception
            ' Errors are published rather than thrown, so the form still opens with whatever rows
            ' were added before the failure.
            ExceptionManager.Publish(ex)
        Finally
            ' Runs on both paths, so the table is disposed and the earlier cursor restored even
            ' after an error.
            If dtServicesOfApplication IsNot Nothing Then
                dtServicesOfApplication.Dispose()
            End If

            'Return the cursor type to the no wait cursor
            Cursor.Current = previousSelectionCursor
        End Try

    End Sub

   
    ''' <summary>
    ''' Acts only on an OK close. More than 99 rows, header included, means 99 or more chosen
    ''' services; a localized warning then shows the row count and the close is cancelled, keeping
    ''' the dialog open.
    ''' </summary>
    Private Sub ApplicationServicesForm_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing

        If DialogResult = System.Windows.Forms.DialogResult.OK Then

            If fxgSelected.Rows.Count > 99 Then
                Dim Args(0) As String
                Args(0) = CStr(fxgSelected.Rows.Count)
                ZalleviaMessageBox.CultureMsgBox(BusinessLogic.cKey_ApplicationServicesFormLimitTitle, _
                                               BusinessLogic.cKey_ApplicationServicesFormLimitText1, _
                                               moUserInfo, MsgBoxStyle.Exclamation, Me.Text, _
                                               BusinessLogic.cKey_ApplicationServicesFormLimitText2, Args)
                e.Cancel = True
                Exit Sub
            ElseIf fxgSelected.Rows.Count = 1 Then

                ' Only the header is left, so a single entry with ID -1 marks an empty selection.
                ReDim mApplicationUserInfo(0)

                mApplicationUserInfo(0).i64ServiceID = -1
            Else
                ' Row 0 is the header, so N rows give N-1 services and an upper bound of N-2. For
                ' example, 4 rows give indices 0 to 2, filled from rows 1 to 3.
                ReDim mApplicationUserInfo(fxgSelected.Rows.Count - 2)

                ' Fill array with services in selected list
                Dim i64UserID As Integer

                For i64UserID = 1 To (fxgSelected.Rows.Count - 1)
                    mApplicationUserInfo(i64UserID - 1).i64ServiceID = CLng(fxgSelected.Rows(i64UserID)(1))
                    mApplicationUserInfo(i64UserID - 1).bInRibbon = CBool(fxgSelected.Rows(i64UserID)(4))
                Next
            End If
        End If



    End Sub

    Private Sub btnSelectService_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSelectService.Click
        ' After every move, each button's state is recomputed from whether its source grid still
        ' has data rows; the same block follows every move handler.
        MoveSelectedRows(Me.fxgAvailable, Me.fxgSelected, True)
        If fxgSelected.Rows.Count > 1 Then
            btnRemoveService.Enabled = True
        Else
            btnRemoveService.Enabled = False
        End If
        If fxgAvailable.Rows.Count > 1 Then
            btnSelectService.Enabled = True
        Else
            btnSelectService.Enabled = False
        End If
    End Sub


    Private Sub btnRemoveService_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRemoveService.Click
        ' Passing False makes MoveSelectedRows move rows from the second grid (chosen) back to the
        ' first (available), so both directions use the same argument order.
        MoveSelectedRows(Me.fxgAvailable, Me.fxgSelected, False)
        If fxgSelected.Rows.Count > 1 Then
            btnRemoveService.Enabled = True
        Else
            btnRemoveService.Enabled = False
        End If
        If fxgAvailable.Rows.Count > 1 Then
            btnSelectService.Enabled = True
        Else
            btnSelectService.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Copies cells 1 to 5 of one row into a new last row of the target grid, redraws its icon from
    ''' the stored index, enables OK and then deletes the source row. The ribbon flag becomes True
    ''' when the source cell is empty.
    ''' </summary>
    Private Sub MoveRow(ByRef fxgFrom As C1.Win.C1FlexGrid.C1FlexGrid, ByRef fxgTo As C1.Win.C1FlexGrid.C1FlexGrid, ByVal row As Integer)

        Dim nIconIndex As Integer

        Dim objGrid() As Object = New Object() {Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing}

        With fxgFrom.Rows(row)

            objGrid(1) = .Item(1)
            objGrid(2) = .Item(2)
            objGrid(3) = .Item(3)
            objGrid(5) = .Item(5)
            ' assign service to true by default
            objGrid(4) = CBool(IIf(.Item(4).ToString = "", True, .Item(4)))


            fxgTo.AddItem(objGrid)
            fxgTo.Rows(fxgTo.Rows.Count - 1).Height = 34
            ' Read inside the With block, while the source row still exists.
            nIconIndex = CInt(.Item(2))
        End With

        ' The row just added is the last one, at index Rows.Count - 1.
        fxgTo.SetCellImage(fxgTo.Rows.Count - 1, 3, imgApplication.Images(nIconIndex))

        If btnOK.Enabled = False Then
            btnOK.Enabled = True
        End If

        ' Removal comes last because the steps above still read the source row.
        fxgFrom.RemoveItem(row)
    End Sub

    ''' <summary>
    ''' Walks the source grid from the bottom up because MoveRow deletes rows; walking downward
    ''' would shift later rows into indices already passed and skip them. Row 0 is the header and is
    ''' never moved. On an error the exception is published and rows already moved stay where they
    ''' are.
    ''' </summary>
    Private Sub MoveSelectedRows(ByVal fxgFrom As C1.Win.C1FlexGrid.C1FlexGrid, ByVal fxgTo As C1.Win.C1FlexGrid.C1FlexGrid, ByVal bFromLeftList As Boolean)

        Try

            Dim colSelectedRows As New Collection

            If bFromLeftList = True Then
                Dim objGrid() As Object = New Object() {Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing}
                ' Moving rows to the right
                Dim nRow As Integer

                For nRow = fxgFrom.Rows.Count - 1 To 1 Step -1

                    If fxgFrom.Rows(nRow).Selected Then
                        MoveRow(fxgFrom, fxgTo, nRow)
                    End If

                Next nRow
            Else
                ' Moving rows to the left

                Dim nRow As Integer

                For nRow = fxgTo.Rows.Count - 1 To 1 Step -1

                    If fxgTo.Rows(nRow).Selected Then
                        MoveRow(fxgTo, fxgFrom, nRow)
                    End If

                Next nRow

            End If


        Catch ex As Exception
            ExceptionManager.Publish(ex)
        End Try

    End Sub
    ''' <summary>
    ''' An edit in the chosen grid counts as a change and enables OK.
    ''' </summary>
    Private Sub fxgSelected_AfterEdit(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles fxgSelected.AfterEdit
        If btnOK.Enabled = False Then btnOK.Enabled = True
    End Sub


    ''' <summary>
    ''' Double-clicking the chosen grid moves its selected rows back to the available grid, as the
    ''' remove button does.
    ''' </summary>
    Private Sub fxgSelected_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles fxgSelected.DoubleClick
        MoveSelectedRows(Me.fxgAvailable, Me.fxgSelected, False)
        If fxgSelected.Rows.Count > 1 Then
            btnRemoveService.Enabled = True
        Else
            btnRemoveService.Enabled = False
        End If
        If fxgAvailable.Rows.Count > 1 Then
            btnSelectService.Enabled = True
        Else
            btnSelectService.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Row order matters because the returned array follows the chosen grid's row order.
    ''' </summary>
    Private Sub fxgSelected_AfterDragRow(ByVal sender As Object, ByVal e As System.EventArgs) Handles fxgSelected.AfterDragRow
        If btnOK.Enabled = False Then btnOK.Enabled = True
    End Sub

    Private Sub fxgSelected_AfterSort(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.SortColEventArgs) Handles fxgSelected.AfterSort
        If btnOK.Enabled = False Then btnOK.Enabled = True
    End Sub

    ''' <summary>
    ''' Anchors are cleared and the layout is set by hand. Both grids get equal widths from the
    ''' client width, less 65 pixels for the buttons and gaps, and the full height less 30. For
    ''' example, a client width of 565 gives each grid (565 - 65) / 2 = 250 pixels. The select
    ''' button ends at the grid's vertical midpoint and the remove button sits 6 pixels below it.
    ''' </summary>
    Protected Overrides Sub OnResize(ByVal e As System.EventArgs)
        fxgAvailable.Anchor = AnchorStyles.None
        fxgSelected.Anchor = AnchorStyles.None
        fxgAvailable.SetBounds(2, 2, CInt((Me.ClientSize.Width - 65) / 2), Me.ClientSize.Height - 30)
        btnSelectService.Top = CInt(fxgAvailable.Height / 2) - btnSelectService.Height
        btnSelectService.Left = fxgAvailable.Right + 8
        btnRemoveService.Top = btnSelectService.Bottom + 6
        btnRemoveService.Left = btnSelectService.Left
        fxgSelected.SetBounds(btnSelectService.Right + 8, 2, CInt((Me.ClientSize.Width - 65) / 2), Me.ClientSize.Height - 30)
    End Sub

    ''' <summary>
    ''' Maps the user's color scheme to a form and button background color and a grid visual style;
    ''' unknown schemes fall back to the XPBlue look. Nothing changes when no credentials are set,
    ''' and errors are published rather than thrown.
    ''' </summary>
    Protected Sub ApplySkin()
        Try
            If Not moUserInfo Is Nothing Then
                Dim clrBkColor As Color
                Dim clrFrColor As Color
                Select Case moUserInfo.UI.ColorScheme
                    Case ZalleviaColorScheme.XPBlue
                        clrBkColor = System.Drawing.Color.FromArgb(CType(227, Byte), CType(239, Byte), CType(255, Byte))
                        clrFrColor = System.Drawing.Color.White
                        fxgSelected.VisualStyle = C1.Win.C1FlexGrid.VisualStyle.Office2007Blue
                        fxgAvailable.VisualStyle = C1.Win.C1FlexGrid.VisualStyle.Office2007Blue
                    Case ZalleviaColorScheme.XPGray
                        clrBkColor = System.Drawing.Color.Gainsboro
                        clrFrColor = System.Drawing.Color.White
                        fxgSelected.VisualStyle = C1.Win.C1FlexGrid.VisualStyle.Office2007Silver
                        fxgAvailable.VisualStyle = C1.Win.C1FlexGrid.VisualStyle.Office2007Silver
                    Case ZalleviaColorScheme.XPSilver
                        clrBkColor = System.Drawing.Color.Silver
                        clrFrColor = System.Drawing.Color.White
                        fxgSelected.VisualStyle = C1.Win.C1FlexGrid.VisualStyle.Office2007Black
                        fxgAvailable.VisualStyle = C1.Win.C1FlexGrid.VisualStyle.Office2007Black
                    Case Else
                        clrBkColor = System.Drawing.Color.FromArgb(CType(227, Byte), CType(239, Byte), CType(255, Byte))
                        clrFrColor = System.Drawing.Color.White
                        fxgSelected.VisualStyle = C1.Win.C1FlexGrid.VisualStyle.Office2007Blue
                        fxgAvailable.VisualStyle = C1.Win.C1FlexGrid.VisualStyle.Office2007Blue
                End Select

                Me.BackColor = clrBkColor
                btnCancel.BackColor = clrBkColor
                btnOK.BackColor = clrBkColor
                btnSelectService.BackColor = clrBkColor
                btnRemoveService.BackColor = clrBkColor
            End If
        Catch ex As Exception
            ExceptionManager.Publish(ex)
        End Try
    End Sub


    ''' <summary>
    ''' Orders ListViewItems by the text of one sub-item using String.Compare and negates the result
    ''' for descending order; the constructors default to column 0, ascending.
    ''' </summary>
    Private Class ListViewItemComparer
        Implements IComparer

        Private col As Integer
        Private order As SortOrder

        Public Sub New()
            col = 0
            order = SortOrder.Ascending
        End Sub

        Public Sub New(ByVal SortColumn As Integer)
            col = 0
            order = SortOrder.Ascending
            col = SortColumn
        End Sub

        Public Sub New(ByVal SortColumn As Integer, ByVal SortOrder As SortOrder)
            col = 0
            order = System.Windows.Forms.SortOrder.Ascending
            col = SortColumn
            order = SortOrder
        End Sub

        Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare
            Dim returnVal As Integer
            ' Both arguments must be ListViewItems that have a sub-item at index col; otherwise
            ' DirectCast or SubItems throws.
            returnVal = [String].Compare(DirectCast(x, ListViewItem).SubItems(col).Text, DirectCast(y, ListViewItem).SubItems(col).Text)

            If order = SortOrder.Descending Then
                returnVal *= -1
            End If

            Return returnVal
        End Function
    End Class


    ''' <summary>
    ''' Double-clicking the available grid moves its selected rows to the chosen grid, as the select
    ''' button does.
    ''' </summary>
    Private Sub fxgAvailable_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles fxgAvailable.DoubleClick
        MoveSelectedRows(Me.fxgAvailable, Me.fxgSelected, True)
        If fxgSelected.Rows.Count > 1 Then
            btnRemoveService.Enabled = True
        Else
            btnRemoveService.Enabled = False
        End If
        If fxgAvailable.Rows.Count > 1 Then
            btnSelectService.Enabled = True
        Else
            btnSelectService.Enabled = False
        End If

    End Sub

  


End Class
