' Shows the change history of one entity record in a grid, and lets the user view or restore an
' older version. Load looks up the entity's names and permissions and fetches the history rows
' through a stored procedure. It then builds the grid columns and binds the rows. Selecting a row
' drives which View and Restore commands are enabled. View and Restore both fetch a version's XML
' through ConvertVersionToXML and load it into an entity object: View shows it read-only, while
' Restore saves it, reloads the form and records the version so that Closing reports
' DialogResult.OK to the caller.
Imports Zallevia.Framework.ExceptionManagement
Imports Zallevia.Framework.DataServices
Imports Zallevia.Framework.BusinessLogic
Imports Zallevia.Framework.BusinessLogic.GenericEntity
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinGrid
Imports System.Windows.Forms

Public Class EntityRecordHistoryForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Load and every action use this without a null check, so a form shown without an application
    ''' fails in Load.
    ''' </summary>
    Private mApplication As ValroVan
    Private mUserCredentials As UserCredentials
    Private mEntityID As Long
    Private mEntityName As String = "" 'Entity metadata name and schema name 
    Private mEntityDisplayName As String = "" 'Localized entity name
    Private mRecordID As Long 'RecordID
    Private mRecordName As String 'Name of record or empty
    ''' <summary>
    ''' Stays -1 until a restore saves successfully; Closing treats only values above 0 as a
    ''' restore.
    ''' </summary>
    Private mRestoredVersion As Integer = -1
    Private mCanDelete As Boolean = False 'put in place for identifing when user has delete permission
    Private mUpdatingGrid As Boolean = False 'internal flag to determine when updating grid's data source to temporarily disable events in the grid (e.g., selection changes)

    Private mAllowRestore As Boolean 'Tag for checking if an entity allows record history restore

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Runs from the constructors before mEntityID, mRecordID and the display name are assigned, so
    ''' the caption built here carries an empty display name and record ID 0 until Load rebuilds it.
    ''' </summary>
    Private Sub ApplyLocalizedCulture()
        mnuViewData.Text = CultureUtility.GetCultureLocal(ConstantsPart2.ViewDataCultureKey, ConstantsPart2.ViewDataText, mUserCredentials)
        mnuRestoreData.Text = CultureUtility.GetCultureLocal(ConstantsPart2.RestoreCultureKey, ConstantsPart2.RestoreText, mUserCredentials)
        cmdViewData.Text = CultureUtility.GetCultureLocal(ConstantsPart2.ViewDataCultureKey, ConstantsPart2.ViewDataText, mUserCredentials)
        cmdRestore.Text = CultureUtility.GetCultureLocal(ConstantsPart2.RestoreCultureKey, ConstantsPart2.RestoreText, mUserCredentials)
        cmdClose.Text = CultureUtility.GetCultureLocal(ConstantsPart2.CloseCultureKey, ConstantsPart2.CloseText, mUserCredentials)
        ' The format gets the display name, record ID and bracketed record name as arguments 0, 1
        ' and 2.
        Me.Text = String.Format(CultureUtility.GetCultureLocal("RecordHistoryFormCaptionMessage", ConstantsPart2.RecordHistoryFormCaptionMessage & ConstantsPart2.MsgSimpleMsgWithMessageParam, mUserCredentials), mEntityDisplayName, mRecordID.ToString, mRecordName)
    End Sub

    Friend Sub New(ByVal Application As ValroVan, ByVal EntityName As String, ByVal RecordID As Long)
        ' Resolves the ID from the name and chains to the ID constructor, which already sets
        ' credentials and localizes once.
        MyClass.New(Application, Application.GetEntityID(EntityName), RecordID)
        If IsNothing(Application) = False Then
            mUserCredentials = Application.UserCredentials
        End If
        Me.ApplyLocalizedCulture()
        ' Setting the name here lets Load skip the name lookup by ID.
        mEntityName = EntityName
    End Sub

    Friend Sub New(ByVal Application As ValroVan, ByVal EntityID As Long, ByVal RecordID As Long)
        MyClass.New()
        mApplication = Application
        If IsNothing(mApplication) = False Then
            mUserCredentials = mApplication.UserCredentials
        End If
        Me.ApplyLocalizedCulture()
        mEntityID = EntityID
        mRecordID = RecordID
    End Sub


    Public ReadOnly Property RestoredVersion() As Integer
        Get
            Return mRestoredVersion
        End Get
    End Property

    Private Sub EntityRecordHistoryForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Only the ID constructor leaves the name empty, so the name is recovered from the ID
        ' here.
        If mEntityName = "" Then mEntityName = mApplication.GetEntityName(mEntityID)
        'apply proper brand icon that corresponds to current product
        mApplication.LoadBrandIcon(Me, "")

        mEntityDisplayName = mApplication(mEntityName).DisplayNameWCulture  'get localized Entity name
        mRecordName = mApplication(mEntityName).GetEntityRecordName(mRecordID)
        mCanDelete = mApplication(mEntityName).GetPermissions.Delete = EntityPermissionType.Allow
        'determine if we can name something
        If mRecordName = mRecordID.ToString Then

            mRecordName = ""
        Else
            mRecordName = "[" & Trim(mRecordName) & "]"
        End If
        Me.Text = String.Format(CultureUtility.GetCultureLocal("RecordHistoryFormCaptionMessage", ConstantsPart2.RecordHistoryFormCaptionMessage & ConstantsPart2.MsgSimpleMsgWithMessageParam, mUserCredentials), mEntityDisplayName, mRecordID.ToString, mRecordName)

        'Need to apply skin after texts have been localized because 
        'derived class overrides and uses translated texts while applying skin. So 
        'translated text needs to be set before applying skin
        Me.ApplySkin()

        Dim da As New DataAction(mApplication.UserCredentials)
        Dim sql As String
        sql = mApplication.UserCredentials.EntitiesDatabase & "..spGetEntityRecordHistory"
        Dim params(1) As System.Data.IDataParameter
        Dim lHasComment As Boolean = False
        'get tag for checking if an entity allows record history restore
        mAllowRestore = mApplication(mEntityName).EntityMetaData.AllowRecordHistoryRestore

        ' This is a first setting only; once rows exist, the AfterSelectChange call at the end of
        ' Load sets Restore again for the selected row.
        If mAllowRestore AndAlso mCanDelete Then
            'whether to show enable restore or not
            cmdRestore.Enabled = True
        Else
            cmdRestore.Enabled = False
        End If


        'Set the value for RecordID with the value passed in the RecordID property field
        params(0) = da.GetDataParameter(ConstantsPart2.EntityFieldName, SqlDbType.BigInt, mEntityID)
        ' The procedure takes two BigInt parameters, so params has exactly two slots (0 and 1).
        params(1) = da.GetDataParameter(ConstantsPart2.RecordFieldName, SqlDbType.BigInt, mRecordID)

        Dim dt As New DataTable
        dt = da.GetDataTableParametrized(sql, CommandType.StoredProcedure, params)

        Dim dr As DataRow
        ' Each row's change date is rewritten in place before binding, so the grid, the restore
        ' prompt and the date format all work in local time. This single pass also finds whether
        ' any row has a non-blank comment.
        For Each dr In dt.Select
            'SQL returns UTC datetime so need to store its correct value after converting it to local (current) time zone
            dr(ConstantsPart2.ChangeDateText) = TimeZone.CurrentTimeZone.ToLocalTime(CDate(dr(ConstantsPart2.ChangeDateText)))
            If lHasComment = False Then
                If IsDBNull(dr(ConstantsPart2.CommentText)) = False Then
                    If dr(ConstantsPart2.CommentText).ToString.Trim.Length > 0 Then
                        lHasComment = True
                    End If
                End If
            End If
        Next

        ' Keeps AfterSelectChange from acting on the row selections that binding fires.
        mUpdatingGrid = True

        With ugHistory.DisplayLayout.Bands(0)
            ' Columns are added only when the band has none, so a reload after a restore keeps the
            ' existing columns. The Comment column's hidden state is then not worked out again
            ' from the new rows.
            If .Columns.Count = 0 Then
                .Columns.ClearUnbound()
                ' The hidden ID, RecordID and Current columns stay bound for the code:
                ' AfterSelectChange reads Current, and the actions read Version even though it is
                ' hidden.
                .Columns.Add(ConstantsPart2.ID).Hidden = True
                .Columns.Add(ConstantsPart2.RecordIDColumn).Hidden = True
                .Columns.Add(ConstantsPart2.CurrentFieldName).Hidden = True  'hide this column from the user
                .Columns.Add(ConstantsPart2.VersionText).Header.Caption = Constants.RecordHistoryCaptionMessage(ConstantsPart2.VersionText)
                .Columns(ConstantsPart2.VersionText).CellAppearance.TextVAlign = VAlign.Top
                .Columns(ConstantsPart2.VersionText).Hidden = True
                .Columns.Add(ConstantsPart2.ChangeDateText).Header.Caption = CultureUtility.GetCultureLocal(ConstantsPart2.ChangeDateCultureKey, ConstantsPart2.ChangeDateCaption, mUserCredentials)
                .Columns(ConstantsPart2.ChangeDateText).CellAppearance.TextVAlign = VAlign.Top
                .Columns(ConstantsPart2.ChangeDateText).Width = 140
                .Columns(ConstantsPart2.ChangeDateText).AutoSizeMode = ColumnAutoSizeMode.AllRowsInBand
                .Columns.Add(ConstantsPart2.EditorText).Header.Caption = CultureUtility.GetCultureLocal(ConstantsPart2.EditorCultureKey, ConstantsPart2.EditorCaption, mUserCredentials)
                .Columns(ConstantsPart2.EditorText).CellAppearance.TextVAlign = VAlign.Top
                .Columns(ConstantsPart2.EditorText).Width = 90
                .Columns(ConstantsPart2.EditorText).AutoSizeMode = ColumnAutoSizeMode.AllRowsInBand
                .Columns(ConstantsPart2.EditorText).CellMultiLine = DefaultableBoolean.True
                .Columns.Add(ConstantsPart2.ChangesText).Header.Caption = CultureUtility.GetCultureLocal(ConstantsPart2.ChangesCultureKey, ConstantsPart2.ChangesText, mUserCredentials)
                .Columns(ConstantsPart2.ChangesText).CellAppearance.TextVAlign = VAlign.Top
                .Columns(ConstantsPart2.ChangesText).CellMultiLine = DefaultableBoolean.True
                .Columns(ConstantsPart2.ChangesText).Width = 300
                .Columns.Add(ConstantsPart2.CommentText).Header.Caption = CultureUtility.GetCultureLocal(ConstantsPart2.CommentCultureKey, ConstantsPart2.CommentText, mUserCredentials)
                .Columns(ConstantsPart2.CommentText).CellAppearance.TextVAlign = VAlign.Top
                .Columns(ConstantsPart2.CommentText).CellMultiLine = DefaultableBoolean.True
                .Columns(ConstantsPart2.CommentText).Width = 200
                ' The comment column is shown only if the loop above found at least one non-blank
                ' comment.
                .Columns(ConstantsPart2.CommentText).Hidden = Not lHasComment
            End If
        End With

        ugHistory.DataSource = dt
        ugHistory.DataBind()

        With ugHistory.DisplayLayout.Bands(0)
            ' Sizing runs after binding because PerformAutoResize measures the visible rows' data.
            .Columns(ConstantsPart2.ChangeDateText).Format = "g" 'we will use GENERAL date format since it usually shows correct date/time based on current culure regional settings
            ' Now that we have bound the grid, we can adjust column autoresize.
            .Columns(ConstantsPart2.ChangeDateText).PerformAutoResize(PerformAutoSizeType.VisibleRows, True)
            .Columns(ConstantsPart2.EditorText).PerformAutoResize(PerformAutoSizeType.VisibleRows, True)
        End With

        ' Cleared before the direct AfterSelectChange call below, otherwise that call would exit
        ' at once.
        mUpdatingGrid = False

        Dim sChanges As String = CultureUtility.GetCultureLocal(ConstantsPart2.ChangesCultureKey, ConstantsPart2.ChangesText, mUserCredentials)
        ' The last character is cut only for exactly one row, and only when the localized text
        ' equals the built-in text ignoring case. A translated text is never cut. For example, 3
        ' rows give "3" plus a space plus the text, and 1 row gives "1" plus the text less its
        ' last character.
        If (dt.Rows.Count = 1) AndAlso String.Compare(sChanges, ConstantsPart2.ChangesText, True) = 0 Then
            'for single change, strip trailing "s" at end, if any
            sChanges = sChanges.Substring(0, sChanges.Length - 1)
        End If
        Me.lblTotalChanges.Text = dt.Rows.Count & ConstantsPart2.SingleSpace & sChanges

        ' With rows, row 0 is selected and command states come from the selection logic; with
        ' none, every command is disabled.
        If ugHistory.Rows.Count > 0 Then
            ugHistory.Rows(0).Selected = True
            Me.ugHistory_AfterSelectChange(Nothing, Nothing)
        Else
            mnuRestoreData.Enabled = False
            mnuViewData.Enabled = False
            cmdRestore.Enabled = False
            cmdViewData.Enabled = False
        End If

    End Sub

    Private Sub mnuViewData_Click(ByVal Sender As System.Object, ByVal e As System.EventArgs) Handles mnuViewData.Click
        ViewHistoricalVersion()
    End Sub

    Private Sub ViewHistoricalVersion()
        ' The grid's first selected row decides the version shown.
        If ugHistory.Selected.Rows.Count = 0 Then Exit Sub

        Dim lVersion As Long
        Dim curServerCursor As Cursor

        lVersion = CInt(ugHistory.Selected.Rows(0).Cells(ConstantsPart2.VersionText).Text)

        curServerCursor = Cursor.Current  'save the current server cursor
        Try
            Cursor.Current = Cursors.WaitCursor  'change server cursor to WAIT cursor

            Dim entRec As MitaNexBase
            Dim sXML As String

            sXML = ConvertVersionToXML(lVersion)

            ' Exit Sub inside Try still runs Finally, so the cursor is restored when no XML is
            ' found.
            If sXML = "" Then Exit Sub

            'create the object and load from xml
            entRec = mApplication.GetEntityObject(mEntityName, mRecordID)

            If entRec Is Nothing = False Then
                entRec.Load(ConstantsPart2.XMLContentType & sXML)

                'show the data
                mApplication.DisplayReadOnlyObjectViewerDialog(entRec, Me)
            End If
        Finally
            Cursor.Current = curServerCursor
        End Try
    End Sub

    Private Sub mnuRestoreData_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuRestoreData.Click
        RestoreHistoricalVersion()
    End Sub

    Private Sub RestoreHistoricalVersion()
        If ugHistory.Selected.Rows.Count = 0 Then Exit Sub

        ' The delete permission is checked again here, because menu and button states alone do not
        ' stop a call.
        If mCanDelete Then
            Dim lVersion As Integer
            Dim s As String()
            ReDim s(1)
            lVersion = CInt(ugHistory.Selected.Rows(0).Cells(ConstantsPart2.VersionText).Text)
            ' s(0) carries the selected row's local change date into the confirmation message;
            ' s(1) is left empty.
            s(0) = CDate(ugHistory.Selected.Rows(0).Cells(ConstantsPart2.ChangeDateText).Text)
            If ZalleviaMessageBox.CultureMsgBox(ConstantsPart2.RecordHistoryRestoreSingleMsg, ConstantsPart2.RecordHistoryRestoreMsg, mUserCredentials, MsgBoxStyle.Question Or MsgBoxStyle.YesNo, Constants.RecordHistoryMsgBoxCaption, ConstantsPart2.RecordHistoryMsgBoxCaptionKey, s) = MsgBoxResult.Yes Then
                Dim curServerCursor As Cursor

                curServerCursor = Cursor.Current  'save the current server cursor
                Try
                    Cursor.Current = Cursors.WaitCursor  'change server cursor to WAIT cursor
                    Dim entRec As MitaNexBase
                    Dim sXML As String

                    sXML = ConvertVersionToXML(lVersion)

                    If sXML = "" Then Exit Sub

                    'create the object and load from xml
                    entRec = mApplication.GetEntityObject(mEntityName, mRecordID)

                    If entRec Is Nothing = False Then
                        entRec.Load(ConstantsPart2.XMLContentType & sXML)

                        ' Only a successful save reloads the history, which adds the new version,
                        ' and records the restored version. A failed save leaves mRestoredVersion
                        ' unchanged.
                        If entRec.Save Then  'save the record
                            ' The reload rebinds the grid and runs the selection logic again, so
                            ' command states match the new history.
                            Me.EntityRecordHistoryForm_Load(Nothing, Nothing)
                            mRestoredVersion = lVersion
                        End If
                    End If

                Finally
                    Cursor.Current = curServerCursor
                End Try


            End If
        Else
            ZalleviaMessageBox.CultureMsgBox(ConstantsPart2.RecordHistoryRestoreNotAllowedKey, ConstantsPart2.MsgPermissionNotGrantedMsg, mUserCredentials, MsgBoxStyle.Exclamation, Constants.RecordHistoryMsgBoxCaption, ConstantsPart2.RecordHistoryMsgBoxCaptionKey, Nothing)
        End If

    End Sub

    ''' <summary>
    ''' Builds a query that reads the stored XML for one version number and returns it as a scalar.
    ''' It returns an empty string when there is no result or the value is empty, and both callers
    ''' take the empty string as "nothing to show or restore".
    ''' </summary>
    Private Function ConvertVersionToXML(ByVal lVersion As Long) As String

        Dim da As New DataAction(mApplication.UserCredentials)
        Dim sSQL As String

        sSQL = ConstantsPart2.SelectCommandText & mApplication.UserCredentials.EntitiesDatabase & _
        ConstantsPart2.RecordText & ConstantsPart2.VersionText & ConstantsPart2.EqualsText & lVersion.ToString
        Dim res As Object = da.ExecuteScalar(sSQL)
        If res Is Nothing OrElse res.ToString = "" Then Return ""
        'otherwise, get the xml
        Return res.ToString()

    End Function

    Private Sub EntityRecordHistoryForm_Closing(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        ' Turns any close into DialogResult.OK once a version above 0 was restored, so the caller
        ' can read RestoredVersion without checking how the form was closed.
        If Me.DialogResult <> DialogResult.OK And mRestoredVersion > 0 Then
            Me.DialogResult = DialogResult.OK
        End If
    End Sub


    Private Sub cmdRestore_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRestore.Click
        RestoreHistoricalVersion()
    End Sub

    Private Sub cmdViewData_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdViewData.Click
        ViewHistoricalVersion()
    End Sub

    ''' <summary>
    ''' Row 0, the first history row, can never be restored. Another row can be restored only when
    ''' the user may delete, its hidden Current cell reads true and the entity allows record history
    ''' restore. View needs only a selected row.
    ''' </summary>
    Private Sub ugHistory_AfterSelectChange(ByVal sender As System.Object, ByVal e As AfterSelectChangeEventArgs) Handles ugHistory.AfterSelectChange
        If mUpdatingGrid = True Then Exit Sub

        If ugHistory.Selected.Rows.Count > 0 Then
            mnuViewData.Enabled = True
            cmdViewData.Enabled = True

            If mCanDelete = False Then
                mnuRestoreData.Enabled = False
                cmdRestore.Enabled = False
            Else
                If ugHistory.Selected.Rows(0).Index = 0 Then
                    mnuRestoreData.Enabled = False
                    cmdRestore.Enabled = False
                ElseIf CBool(ugHistory.Selected.Rows(0).Cells(ConstantsPart2.CurrentFieldName).Text) = True Then
                    If mAllowRestore = True Then
                        mnuRestoreData.Enabled = True
                        cmdRestore.Enabled = True
                    Else
                        mnuRestoreData.Enabled = False
                        cmdRestore.Enabled = False
                    End If

                Else
                    mnuRestoreData.Enabled = False
                    cmdRestore.Enabled = False
                End If
            End If
        Else
            mnuRestoreData.Enabled = False
            cmdRestore.Enabled = False
            mnuViewData.Enabled = False
            cmdViewData.Enabled = False
        End If
    End Sub

    Private Sub ugHistory_DoubleClickRow(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.DoubleClickRowEventArgs) Handles ugHistory.DoubleClickRow
        ViewHistoricalVersion()
    End Sub

    ''' <summary>
    ''' Used by Load after texts are localized. Colors are set only when credentials exist. The
    ''' Office2007 case and the default case use the same pair. Any exception is published and
    ''' swallowed, so a skinning failure leaves the form usable with its default look.
    ''' </summary>
    Protected Sub ApplySkin()
        Dim backColor As Color
        Dim backColor2 As Color

        Try
            If Not mUserCredentials Is Nothing Then
                Select Case mUserCredentials.UI.ColorScheme
                    Case ZalleviaColorScheme.Office2007
                        backColor = Color.FromArgb(227, 239, 255)
                        backColor2 = Color.White
                    Case ZalleviaColorScheme.Silver
                        backColor = Color.Gainsboro
                        backColor2 = Color.White
                    Case ZalleviaColorScheme.Black
                        backColor = Color.Silver
                        backColor2 = Color.White
                    Case Else
                        backColor = Color.FromArgb(227, 239, 255)
                        backColor2 = Color.White
                End Select

                Me.BackColor = backColor

                Me.cmdClose.BackColor = backColor
                Me.cmdRestore.BackColor = backColor
                Me.cmdViewData.BackColor = backColor

                ' backColor2 is the end color of the vertical gradients below; scroll buttons use
                ' backColor at both ends, so they stay flat.
                With Me.ugHistory.DisplayLayout.ScrollBarLook
                    .Appearance.BackColor = backColor
                    .Appearance.BackColor2 = backColor2
                    .Appearance.BackGradientStyle = Infragistics.Win.GradientStyle.Vertical
                    .ButtonAppearance.BackColor = backColor
                    .ButtonAppearance.BackColor2 = backColor
                End With

                With Me.ugHistory.DisplayLayout.Bands(0).Override.HeaderAppearance
                    .ThemedElementAlpha = Infragistics.Win.Alpha.Opaque
                    .BackColor = backColor
                    .BackColor2 = backColor2
                    .BackGradientStyle = Infragistics.Win.GradientStyle.Vertical
                End With

                With Me.ugHistory.DisplayLayout.Bands(0).Override
                    .RowSelectorAppearance.BackColor = backColor
                    .HeaderAppearance.BackColor = backColor
                    .HeaderAppearance.BackColor2 = backColor2
                    .HeaderAppearance.BackGradientStyle = Infragistics.Win.GradientStyle.Vertical
                End With

                With Me.ugHistory.DisplayLayout.SplitterBarHorizontalAppearance
                    .BackColor = backColor
                    .BackColor2 = backColor2
                    .BackGradientStyle = Infragistics.Win.GradientStyle.Vertical
                End With


            End If
        Catch ex As Exception
            ExceptionManager.Publish(ex)
        End Try

    End Sub
End Class
