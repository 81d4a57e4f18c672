Imports Zallevia.Framework.Application
Imports Zallevia.Framework.BusinessLogic
Imports Zallevia.Framework.DataServices
Imports Zallevia.Framework.ExceptionManagement

''' <summary>
''' This class is used to alert the user that the record has been modified by another
''' user and give them different options to handle the situation.  Currently, they 
''' are:
''' <list>
''' <item>Throw the changes away</item>
''' <item>Force their changes in anyways</item>
''' <item>Merge their changes with any changes that do not conflict with the other user's changes.</item>
''' </list>
''' </summary>
''' <remarks></remarks>
Partial Friend Class ConflictForm
    ''' <summary>
    ''' Initialize the component.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    Private mApp As ZalleviaApplication
    Private mo As MitaNexBase
    Private msError As String
    ''' <summary>
    ''' Stays False unless the user chooses to overwrite or a merge succeeds.
    ''' </summary>
    Private mbOverwriteChosen As Boolean = False
    Private FUserCredentials As Zallevia.Framework.DataServices.UserCredentials

    ''' <summary>
    ''' Returns true/false to indicate whether the user wants their changes applied.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property IsOverwriteChosen() As Boolean
        Get
            Return mbOverwriteChosen
        End Get
    End Property

    ''' <summary>
    ''' Set the Zallevia application and Generic Entity (with changes) for this control.
    ''' </summary>
    ''' <param name="app"></param>
    ''' <param name="o"></param>
    ''' <remarks></remarks>
    Public Sub Initialize(ByVal app As ZalleviaApplication, ByVal o As MitaNexBase)
        mApp = app
        ' Cached so messages and localization can still use the credentials.
        FUserCredentials = app.UserCredentials
        mo = o
    End Sub

    ''' <summary>
    ''' Load the conflict information so that the user 
    ''' knows where the conflict occurred.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub ConflictForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim m As Cursor = Cursor.Current

        Try
            Cursor.Current = Cursors.WaitCursor

            ' Panels are added in step order: other users' edits, then the user's own changes,
            ' then the choice.
            wizMain.AddPanel(pnlChanges)
            wizMain.AddPanel(pnlYourChanges)
            wizMain.AddPanel(pnlChoice)


            ' The panels also stretch downward, unlike the designer anchors, so they fill the
            ' wizard area as the form resizes.
            pnlYourChanges.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                        Or System.Windows.Forms.AnchorStyles.Left) _
                        Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            pnlChanges.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                        Or System.Windows.Forms.AnchorStyles.Left) _
                        Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            pnlChoice.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                        Or System.Windows.Forms.AnchorStyles.Left) _
                        Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)

            ' Localization sets the grid captions, so it runs before the grid is filled.
            Me.DoLocalization()

            'load the conflict grid
            If Not LoadConflictGrid() Then
                ' A failed audit load closes the dialog; the error itself is already published by
                ' LoadConflictGrid.
                ZalleviaMessageBox.CultureMsgBox("Zallevia Record ChangesAn error occurred while retrieving audit information.  Please see System Errors for more details.", "System ErrorsAn error occurred while retrieving audit information.  Please see System Errors for more details.", FUserCredentials, MsgBoxStyle.Information, "Zallevia Record Changes", "Zallevia Record ChangesZallevia Record Changes", Nothing)
                Me.Close()
            End If

            'load the changes from the object
            txtChanges.Text = mo.RecordChangeString
        Catch ex As Exception
            'ignore, report error
            Zallevia.Framework.ExceptionManagement.ExceptionManager.Publish(ex)
        Finally
            ' The previous cursor is restored even when loading throws.
            Cursor.Current = m
        End Try
    End Sub

    Private Sub DoLocalization()
        ' Without an application or credentials, the designer's English text is kept.
        If Not mApp Is Nothing Then
            If Not mApp.UserCredentials Is Nothing Then
                ' Credentials are normally cached by Initialize; this covers the case where they
                ' were not.
                If FUserCredentials Is Nothing Then FUserCredentials = mApp.UserCredentials
                Label3.Text = CultureUtility.GetCultureLocal("Zallevia Record ChangesBelow are the changes you attempted to make to the record:", "Below are the changes you attempted to make to the record:", FUserCredentials)
                Label2.Text = CultureUtility.GetCultureLocal("Zallevia Record ChangesPlease select from the following options:", "Please select from the following options:", FUserCredentials)
                optChoiceChangeNoConflict.Text = CultureUtility.GetCultureLocal("Zallevia Record ChangesApply my changes where the other user's changes do not conflict with my changes", "Apply my changes where the other user's changes do not conflict with my changes", FUserCredentials)
                optChoiceYouWin.Text = CultureUtility.GetCultureLocal("Zallevia Record ChangesI want my changes applied even if it results in overwriting someone else's changes", "I want my changes applied even if it results in overwriting someone else's changes", FUserCredentials)
                optChoiceNoChange.Text = CultureUtility.GetCultureLocal("Zallevia Record ChangesI do not want to make my changes if it will result in overwriting someone else's changes", "I do not want to make my changes if it will result in overwriting someone else's changes", FUserCredentials)
                Label1.Text = CultureUtility.GetCultureLocal("Zallevia Record ChangesThe record you are attempting to update has been modified by another user since you started making changes.  Please review the changes other users have made to the record below:", "The record you are attempting to update has been modified by another user since you started making changes.  Please review the changes other users have made to the record below:", _
                    FUserCredentials)
                Me.Text = CultureUtility.GetCultureLocal("Zallevia Record ChangesZallevia Record Changes", "Zallevia Record Changes", FUserCredentials)
                wizMain.DoLocalization(FUserCredentials)
                ' Column 0 is the fixed column; columns 1 to 4 come from the ColumnInfo resource.
                ' LoadConflictGrid fills them by these same column names.
                flexConflict.Cols(1).Caption = CultureUtility.GetCultureLocal("Zallevia Record ChangesDate Modified", "Date Modified", FUserCredentials)
                flexConflict.Cols(2).Caption = CultureUtility.GetCultureLocal("Zallevia Record ChangesModified By", "Modified By", FUserCredentials)
                flexConflict.Cols(3).Caption = CultureUtility.GetCultureLocal("Zallevia Record ChangesType of Change", "Type of Change", FUserCredentials)
                flexConflict.Cols(4).Caption = CultureUtility.GetCultureLocal("Zallevia Record ChangesDetails", "Details", FUserCredentials)
            End If
        End If
    End Sub

    Private Function LoadConflictGrid() As Boolean
        Dim dt As DataTable = Nothing
        Dim dr As DataRow
        Dim sSQL As String

        'get the change records for this record
        Dim oDA As New DataAction(mApp.UserCredentials)
        Try
            ' Only audit rows for this entity, record and current record version are listed,
            ' newest first.
            sSQL = "SELECT ModifiedBy,DateModified,TypeOfChange,Details FROM " & _
                mApp.UserCredentials.EntitiesDatabase & ".dbo.vwAudits WHERE EntityID=" & mo.EntityID.ToString & _
                " AND RecordID=" & mo.RecordID.ToString & _
                " AND RecordVersion = " & mo.GetRecordVersion.ToString & _
                " ORDER BY DateModified DESC"
            ' The cache is bypassed so edits saved since the record was loaded are returned.
            dt = oDA.GetDataTable(sSQL, IZalleviaDataAction.DSLCacheSetting.BypassCache)

            ' Keeps only the header row, clearing rows from any earlier load.
            flexConflict.Rows.Count = 1

            For Each dr In dt.Rows
                With flexConflict.Rows.Add()
                    ' DateModified is treated as UTC and shown in local time. For example, 14:00
                    ' UTC shows as 09:00 at UTC-5.
                    dr("DateModified") = TimeZone.CurrentTimeZone.ToLocalTime(CDate(dr("DateModified")))
                    .Item("DateModified") = dr("DateModified")
                    .Item("ModifiedBy") = dr("ModifiedBy")
                    .Item("TypeOfChange") = dr("TypeOfChange")
                    .Item("Details") = dr("Details")
                    ' Rows are 60 pixels tall instead of the default 18, leaving room for longer
                    ' detail text.
                    .Height = 60
                End With

            Next
            Return True
        Catch ex As Exception
            'Handle gracefully if something goes wrong here. Just log it
            ExceptionManager.Publish(ex)
            Return False
        Finally
            If dt IsNot Nothing Then
                dt.Dispose()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Handle the finish button being pressed.
    ''' </summary>
    ''' <param name="bCancel"></param>
    ''' <remarks></remarks>
    Private Sub wizMain_BeforeFinish(ByRef bCancel As Boolean) Handles wizMain.BeforeFinish
        'record the option the user selected
        If optChoiceYouWin.Checked Then
            mbOverwriteChosen = True
            Return
        ElseIf optChoiceNoChange.Checked Then
            mbOverwriteChosen = False
            Return
        End If

        'if selected option is to apply changes if there are no conflicts
        Dim nInfo As EntityInfo = mApp.Entity(mo.EntityName)
        ' Merging clears and rebuilds subtype records, so it runs only when the entity grants
        ' Delete permission; otherwise finishing is cancelled and the dialog stays open.
        If nInfo.GetPermissions().Delete = EntityPermissionType.True Then
            If Not ApplyChanges() Then
                ' Keeps the wizard open after a failed merge so the user can pick another option.
                bCancel = True
                ZalleviaMessageBox.CultureMsgBox("Zallevia Record ChangesAn error occurred while applying changes.  Please see System Errors for more details.", "System ErrorsAn error occurred while applying changes.  Please see System Errors for more details.", FUserCredentials, MsgBoxStyle.OkOnly Or MsgBoxStyle.Critical, "Zallevia Record Changes", "Zallevia Record ChangesZallevia Record Changes", Nothing)
            Else
                ' A successful merge also reports overwrite, so the caller saves the merged
                ' record.
                mbOverwriteChosen = True
            End If
        Else
            bCancel = True
            ZalleviaMessageBox.CultureMsgBox("Zallevia Record ChangesAn error occurred while retrieving permissions.  Please see System Errors for more details.", "System ErrorsAn unexpected error occurred since you do not have access permissions to verify the conflicts.  Please contact your administrator for access to the record.", FUserCredentials, MsgBoxStyle.Information, "", "", Nothing)
        End If
    End Sub

    Private Sub wizMain_BeforeCancel(ByRef bCancel As Boolean) Handles wizMain.BeforeCancel
        ' Cancelling always means the user's changes are not forced in.
        mbOverwriteChosen = False
    End Sub

    Private Sub wizMain_BeforeNext(ByRef bCancel As Boolean) Handles wizMain.BeforeNext
    End Sub

    ''' <summary>
    ''' Reload the record.  Then loop through the current record and apply the stored values
    ''' to every field and subtype that the user has not changed.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function ApplyChanges() As Boolean
        Dim bSuccess As Boolean
        Dim oTemp As MitaNexBase
        Dim oTemp2 As MitaNexBase = Nothing

        Try
            'copy the contents of the current record to a new one
            oTemp2 = mApp.GetEntityObject(mo.EntityName, -1)
            Try
                oTemp2.Clone(mo, False)
            Catch ex As System.Exception
                Dim cEx As New MitaNexException("Error cloning entity: " & ex.Message, ex)
                ExceptionManager.Publish(ex)
                oTemp2 = Nothing
            End Try

            'load a fresh copy of the record
            msError = "Could not get entity objectError constructing record: "

            oTemp = mApp.GetEntityObject(mo.EntityName, mo.RecordID)

            'at this point, loop through the fields in the object
            'that aren't dirty.  If they are dirty, leave them alone.
            'if they aren't, apply any changed values to the object
            msError = msError & "Error restoring original field values: "
            Dim f As ZalleviaDataFieldBase
            For Each f In mo.Fields
                With f
                    ' A field the user did not touch takes the stored value, which may hold
                    ' another user's edit. A field both users changed keeps the user's value.
                    If Not .IsDirty Then
                        mo.SetValue(.Name, oTemp.GetValue(.Name))
                    End If
                End With
            Next

            'loop through the subtypes for this record
            msError = msError & "Error reconciling subtype records: "
            bSuccess = True
            Dim s As ZalleviaSubTypeBase
            For Each s In mo.SubTypes
                'if it is dirty, leave it alone, otherwise apply changes recursively
                With s
                    ' A dirty subtype is kept whole. A clean one is replaced by the stored
                    ' records. A failure marks the merge failed, but the remaining subtypes are
                    ' still processed.
                    If .IsDirty Then
                    ElseIf Not ResolveChanges(s, oTemp.SubTypes(s.Name)) Then
                        bSuccess = False
                    End If
                End With
            Next
        Catch ex As Exception
            ExceptionManager.Publish(ex)
            bSuccess = False
        Finally
            ' On any failure, the record is restored from the snapshot, so the user's edits are
            ' not left half merged.
            If Not bSuccess Then
                'restore the record to the state it was in before we started
                If Not oTemp2 Is Nothing Then
                    Try
                        mo.Clone(oTemp2)
                        Dim oEx As New Exception("An unexpected error occurred attempting to reinstate your modified fields on the record.")
                        ExceptionManager.Publish(oEx)
                    Catch ex As System.Exception
                        Dim cEx As New MitaNexException("Error cloning entity: " & ex.Message, ex)
                        ExceptionManager.Publish(cEx)
                    End Try
                End If
                Dim e As New Exception("An unexpected error occurred while checking for conflicting changes for record: " & msError)
                ExceptionManager.Publish(e)
            End If
        End Try
        Return bSuccess
    End Function

    ''' <summary>
    ''' oA1 is emptied and rebuilt from oA2, copying every field by name. Subtypes are then matched
    ''' by name and handled recursively. Any existing records in oA1 are lost.
    ''' </summary>
    Private Function ResolveChanges(ByVal oA1 As ZalleviaSubTypeBase, ByVal oA2 As ZalleviaSubTypeBase) As Boolean
        'given an original and final subtype record, copy the records of the final one
        'onto the original and reconcile their subtypes recursively.

        Dim bReturn As Boolean
        Dim obj As MitaNexBase
        Dim sError As String = Nothing

        Try
            ' Each nested subtype adds its name to msError, building a path such as parent then
            ' child.
            msError = msError & "        " & oA2.Name & ":      "
            bReturn = True

            'copy the records in the final subtype onto the current object
            oA1.Clear()
            sError = CultureUtility.GetCultureLocal("Zallevia Record ChangesAn unknown error occurred attempting to copy subtypes: ", "An unknown error occurred attempting to copy subtypes: ", FUserCredentials)
            Dim obj2 As MitaNexBase
            For Each obj2 In oA2
                obj = oA1.Add
                For Each fld As ZalleviaDataFieldBase In obj2.Fields
                    obj.SetValue(fld.Name, fld.Value)
                Next

                sError = CultureUtility.GetCultureLocal("Zallevia Record ChangesError occurring in new record subtypeerror occurring in obj.Compare routine.", "error occurring in new record subtypeerror occurring in obj.Compare routine.", FUserCredentials)
                'reconcile the subtypes of the copied record
                For Each s As ZalleviaSubTypeBase In obj2.SubTypes
                    ' AndAlso skips the remaining recursive calls once one has failed.
                    bReturn = bReturn AndAlso ResolveChanges(obj.SubTypes(s.Name), s)
                Next
            Next
            Return bReturn

        Catch ex As Exception
            msError = msError & "   addresses    " & oA2.Name & _
                "   description recursion    " & _
                sError & _
                " = " & ex.Message & "   conclusion"
            Dim cEx As New MitaNexException(msError, ex)
            ExceptionManager.Publish(cEx)
            Return False
        End Try
    End Function


End Class
