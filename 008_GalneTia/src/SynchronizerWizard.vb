' Drives a three-page form that collects the settings a Synchronizer needs, lets the user choose
' which out-of-date repository objects to download, and then runs the synchronization. The three
' pages are panels stacked in one spot; NavigateToPage shows one of them, sets the button states,
' enforces the entry rules and records the current page. Choices go straight into the shared
' Synchronizer as the user makes them: cache folder, repository user, configure option and the
' item queue. The Finish button then calls SynchronizeItems, and the Sync event handler reports
' its progress on the last page. The object grid is filled only while it holds just its header
' row, so the handlers that change the folder or user cut it back to that row to force a reload.
Imports Zallevia.Framework.BusinessLogic
Imports Zallevia.Framework.ExceptionManagement

Imports Zallevia.Framework.DataServices
Imports Zallevia.Framework.Application
Imports Zallevia.Framework.BusinessLogic.GenericEntity

''' <summary>
''' A wizard for the Object Repository Synchronizer.
''' </summary>
Public Class SynchronizerWizard
    Inherits System.Windows.Forms.Form

#Region "Declarations"
    ''' <summary>
    ''' Page numbers start at 1. Before the first navigation the current-page field holds 0, which
    ''' matches no page.
    ''' </summary>
    Public Enum WizardPage
        Introduction = 1
        Objects = 2
        Synchronize = 3
    End Enum

    ''' <summary>
    ''' WithEvents lets m_sync_Sync receive the Sync progress events raised while SynchronizeItems
    ''' runs.
    ''' </summary>
    Private WithEvents m_sync As Synchronizer
    ''' <summary>
    ''' Updated only when NavigateToPage lets the move happen. Previous and Next read it to choose
    ''' the page to go to.
    ''' </summary>
    Private m_CurrentPage As WizardPage
    ''' <summary>
    ''' True while the intro page is being bound, so that binding the user drop-down does not write
    ''' back to the Synchronizer.
    ''' </summary>
    Private m_bLoading As Boolean = False

#End Region
    ''' <summary>
    ''' Passed to every localized message lookup. The constructor runs ConfigureIntroPage before a
    ''' caller can set this through the property.
    ''' </summary>
    Private m_oUserCredential As UserCredentials

    Public Sub New(ByVal sync As Synchronizer)
        m_sync = sync

        '
        ' Required for Windows Form Designer support.
        '
        InitializeComponent()

        '' Set up to use the Object grid pane over the Introduction pane
        pnlObjectGrid.Visible = False
        ' The grid and synchronize panels take the intro panel's place and size, so all three
        ' pages share one area and NavigateToPage only switches Visible.
        pnlObjectGrid.Location = pnlIntro.Location
        pnlObjectGrid.Size = pnlIntro.Size
        pnlObjectGrid.Anchor = AnchorStyles.Left Or AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Right

        '' Use the same dimensions for the Synchronize pane
        pnlSynchronize.Visible = False
        pnlSynchronize.Location = pnlIntro.Location
        pnlSynchronize.Size = pnlIntro.Size
        pnlSynchronize.Anchor = AnchorStyles.Left Or AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Right

        ''
        '' Load user interface data
        ''
        ConfigureIntroPage()

        '' Make the first page active
        NavigateToPage(WizardPage.Introduction)
    End Sub

    ''' <summary>
    ''' The credentials used to look up localized message text.
    ''' </summary>
    Public Property UserCredential() As UserCredentials
        Get
            Return m_oUserCredential
        End Get
        Set(ByVal value As UserCredentials)
            m_oUserCredential = value
        End Set
    End Property

#Region "User Processing"
    ''' <summary>
    ''' Fills the intro page from the Synchronizer's saved state. The loading flag stays set
    ''' throughout so that the bound drop-downs' change events have no effect.
    ''' </summary>
    Protected Overridable Sub ConfigureIntroPage()
        Dim dt As DataTable
        m_bLoading = True

        ''
        '' Display saved cache folder
        ''
        txtCacheFolder.Text = m_sync.CacheFolder
        ''
        '' Load managers into drop-down list
        ''
        dt = m_sync.GetUsers()
        ' Binding a DataSource can raise SelectedValueChanged. The loading flag keeps that from
        ' changing RepositoryUserID before the saved value is selected below.
        ddlRepositoryUser.DataSource = dt
        ddlRepositoryUser.DisplayMember = "UserID"
        ddlRepositoryUser.ValueMember = "ID"

        ' When the sync entities are missing, the user is told here and the Custom option is
        ' disabled further down.
        If Not m_sync.IsSyncEntityCreated Then
            MsgBox(CultureUtility.GetCultureLocal("GalneTia.SynchronizerWizard.ConfigureIntroPage.EntityMessage",
                                                  "Customizable download feature is disabled since required entities are not created.", m_oUserCredential), MsgBoxStyle.Information, "GalneTia")
        End If
        '' For the drop down with the Repository object names
        If m_sync.GetSyncReposObjectNames IsNot Nothing Then
            Dim dat As DataTable
            dat = m_sync.GetSyncReposObjectNames()
            ddlSyncRepObjName.DataSource = dat
            ddlSyncRepObjName.DisplayMember = "Name"
            ddlSyncRepObjName.ValueMember = "Name"
        End If
        ' A numeric ConfigureOption is treated as an ID and turned into a repository object name
        ' to preselect. Once the Objects page is reached in Custom mode, ConfigureOption is
        ' replaced by the selected name itself.
        If IsNumeric(m_sync.ConfigureOption) Then
            If m_sync.GetSyncReposObjectNameByID(CLng(m_sync.ConfigureOption)) IsNot Nothing Then
                If m_sync.GetSyncReposObjectNameByID(CLng(m_sync.ConfigureOption)) <> "" Then
                    ddlSyncRepObjName.SelectedValue = m_sync.GetSyncReposObjectNameByID(CLng(m_sync.ConfigureOption))
                End If
            End If
        End If

        ' Custom mode can only be chosen when the Synchronizer reports that its sync entities
        ' exist.
        aptCustom.Enabled = m_sync.IsSyncEntityCreated
        ''
        '' Set the dropdown's selected value
        ''
        ddlRepositoryUser.SelectedValue = m_sync.RepositoryUserID

        m_bLoading = False
    End Sub

    Protected Overridable Sub ConfigureObjectsPage()
        LoadObjectGrid()
    End Sub
#End Region

#Region "Object Processing"
    ''' <summary>
    ''' Builds the list of objects to update, but only while the grid holds just its header row.
    ''' Changing the folder or user resets the row count to 1, which forces a rebuild on the next
    ''' visit. In Custom mode, rows are ticked or unticked according to the downloadable and
    ''' not-downloadable lists. In every other mode, each out-of-date object is listed unticked.
    ''' </summary>
    Protected Overridable Sub LoadObjectGrid()
        Dim dtDownloadable As DataTable
        Dim dtNotDownloadable As DataTable

        Dim sIDs As String
        ' Row 0 is the header, so a count of 1 means the grid has no data rows yet.
        If flexObjects.Rows.Count = 1 Then ' this to make sure it runs only one time when screen opens
            If aptCustom.Checked Then
                sIDs = ""
                'let us first create the list of Downloadable objects
                If m_sync.GetDownloadableObjects.Rows.Count > 0 Then
                    ' The downloadable object IDs are sent as one comma-separated list, for
                    ' example IDs 5 and 9 become "5, 9".
                    sIDs = CreateCommaSeperatedString(m_sync.GetDownloadableObjects, "ObjectID")
                    dtDownloadable = m_sync.GetOutOfDateObjects(sIDs)
                End If
                'now notdownloadable objects
                If m_sync.GetNotDownloadableObjects.Rows.Count > 0 Then
                    sIDs = CreateCommaSeperatedString(m_sync.GetNotDownloadableObjects, "ObjectID")
                    dtNotDownloadable = m_sync.GetOutOfDateObjects(sIDs)
                    ' Making column 0 the primary key allows the Rows.Contains lookup below to
                    ' test for an ID without a loop.
                    dtNotDownloadable.PrimaryKey = New DataColumn() {dtNotDownloadable.Columns(0)}
                End If

                'add downloadable rows to the grid
                If Not dtDownloadable Is Nothing Then
                    For Each row As DataRow In dtDownloadable.Rows
                        AddRowInFlexObjects(row, True)
                    Next
                End If

                'Add Notdownloadable rows to the grid
                If Not dtNotDownloadable Is Nothing Then
                    For Each row As DataRow In dtNotDownloadable.Rows
                        AddRowInFlexObjects(row, False)
                    Next
                End If

                'Add all objects which are not present in ZalleviaSyncObject entity, because user hasn't added them in it
                If m_sync.GetDownloadableObjects.Rows.Count = 0 Then
                    ' When no downloadable objects are listed, every out-of-date object fetched
                    ' with an empty ID list is added ticked, except those already added as
                    ' not-downloadable. For example, with not-downloadable {7} and out-of-date {3,
                    ' 7}, object 3 is added ticked and 7 keeps its unticked row.
                    dtDownloadable = m_sync.GetOutOfDateObjects("")
                    For Each row As DataRow In dtDownloadable.Rows
                        If dtNotDownloadable Is Nothing OrElse dtNotDownloadable.Rows.Count = 0 Then
                            AddRowInFlexObjects(row, True)
                        Else
                            If Not dtNotDownloadable.Rows.Contains(row("ID").ToString) Then
                                AddRowInFlexObjects(row, True)
                            End If
                        End If
                    Next
                End If

                ' In Custom mode the label counts only the ticked rows, not every row in the grid.
                Dim iint As Integer = NumberOfDownloadableObjects()
                lblNumberOfObjects.Text = iint & " object" & IIf(iint = 1, "", "s").ToString & " available for synchronization."
            Else ' Synchronize all, Select specific group and Select specific objects for synchronization
                Dim dtAll As DataTable = m_sync.GetOutOfDateObjects("")
                If Not dtAll Is Nothing Then
                    lblNumberOfObjects.Text = dtAll.Rows.Count.ToString & " object" & IIf(dtAll.Rows.Count = 1, "", "s").ToString & " available for synchronization."
                    'add rows to the grid
                    For Each row As DataRow In dtAll.Rows
                        ' These rows start unticked. In Select Objects mode the user ticks them,
                        ' and in All Objects mode this page is skipped.
                        AddRowInFlexObjects(row, False)
                    Next
                End If
            End If
        End If
        ' Sorts on every call, including calls that skip the reload, so the grid always appears
        ' ordered by column 1.
        flexObjects.Sort(C1.Win.C1FlexGrid.SortFlags.Ascending, 1)
    End Sub

    ''' <summary>
    ''' Copies the package, object and reason into a new grid row. Column 0 holds the update flag.
    ''' </summary>
    Private Sub AddRowInFlexObjects(ByVal Row As DataRow, ByVal Update As Boolean)
        Dim r As C1.Win.C1FlexGrid.Row
        r = flexObjects.Rows.Add()
        r.Item("Package") = Row.Item("Package")
        r.Item("Object") = Row.Item("Object")
        r.Item("Reason") = Row.Item("Reason")
        r.Item(0) = Update
    End Sub
    ''' <summary>
    ''' Counts the data rows, starting after header row 0, whose Update cell is true.
    ''' </summary>
    Private Function NumberOfDownloadableObjects() As Integer
        Dim iint As Integer = 0
        For i As Integer = 1 To flexObjects.Rows.Count - 1
            If CBool(flexObjects.Rows(i).Item("Update")) Then
                iint += 1
            End If
        Next
        Return iint
    End Function
    ''' <summary>
    ''' Joins one column of every row with ", " and then removes the trailing two characters.
    ''' Callers pass only tables with at least one row.
    ''' </summary>
    Private Function CreateCommaSeperatedString(ByVal Data As DataTable, ByVal column As String) As String
        Dim Result As String
        Result = ""
        For Each row As DataRow In Data.Rows
            Result = Result & row.Item(column).ToString & ", "
        Next
        Return Result.Substring(0, Result.Length - 2)
    End Function
#End Region

#Region "Synchronization Processing"
    ''' <summary>
    ''' Summarizes the choices on the last page. The user label joins the drop-down text with the
    ''' numeric ID, for example "jsmith (12)". The object line reads "1 Object Selected…" or "3
    ''' Objects Selected…", based on the queue that ProcessItemsToSync has just built.
    ''' </summary>
    Protected Overridable Sub ConfigureSynchronizePage()
        ''
        '' Display repository user and cache folder information
        ''
        lblSynchronizeCacheFolder.Text = m_sync.CacheFolder
        lblSynchronizeUser.Text = ddlRepositoryUser.Text & " (" & m_sync.RepositoryUserID.ToString & ")"

        If optAllObjects.Checked = True Then
            lblSynchronizeObject.Text = "Synchronize All Objects"
        Else
            lblSynchronizeObject.Text = m_sync.ItemsToSync.Count.ToString & " Object" & IIf(m_sync.ItemsToSync.Count = 1, "", "s").ToString & " Selected for Synchronization"
        End If
    End Sub
#End Region

#Region "Wizard Navigation"
    ''' <summary>
    ''' Shows the requested page if its rules pass and returns whether the move happened. A blocked
    ''' move leaves the current page unchanged and shows a localized message.
    ''' </summary>
    Protected Overridable Function NavigateToPage(ByVal Page As WizardPage) As Boolean
        Dim bAllowed As Boolean = True
        '' Hide all pages
        Select Case Page
            Case WizardPage.Introduction
                pnlIntro.Visible = True
                pnlObjectGrid.Visible = False
                pnlSynchronize.Visible = False

                '' Set button statuses
                btnPrevious.Enabled = False
                btnNext.Enabled = True
                btnFinish.Enabled = False

            Case WizardPage.Objects
                ''
                '' Check rule: repository user and cache folder information must be provided by
                '' the end of the intro page in order to proceed to the object list page.
                ''
                If m_sync.RepositoryUserID <= 0 OrElse m_sync.CacheFolder = "" Then
                    bAllowed = False
                    ZalleviaMessageBox.CultureMsgBox("GalneTia.SynchronizerWizard.NavigateToPage.CacheFolder",
                                                   "Object Cache Folder and Repository User must be provided before proceeding.", m_oUserCredential,
                    MsgBoxStyle.Information, "Zallevia Object Repository Synchronizer - Missing Information", "GalneTia.SynchronizerWizard.Title", Nothing)
                Else
                    ' show only those objects from ZalleviaSyncObject entity, Synchronize all objects
                    pnlIntro.Visible = False
                    pnlObjectGrid.Visible = True
                    pnlSynchronize.Visible = False

                    '' Set button statuses
                    btnPrevious.Enabled = True
                    btnNext.Enabled = True
                    btnFinish.Enabled = False
                    If aptCustom.Checked Then
                        ' Custom mode copies the selected object name and the related-syncs choice
                        ' into the Synchronizer before the grid loads, because LoadObjectGrid's
                        ' downloadable lists depend on them.
                        m_sync.ConfigureOption = Convert.ToString(ddlSyncRepObjName.SelectedValue)
                        m_sync.IncludeRelatedSyncs = chkBoxIncludeRelatedSyncs.Checked
                        ' With no name selected, the panels and the Previous button go back to
                        ' their intro-page state, and the grid is not loaded.
                        If m_sync.ConfigureOption = "" Then
                            bAllowed = False
                            pnlIntro.Visible = True
                            pnlObjectGrid.Visible = False
                            btnPrevious.Enabled = False
                            ZalleviaMessageBox.CultureMsgBox("GalneTia.SynchronizerWizard.NavigateToPage.ConfigureOption",
                   "Sync Repository Object Name must be provided before proceeding.", m_oUserCredential,
    MsgBoxStyle.Information, "Zallevia Object Repository Synchronizer - Missing Information", "GalneTia.SynchronizerWizard.Title", Nothing)
                        End If
                    End If
                    ' The grid loads only after all checks pass.
                    If bAllowed Then ConfigureObjectsPage()
                End If
            Case WizardPage.Synchronize
                ''
                '' Check rule: repository user and cache folder information must be provided by
                '' the end of the intro page in order to proceed to the synchronization page.
                ''
                If m_sync.RepositoryUserID <= 0 OrElse m_sync.CacheFolder = "" Then
                    bAllowed = False
                    ZalleviaMessageBox.CultureMsgBox("GalneTia.SynchronizerWizard.NavigateToPage.CacheFolder",
                                                   "Object Cache Folder and Repository User must be provided before proceeding.", m_oUserCredential,
                    MsgBoxStyle.Information, "Zallevia Object Repository Synchronizer - Missing Information", "GalneTia.SynchronizerWizard.Title", Nothing)
                Else
                    ' The queue is rebuilt from the current choices on every entry to this page,
                    ' so an earlier visit leaves nothing behind.
                    ProcessItemsToSync()
                    ''
                    '' Check rule: at least one object must be selected
                    '' before user can continue to synchronization page.
                    ''
                    If optSelectObjects.Checked AndAlso m_sync.ItemsToSync.Count = 0 Then
                        bAllowed = False
                        ZalleviaMessageBox.CultureMsgBox("GalneTia.SynchronizerWizard.NavigateToPage.AtleastOne",
                                                       "At least one Object must be selected for synchronization before proceeding.", m_oUserCredential,
                        MsgBoxStyle.Information, "Zallevia Object Repository Synchronizer - Missing Information", "GalneTia.SynchronizerWizard.Title", Nothing)
                    Else
                        pnlIntro.Visible = False
                        pnlObjectGrid.Visible = False
                        pnlSynchronize.Visible = True
                        ConfigureSynchronizePage()

                        '' Set button statuses
                        btnPrevious.Enabled = True
                        btnNext.Enabled = False
                        btnFinish.Enabled = True
                    End If
                End If
        End Select

        If bAllowed Then
            m_CurrentPage = Page
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Clears the Synchronizer's queue and refills it from the chosen option and the grid's ticks.
    ''' </summary>
    Protected Overridable Sub ProcessItemsToSync()

        '' Empty items to synchronize stor
        m_sync.ItemsToSync.Clear()

        ''
        '' Populate syncrhonization queue based on requested selection
        ''
        If optAllObjects.Checked Then
            ' A single AllObjects item with an empty identifier stands for the whole repository.
            m_sync.ItemsToSync.Add(New SynchronizationItem(ItemType.AllObjects, ""))
        Else
            'Check for any tags
            Dim oGrid As C1.Win.C1FlexGrid.C1FlexGrid
            oGrid = flexObjects
            For i As Integer = 1 To oGrid.Rows.Count - 1
                If Not oGrid.Item(i, "Update") Is Nothing Then
                    If CBool(oGrid.Item(i, "Update")) Then
                        ' Each ticked row becomes a SingleObject item named Package.Object. For
                        ' example, package "Sales" and object "Invoice" give "Sales.Invoice". Rows
                        ' whose Update cell is Nothing are skipped.
                        m_sync.ItemsToSync.Add(New SynchronizationItem(ItemType.SingleObject, CStr(oGrid.Item(i, "Package").ToString) & "." & CStr(oGrid.Item(i, "Object").ToString)))
                    End If
                End If
            Next
            oGrid = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Runs on each Sync event during SynchronizeItems. DoEvents lets the form repaint and respond
    ''' while the long call keeps the UI thread busy.
    ''' </summary>
    Private Sub m_sync_Sync(ByVal sender As System.Object, ByVal e As Synchronizer.SyncEventArgs) Handles m_sync.Sync
        ''
        '' Allow user actions on screen during processing
        ''
        Application.DoEvents()

        ''
        '' Display message from process
        ''
        If e.Message.Length > 0 Then
            lblSynchronizeStatus.Text = e.Message
        Else
            Dim item As SynchronizationItem = e.SyncItem
            Select Case item.Type
                Case ItemType.AllObjects
                    If Not e.Completed Then
                        lblSynchronizeStatus.Text = "Downloading all out of date Objects..."
                    Else
                        lblSynchronizeStatus.Text = "All Object synchronization complete."
                    End If

                ' For Package and SingleObject items nothing is written on completion, so the
                ' label keeps the last "Downloading" text until the next event.
                Case ItemType.Package
                    If Not e.Completed Then
                        lblSynchronizeStatus.Text = "Downloading " & item.Identifier
                    End If

                Case ItemType.SingleObject
                    If Not e.Completed Then
                        lblSynchronizeStatus.Text = "Downloading " & item.Identifier
                    End If

            End Select

            item = Nothing
        End If

        ' Refresh forces the label to repaint at once rather than waiting for the next paint
        ' cycle.
        lblSynchronizeStatus.Refresh()
    End Sub
#End Region

#Region "Event Procedures"
    Private Sub btnSelectAllObjects_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSelectAllObjects.Click
        SetAllUpdateValues(True)
    End Sub

    ''' <summary>
    ''' Ticks or unticks every data row. Redraw is turned off during the loop and restored in
    ''' Finally, so the grid redraws even if an assignment throws.
    ''' </summary>
    Protected Sub SetAllUpdateValues(ByVal value As Boolean)
        Dim oGrid As C1.Win.C1FlexGrid.C1FlexGrid
        oGrid = flexObjects

        Try
            oGrid.Redraw = False
            For i As Integer = 1 To oGrid.Rows.Count - 1
                oGrid.Item(i, "Update") = value
            Next
        Finally
            oGrid.Redraw = True
        End Try
        oGrid = Nothing

    End Sub

    Private Sub btnDeselectAllObjects_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDeselectAllObjects.Click
        SetAllUpdateValues(False)
    End Sub

    Private Sub btnObjectCacheFolder_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnObjectCacheFolder.Click
        ' The dialog opens at the current folder.
        dlgSelectFolder.SelectedPath = txtCacheFolder.Text
        If dlgSelectFolder.ShowDialog = Windows.Forms.DialogResult.OK Then
            ' The comparison ignores case, so picking the same path in different casing neither
            ' changes the setting nor clears the grid.
            If String.Compare(txtCacheFolder.Text, dlgSelectFolder.SelectedPath, True) <> 0 Then
                txtCacheFolder.Text = dlgSelectFolder.SelectedPath
                m_sync.CacheFolder = txtCacheFolder.Text

                '' Re-build list of objects now that a new cache folder is available
                flexObjects.Rows.Count = 1
            End If
        End If
    End Sub

    ''' <summary>
    ''' Ignored while the intro page is loading. After that, a new numeric user ID is stored on the
    ''' Synchronizer and the grid is cut back to its header row for a rebuild.
    ''' </summary>
    Private Sub ddlRepositoryUser_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ddlRepositoryUser.SelectedValueChanged
        If m_bLoading = False Then
            If IsNumeric(ddlRepositoryUser.SelectedValue) Then
                If CLng(ddlRepositoryUser.SelectedValue) <> m_sync.RepositoryUserID Then
                    m_sync.RepositoryUserID = CInt(ddlRepositoryUser.SelectedValue)

                    '' Re-build list of objects now that a new user is available
                    flexObjects.Rows.Count = 1
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Runs the synchronization for the queue prepared on entry to the Synchronize page. Navigation
    ''' and Cancel are locked during the run. They are unlocked only if an exception is caught, and
    ''' success instead sets DialogResult to OK.
    ''' </summary>
    Private Sub btnFinish_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFinish.Click
        lblSynchronizeStatusCaption.Visible = True
        lblSynchronizeStatus.Text = ""
        lblSynchronizeStatus.Visible = True

        Try
            ''
            '' Disable buttons while synchronization occurs
            ''
            btnPrevious.Enabled = False
            btnCancel.Enabled = False
            btnFinish.Enabled = False

            ''
            '' Begin synchronization process
            ''
            If Me.aptCustom.Checked Then
                m_sync.SynchronizeItems(True)
            Else
                m_sync.SynchronizeItems(False)
            End If

            ''
            '' Display base end status on screen
            ''
            lblSynchronizeStatusCaption.Visible = False
            lblSynchronizeStatus.Visible = False

            ''
            '' Notify of completion
            ''
            ZalleviaMessageBox.CultureMsgBox("GalneTia.SynchronizerWizard.Finish.Complete",
                                                   "Object Repository Synchronization Complete.", m_oUserCredential,
            MsgBoxStyle.Information, Me.Text, "GalneTia.Synchronizer.Title", Nothing)

            ''
            '' Return success code
            ''
            Me.DialogResult = Windows.Forms.DialogResult.OK

        Catch ex As Exception
            btnPrevious.Enabled = True
            btnCancel.Enabled = True
            btnFinish.Enabled = True
            ' Holds the exception message as argument {0} of the localized error text.
            Dim args(1) As String
            args(0) = ex.Message
            ZalleviaMessageBox.CultureMsgBox("GalneTia.SynchronizerWizard.Finish.Error",
                                                   "An error occurred while attempting to synchronize the Object Repository Objects.{br}{br}Error: {0}", m_oUserCredential,
            MsgBoxStyle.Exclamation, Me.Text, "GalneTia.Synchronizer.Title", args)
        End Try
    End Sub

    Private Sub btnPrevious_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPrevious.Click
        PreviousClicked()
    End Sub

    Private Sub btnNext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNext.Click
        NextClicked()
    End Sub

    ''' <summary>
    ''' The Previous button is disabled on the Introduction page, so only the Objects and
    ''' Synchronize pages arrive here. From Synchronize, All Objects mode goes back to Introduction
    ''' because it never used the Objects page.
    ''' </summary>
    Protected Overridable Sub PreviousClicked()
        Dim Page As WizardPage
        Cursor.Current = Cursors.WaitCursor

        Select Case m_CurrentPage
            Case WizardPage.Objects
                Page = WizardPage.Introduction
            Case WizardPage.Synchronize
                If Me.optAllObjects.Checked Then
                    Page = WizardPage.Introduction
                Else
                    Page = WizardPage.Objects
                End If

        End Select

        NavigateToPage(Page)

        Cursor.Current = Cursors.Default
    End Sub

    ''' <summary>
    ''' Custom and Select Objects modes pass through the Objects page. Only All Objects mode skips
    ''' straight to Synchronize.
    ''' </summary>
    Protected Overridable Sub NextClicked()
        Dim Page As WizardPage
        Cursor.Current = Cursors.WaitCursor

        Select Case m_CurrentPage
            Case WizardPage.Introduction
                If Me.optAllObjects.Checked Then
                    Page = WizardPage.Synchronize
                Else
                    'assume to be specific objects
                    Page = WizardPage.Objects
                End If
            Case WizardPage.Objects
                Page = WizardPage.Synchronize

        End Select
        NavigateToPage(Page)

        Cursor.Current = Cursors.Default
    End Sub
    Private Sub pnlSynchronize_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles pnlSynchronize.Paint

    End Sub
#End Region

    ''' <summary>
    ''' Each change flips the enabled state of the object-name label and drop-down. The
    ''' related-syncs checkbox is then shown only while the drop-down is enabled.
    ''' </summary>
    Private Sub aptCustom_CheckedChanged(sender As Object, e As EventArgs) Handles aptCustom.CheckedChanged
        lblObjectName.Enabled = Not lblObjectName.Enabled
        ddlSyncRepObjName.Enabled = Not ddlSyncRepObjName.Enabled
        chkBoxIncludeRelatedSyncs.Visible = ddlSyncRepObjName.Enabled
    End Sub
End Class
