' Shows the properties of one entity definition, identified by a record ID, in a tabbed Windows
' Forms dialog whose tabs are filled from queries against the entities database. Config must be
' called before the form loads, because it stores the application object, the user credentials and
' the database name that every query builds its SQL from, and it also localizes the captions. On
' Load, LoadEntityProperties reads the entity's name, description and table name, and LoadGeneral
' then uses that table name to count records and show size figures. Tab-change handlers call
' per-tab loaders, each guarded by a Boolean flag so that it loads once. UnDeleteRecord restores a
' deleted record by saving a placeholder record first and then calling stored procedures.
Imports Zallevia.Framework.BusinessLogic
Imports Zallevia.Framework.BusinessLogic.GenericEntity
Imports Zallevia.Framework.DataServices

Imports Infragistics.Win.UltraWinDataSource
Imports Infragistics.Win.UltraWinTabControl

Public Class EntityPropertiesForm

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Sets the fixed captions through CultureUtility.GetCultureLocal, passing a lookup key, a
    ''' fallback text and the credentials. Then, once per form instance and only when credentials
    ''' exist, it translates every tab caption and every grid column header in place, using the
    ''' current text as the key and the culture ID as the second argument.
    ''' </summary>
    Private Sub SetAppLocalizedStrings()
        ' This is placeholder text; LoadEntityProperties overwrites it with the entity's display
        ' name.
        Me.lnklblService.Text = CultureUtility.GetCultureLocal("*If you are a sysadmin, click to view the Entity Record*" & vbCrLf & "The entity description here.", "The Description Here ", mUCred)
        ' LoadEntityProperties replaces this text whenever the Description column is not null.
        Me.txtDescription.Text = CultureUtility.GetCultureLocal("The Activity tab allows you to view the transactions that have been performed while " & _
          "accessing this entity. Certain entities may provide a variety of ways in which " & _
          "to view data which is shown under the Activity tab.", "The Activity tab allows you to view the transactions that have been performed while " & _
          "accessing this entity. Certain entities may provide a variety of ways in which " & _
          "to view data which is shown under the Activity tab.", mUCred)
        Me.lblContainsDisplay.Text = CultureUtility.GetCultureLocal("Contains", "Contains", mUCred)
        Me.lblSizeDisplay.Text = CultureUtility.GetCultureLocal("Size", "Size", mUCred)
        Me.cmdRefresh.Text = CultureUtility.GetCultureLocal("Refresh", "Refresh", mUCred)
        Me.cmdClose.Text = CultureUtility.GetCultureLocal("Close", "Close", mUCred)
        Me.Text = CultureUtility.GetCultureLocal("Entity Properties", "Entity Properties", mUCred)
        Me.tabRecentDetail.Tab.Text = CultureUtility.GetCultureLocal("Detail", "Detail", mUCred)
        Me.tabByUser.Tab.Text = CultureUtility.GetCultureLocal("By User", "By User", mUCred)
        Me.tabByDate.Tab.Text = CultureUtility.GetCultureLocal("By Date", "By Date", mUCred)

        ' The flag stops a second pass. The loops feed each current caption back in as the lookup
        ' key, so a repeat run would look up strings that are already translated.
        If (Not IsNothing(mUCred)) And (Not mbInizSetCultureStrings) Then
            Dim uTab As UltraTab
            Dim intDetailBand As Integer
            Dim intDetailColumn As Integer
            Dim intFieldsBand As Integer
            Dim intFieldsColumn As Integer
            Dim intDeletedBand As Integer
            Dim intDeletedColumn As Integer
            For Each uTab In Me.tabPanel.Tabs
                uTab.Text = CultureUtility.GetCultureLocal(uTab.Text, mUCred.CultureID, mUCred)
            Next

            ' The nested band and column loops reach every header of the hierarchical grid,
            ' including child bands. The same pattern is repeated for ugFields and ugDeleted.
            For intDetailBand = 0 To Me.ugDetail.DisplayLayout.Bands.Count - 1
                For intDetailColumn = 0 To Me.ugDetail.DisplayLayout.Bands(intDetailBand).Columns.Count - 1
                    Me.ugDetail.DisplayLayout.Bands(intDetailBand).Columns(intDetailColumn).Header.Caption = CultureUtility.GetCultureLocal(Me.ugDetail.DisplayLayout.Bands(intDetailBand).Columns(intDetailColumn).Header.Caption, mUCred.CultureID, mUCred)
                Next
            Next

            For intFieldsBand = 0 To Me.ugFields.DisplayLayout.Bands.Count - 1
                For intFieldsColumn = 0 To Me.ugFields.DisplayLayout.Bands(intFieldsBand).Columns.Count - 1
                    Me.ugFields.DisplayLayout.Bands(intFieldsBand).Columns(intFieldsColumn).Header.Caption = CultureUtility.GetCultureLocal(Me.ugFields.DisplayLayout.Bands(intFieldsBand).Columns(intFieldsColumn).Header.Caption, mUCred.CultureID, mUCred)
                Next
            Next

            For intDeletedBand = 0 To Me.ugDeleted.DisplayLayout.Bands.Count - 1
                For intDeletedColumn = 0 To Me.ugDeleted.DisplayLayout.Bands(intDeletedBand).Columns.Count - 1
                    Me.ugDeleted.DisplayLayout.Bands(intDeletedBand).Columns(intDeletedColumn).Header.Caption = CultureUtility.GetCultureLocal(Me.ugDeleted.DisplayLayout.Bands(intDeletedBand).Columns(intDeletedColumn).Header.Caption, mUCred.CultureID, mUCred)
                Next
            Next

            mbInizSetCultureStrings = True
        End If

    End Sub

    ''' <summary>
    ''' ID of the entity definition row. Almost every query here uses it as the WHERE value.
    ''' </summary>
    Dim mlngRecordID As Long
    Dim mstrEntityUN As String
    ''' <summary>
    ''' Taken from the EntityDocumentID column. LoadGeneral uses it as the object name in its
    ''' COUNT(*) query.
    ''' </summary>
    Dim mstrEntity As String
    Dim mlngRecordcount As Long
    Dim mlngSubTypeRecordCount As Long
    Dim mlngSize As Long
    Dim mstrTypeDField As String
    Dim mobjthread As Object = New Object
    ''' <summary>
    ''' Database name used as the first part of the three-part object names in every query.
    ''' </summary>
    Dim entitiesDB As String
    Dim mApp As ValroVan
    Dim mUCred As Zallevia.Framework.DataServices.UserCredentials
    ''' <summary>
    ''' Each lazy loader tests its flag and sets it after loading, so reselecting a tab does not
    ''' query again. Refresh does not reset these flags.
    ''' </summary>
    Dim mbDeleteOpened As Boolean
    Dim mbDetailOpened As Boolean
    Dim mbFieldsOpened As Boolean
    Dim mbDateOpened As Boolean
    Dim mbUserOpened As Boolean
    Dim mbActivityOpened As Boolean
    ''' <summary>
    ''' Set by LoadDeletedValues from the entity's delete permission.
    ''' </summary>
    Dim mbAllowUndelete As Boolean
    Dim mbInizSetCultureStrings As Boolean = False

    ''' <summary>
    ''' Must run before the form is shown, because Load reads mApp and entitiesDB. The null check
    ''' only guards mUCred; LoadBrandIcon and EntitiesDatabase are read from ValroVan without a
    ''' check, so the argument is required.
    ''' </summary>
    Public Sub Config(ByVal ValroVan As ValroVan, ByVal EntityID As Long)

        mApp = ValroVan
        If Not IsNothing(mApp) Then
            mUCred = mApp.UserCredentials
        End If
        mApp.LoadBrandIcon(Me, "")

        mlngRecordID = EntityID

        entitiesDB = ValroVan.UserCredentials.EntitiesDatabase

        ' Runs after mUCred is assigned so that the one-time translation of tabs and grid headers
        ' is not skipped.
        Call SetAppLocalizedStrings()

    End Sub

    ''' <summary>
    ''' Only the General tab figures are reloaded. The lazily loaded tabs keep their data because
    ''' their flags stay set.
    ''' </summary>
    Private Sub cmdRefresh_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRefresh.Click
        Call LoadGeneral()
    End Sub

    Private Sub ugDeleted_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ugDeleted.DoubleClick
        Dim ugrRow As Infragistics.Win.UltraWinGrid.UltraGridRow
        ugrRow = ugDeleted.ActiveRow
    End Sub

    ''' <summary>
    ''' Reads the entity row by ID and bypasses the data service cache so the values are current.
    ''' Nothing changes unless exactly one row comes back, and each column is copied only when it is
    ''' not null. Otherwise the field keeps its earlier value, which is Nothing for the strings on
    ''' first load.
    ''' </summary>
    Private Sub LoadEntityProperties()
        Dim datAction As DataAction = New DataAction(mApp.UserCredentials)
        Dim tblEntity As DataTable
        Dim strSQL As String

        strSQL = "SELECT ae.Name, ae.Description, ae.EntityDocumentID, ae.UserName FROM " & entitiesDB & _
                ".dbo.vwZalleviaEntity ae WHERE ae.ID = " & CStr(mlngRecordID)

        tblEntity = datAction.GetDataTable(strSQL, IZalleviaDataAction.DSLCacheSetting.BypassDSLCache)

        If Not tblEntity Is Nothing Then
            If tblEntity.Rows.Count = 1 Then
                ' GetTypeCode of the value's runtime type is DBNull for a null column. Testing it
                ' first keeps CStr from being applied to DBNull.
                If System.Type.GetTypeCode(tblEntity.Rows(0).Item("Name").GetType) <> TypeCode.DBNull Then
                    mstrEntityUN = CStr(tblEntity.Rows(0).Item("Name")).Trim()
                End If
                ' Both branches show the display name from the application's entity lookup. For
                ' non-sysadmins the link is disabled, so lnklblService_Click cannot open the
                ' entity record.
                If mApp.UserCredentials.SysAdminUser Then
                    Me.lnklblService.Text = mApp(mstrEntityUN).DisplayNameWCulture
                Else
                    Me.lnklblService.Text = mApp(mstrEntityUN).DisplayNameWCulture
                    Me.lnklblService.Enabled = False
                End If
                If System.Type.GetTypeCode(tblEntity.Rows(0).Item("Description").GetType) <> TypeCode.DBNull Then
                    Me.txtDescription.Text = CStr(tblEntity.Rows(0).Item("Description")).Trim()
                End If
                If System.Type.GetTypeCode(tblEntity.Rows(0).Item("EntityDocumentID").GetType) <> TypeCode.DBNull Then
                    ' This value becomes the table that LoadGeneral counts, so LoadGeneral must
                    ' run after this method, as the Load handler arranges.
                    mstrEntity = CStr(tblEntity.Rows(0).Item("EntityDocumentID")).Trim()
                End If
                If System.Type.GetTypeCode(tblEntity.Rows(0).Item("UserName").GetType) <> TypeCode.DBNull Then
                    mstrTypeDField = CStr(tblEntity.Rows(0).Item("UserName")).Trim()
                End If

            End If
        End If

    End Sub


    ''' <summary>
    ''' Fills the General tab with two sets of figures. One is a row count from the entity's table;
    ''' the other is a record count and a size from a stored procedure. Both are formatted with
    ''' thousands separators and localized units. The wait cursor is set and restored only while the
    ''' form is visible; during Load it is not yet visible, and Load manages the cursor itself.
    ''' </summary>
    Private Sub LoadGeneral()
        Dim datAction As DataAction = New DataAction(mApp.UserCredentials)
        Dim tblCounts As DataTable
        Dim objCursor As System.Windows.Forms.Cursor = Me.Cursor
        If Me.Visible Then
            Me.Cursor = Cursors.WaitCursor
        End If
        Dim obj As Object
        Dim strSQL As String = "SELECT COUNT(*) FROM " & entitiesDB & "." & "dbo" & "." & mstrEntity
        obj = datAction.ExecuteScalar(strSQL, IZalleviaDataAction.DSLCacheSetting.BypassDSLCache)
        If Not obj Is Nothing Then
            mlngRecordcount = CLng(obj)
            ' The plural form is used unless the count is exactly one. The "#,###,##0" pattern
            ' forces one digit, so 0 shows "0 Records", 1250 shows "1,250 Records" and 1 takes the
            ' else branch to show "1 Record".
            If mlngRecordcount > 1 Or mlngRecordcount = 0 Then
                Me.lblSize.Text = Format(mlngRecordcount, "#,###,##0") + " " + CultureUtility.GetCultureLocal("*Localize: Entity Properties Name lbl", "Records", mUCred)
            Else
                Me.lblSize.Text = Format(mlngRecordcount, "#,###,###") + " " + CultureUtility.GetCultureLocal("*Localize: Entity Properties Name lbl", "Record", mUCred)
            End If
        End If

        ' Calls the stored procedure by name with the ID as a positional argument. From its single
        ' row, column 0 is taken as the contained-record count and column 1 as the size the labels
        ' call Kbytes.
        strSQL = entitiesDB & "." & "dbo" & "." & "spdsvEntityProperty " & CStr(mlngRecordID)
        tblCounts = datAction.GetDataTable(strSQL, IZalleviaDataAction.DSLCacheSetting.BypassDSLCache)
        If Not tblCounts Is Nothing Then
            If tblCounts.Rows.Count = 1 Then

                ' Columns are read by position, so the procedure's column order matters. A null
                ' leaves the previous value from an earlier refresh in place.
                If System.Type.GetTypeCode(tblCounts.Rows(0).Item(0).GetType) <> TypeCode.DBNull Then
                    mlngSubTypeRecordCount = CLng(tblCounts.Rows(0).Item(0))
                End If
                If System.Type.GetTypeCode(tblCounts.Rows(0).Item(1).GetType) <> TypeCode.DBNull Then
                    mlngSize = CLng(tblCounts.Rows(0).Item(1))
                End If
                ' A positive count, for example 3, reads "3 Records". A count of zero or below
                ' shows "Records deleted" instead.
                If mlngSubTypeRecordCount > 0 Then
                    If mlngSubTypeRecordCount > 1 Or mlngSubTypeRecordCount = 0 Then
                        Me.lblContains.Text = Format(mlngSubTypeRecordCount, "#,###,###") + " " + CultureUtility.GetCultureLocal("*Localize: Entity Properties Name lbl", "Records", mUCred)
                    Else
                        Me.lblContains.Text = Format(mlngSubTypeRecordCount, "#,###,###") + " " + CultureUtility.GetCultureLocal("*Localize: Entity Properties Name lbl", "Record", mUCred)
                    End If
                Else
                    Me.lblContains.Text = CultureUtility.GetCultureLocal("*Localize: Record Deleted lbl", "Records deleted", mUCred)
                End If

                ' The size text is appended to lblContains, not lblSize. A count of 3 with a size
                ' of 12 gives "3 Records 12 Kbytes deleted".
                If mlngSize > 0 Then
                    If mlngSize > 1 Or mlngSize = 0 Then
                        Me.lblContains.Text = Me.lblContains.Text & " " & Format(mlngSize, "#,###,###") + " " + CultureUtility.GetCultureLocal("*Localize: Entity properties lblSizeDeleted lbl", "Kbytes deleted", mUCred)
                    Else
                        Me.lblContains.Text = Me.lblContains.Text & " " & Format(mlngSize, "#,###,###") + " " + CultureUtility.GetCultureLocal("*Localize: Entity properties lblSizeDeleted lbl", "Kbyte deleted", mUCred)
                    End If
                Else
                    Me.lblContains.Text = Me.lblContains.Text + " " & CultureUtility.GetCultureLocal("*Localize: Size Deleted lbl", "Size deleted", mUCred)
                End If
            End If
        End If
        If Me.Visible Then
            Me.Cursor = objCursor
        End If
    End Sub

    Private Sub ugByDate_DoubleClick()

    End Sub

    ''' <summary>
    ''' After a Yes/No confirmation, creates a new entity object (record ID -1) and fills each
    ''' required field that is empty or "?" with a placeholder so it can be saved. It saves that
    ''' object to get a new record ID and has a stored procedure move the deleted record onto it. It
    ''' then finds the deletion key with GetCompID, loads the entity by that key and saves again.
    ''' Each failed step raises an error with Err.Raise, and answering No still returns True.
    ''' </summary>
    Private Function UnDeleteRecord(ByVal lngRecord As Long) As Boolean
        Dim i As Integer
        Dim respond As Integer
        Dim lngDeleteRecord As Long
        Dim Fld As ZalleviaDataFieldBase
        Dim Ent As MitaNexBase
        Dim objCursor As System.Windows.Forms.Cursor = Me.Cursor
        Me.Cursor = Cursors.WaitCursor
        Dim strDataType As String
        Dim strSQl As String
        Dim strCompID As String
        Dim strArguments(0) As String

        ' The record number is passed as the argument for the localized confirmation text.
        strArguments(0) = CStr(lngRecord)

        respond = ZalleviaMessageBox.CultureMsgBox("Are you sure you want to Undelete this record ?", _
                                         "Are you sure you want to Undelete this record?", mUCred, MsgBoxStyle.YesNo Or MsgBoxStyle.Question, "Undelete Record", "Are you sure you want to Undelete this" & "Entity" & "record", _
                                           strArguments)

        If respond = MsgBoxResult.Yes Then

            Ent = mApp.GetEntityObject(mstrEntityUN, -1)
            If Ent Is Nothing Then
                Err.Raise(-2147217273, , "Error retrieving current Entity record.")
            End If

            Dim datAction As DataAction = New DataAction(mApp.UserCredentials)

            ' Ent.Fields is indexed from 1 through Count.
            For i = 1 To Ent.Fields.Count

                Fld = Ent.Fields(i)
                With Fld
                    ' Placeholders depend on the SQL type. Linked fields take a value from the
                    ' linked entity through a stored procedure, or "?" unless exactly one row
                    ' returns. Text types get the current date-time as a string and date types get
                    ' Now. Numeric and binary types get "?" plus the current second, for example
                    ' "?42". Any other type stays empty.
                    If .IsRequired And ((CStr(.Value) = "") Or (CStr(.Value) = "?")) Then

                        strDataType = LCase(.SQLDataType)

                        If (.LinkedEntity <> "") AndAlso (.LinkedEntityField <> "") _
                            Then
                            ' Single quotes are doubled in the names placed inside the SQL string
                            ' literals.
                            strSQl = "EXEC " & entitiesDB & _
                                        ".dbo.spGetLinkedFieldValue @Entity='" & _
                                        Replace(.LinkedEntity, "'", "''") & _
                                        "',@Field='" & _
                                        Replace(.LinkedEntityField, "'", "''") & _
                                        "'"
                            Dim tblRecord As DataTable = datAction.GetDataTable(strSQl)

                            If tblRecord Is Nothing Then
                                Fld.SetValue("?")
                            ElseIf tblRecord.Rows.Count <> 1 Then
                                Fld.SetValue("?")
                            Else
                                Fld.SetValue("" & CStr(tblRecord.Rows(0).Item(0)))
                            End If
                        ElseIf strDataType = "varchar" Or _
                            strDataType = "char" Or _
                            strDataType = "nvarchar" Or _
                            strDataType = "text" Or _
                            strDataType = "ntext" Or _
                            strDataType = "nchar" Or _
                            strDataType = "long char data" Or _
                            strDataType = "long nvarchar data" _
                            Then
                            Fld.SetValue(CStr(Now))
                        ElseIf strDataType = "datetime" Or _
                            strDataType = "smalldatetime" _
                            Then
                            Fld.SetValue(Now)
                        ElseIf strDataType = "int" Or _
                            strDataType = "tinyint" Or _
                            strDataType = "smallint" Or _
                            strDataType = "bigint" Or _
                            strDataType = "numeric" Or _
                            strDataType = "decimal" Or _
                            strDataType = "real" Or _
                            strDataType = "float" Or _
                            strDataType = "money" Or _
                            strDataType = "smallmoney" Or _
                            strDataType = "binary" _
                            Then
                            Fld.SetValue("?" & CStr(Second(Now)))
                        End If
                    End If
                End With
            Next

            ' Saving assigns the placeholder record its ID, which is read into lngDeleteRecord
            ' below.
            If Ent.Save = False Then
                Err.Raise(-2147217271, , "Error occurred saving the current Entity record.")
            End If

            lngDeleteRecord = Ent.RecordID
            ' @NewRecordID is the placeholder record just saved, and @RecordID is the deleted
            ' record number passed in.
            strSQl = "EXEC " & entitiesDB & ".dbo.spUndeleteEntityRecord @Entity='" & Replace(mstrEntityUN, "'", "''") & "',@NewRecordID=" & CStr(lngDeleteRecord) & ",@RecordID=" & CStr(lngRecord)

            ' Zero affected rows counts as failure.
            If datAction.ExecuteNonQuery(strSQl) = 0 Then
                Err.Raise(-2147217270, , "Error occurred updating the current Entity record.")
            End If

            ' GetCompID returns an empty string unless exactly one deletion row matches this
            ' record.
            strCompID = GetCompID(lngRecord)

            If strCompID = "" Then
                Err.Raise(-2147217272, , "Error occurred retrieving record ID of the current Entity record.")
            End If

            Ent = mApp.GetEntityObject(mstrEntityUN, lngRecord)
            If Ent Is Nothing Then
                Err.Raise(-2147217273, , "Error retrieving current Entity record.")
            End If

            ' The argument is a condition fragment of the form " = key", so the entity loads by
            ' the deletion key before the second Save.
            Ent.Load(" = " & strCompID)

            If Ent.Save = False Then
                Err.Raise(-2147217271, , "Error occurred saving the current Entity record.")
            End If
        End If

        UnDeleteRecord = True
        Me.Cursor = objCursor
    End Function

    ''' <summary>
    ''' Builds a query on the deletion log for this entity and record. It returns the Key column
    ''' only when exactly one row comes back; if the table is Nothing or has zero or several rows,
    ''' it returns "".
    ''' </summary>
    Private Function GetCompID(ByVal lngRecord As Long) As String
        Dim datAction As DataAction = New DataAction(mApp.UserCredentials)
        Dim tblRecord As DataTable
        Dim objCursor As System.Windows.Forms.Cursor = Me.Cursor
        Dim str As String = "SELECT * FROM " + entitiesDB + "." + "dbo" + "." + "vwEntityDeletions WHERE EntityID=" + mlngRecordID.ToString + _
                            " AND RecordID=" + lngRecord.ToString + " ORDER BY ID DESC"

        tblRecord = datAction.GetDataTable(str)

        If Not tblRecord Is Nothing Then
            If tblRecord.Rows.Count = 1 Then
                GetCompID = CStr(tblRecord.Rows(0).Item("Key"))
            Else
                GetCompID = ""
            End If
        Else
            GetCompID = ""
        End If


    End Function

    ''' <summary>
    ''' The order matters. The layout is sized first, then the entity properties set mstrEntity, and
    ''' then the General counts use it. Activity sub-tabs 1 and 2 start out disabled.
    ''' </summary>
    Private Sub EntityPropertiesForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim objCursor As System.Windows.Forms.Cursor = Me.Cursor
        Me.Cursor = Cursors.WaitCursor
        Me.tabActivity.Tabs(1).Enabled = False
        Me.tabActivity.Tabs(2).Enabled = False
        ' The Resize handler is called directly so that tabPanel has its height before the form is
        ' first shown.
        Me.EntityPropertiesForm_Resize(sender, e)
        Me.LoadEntityProperties()
        Me.LoadGeneral()
        Me.Cursor = objCursor
    End Sub

    ''' <summary>
    ''' Loads this entity's activity rows into udDetail once, replacing any rows already there.
    ''' </summary>
    Private Sub LoadRecentDetailValues()
        If Not mbDetailOpened Then
            Dim datAction As DataAction = New DataAction(mApp.UserCredentials)
            Dim tblEntity As DataTable
            Dim strSQL As String

            ' This tests tabPanel's TabIndex, its tab-order position, not the selected tab. When
            ' it is zero or below, the method exits without setting the flag, so a later call
            ' tries again.
            If Me.tabPanel.TabIndex <= 0 Then
                Exit Sub
            End If

            strSQL = "SELECT " & _
                        "Date" & _
                        "," & _
                        "[User]" & _
                        "," & _
                        "EntityRecordNUM" & _
                        "," & _
                        "EntityActivitytType" & _
                        " FROM " & entitiesDB & "." & "dbo" & "." & "vwZalleviaEntityActivity WHERE " & "EntityRecordNUM" & "=" & mlngRecordID.ToString

            tblEntity = datAction.GetDataTable(strSQL)
            strSQL = ""

            Dim drEntity As DataRow
            Dim drRowEntity As UltraDataRow

            udDetail.Rows.Clear()

            If Not tblEntity Is Nothing Then

                For Each drEntity In tblEntity.Rows
                    drRowEntity = udDetail.Rows.Add
                    ' ToLocalTime treats values of unspecified kind as UTC, so stored times are
                    ' shown converted to the local zone as a string.
                    drRowEntity(0) = CDate(drEntity.Item("Date")).ToLocalTime().ToString
                    drRowEntity(1) = drEntity.Item("User")
                    drRowEntity(2) = drEntity.Item("EntityRecordNUM")
                    drRowEntity(3) = drEntity.Item("EntityActivitytType")
                Next drEntity
            End If
            mbDetailOpened = True
        End If
    End Sub

    Private Sub LoadRecentUserValues()
        If Not mbUserOpened Then
            mbUserOpened = True
        End If
    End Sub

    Private Sub LoadRecentDateValues()
        If Not mbDateOpened Then
            mbDateOpened = True
        End If
    End Sub

    ''' <summary>
    ''' Uses the same columns as LoadRecentDetailValues but reads the per-user activity view. It
    ''' also clears and fills udDetail, so whichever loader runs last decides what that grid shows.
    ''' </summary>
    Private Sub LoadRecentActivityValues()
        If Not mbActivityOpened Then
            Dim datAction As DataAction = New DataAction(mApp.UserCredentials)
            Dim tblEntity As DataTable
            Dim strSQL As String

            strSQL = "SELECT " & _
                        "Date" & _
                        "," & _
                        "[User]" & _
                        "," & _
                        "EntityRecordNUM" & _
                        "," & _
                        "EntityActivitytType" & _
                        " FROM " & entitiesDB & "." & "dbo" & "." & "vwUserZalleviaEntityActivity WHERE " & "EntityRecordNUM" & "=" & mlngRecordID.ToString

            tblEntity = datAction.GetDataTable(strSQL)
            strSQL = ""

            Dim drEntity As DataRow
            Dim drRowEntity As UltraDataRow

            udDetail.Rows.Clear()

            If Not tblEntity Is Nothing Then

                For Each drEntity In tblEntity.Rows
                    drRowEntity = udDetail.Rows.Add
                    drRowEntity(0) = CDate(drEntity.Item("Date")).ToLocalTime().ToString
                    drRowEntity(1) = drEntity.Item("User")
                    drRowEntity(2) = drEntity.Item("EntityRecordNUM")
                    drRowEntity(3) = drEntity.Item("EntityActivitytType")
                Next drEntity
            End If
            mbActivityOpened = True

        End If
    End Sub

    ''' <summary>
    ''' Lists deleted records for this entity from the audit function, newest ID first. IDs still
    ''' present in the entity's base view are left out, so only records missing from the live data
    ''' appear. It then sets mbAllowUndelete from the entity's delete permission.
    ''' </summary>
    Private Sub LoadDeletedValues()
        If Not mbDeleteOpened Then
            Dim datAction As DataAction = New DataAction(mApp.UserCredentials)
            Dim tblEntity As DataTable
            Dim btnPermission As EntityPermissions
            Dim strSQL As String

            ' The parentheses after spdsvEntityAuditDeleted inside FROM mean it is queried as a
            ' table-valued function taking the entity ID.
            strSQL = "SELECT " & _
                       "*" & _
                       " FROM " & entitiesDB & "." & "dbo" & "." & "spdsvEntityAuditDeleted" & "(" & mlngRecordID.ToString + _
                       ") WHERE ID NOT IN (SELECT ID FROM " + entitiesDB + "." + "dbo" + "." + mApp.GetEntityBaseView(mlngRecordID) + _
                       ") " + "ORDER BY" + " " + "ID" + " " + "DESC"

            tblEntity = datAction.GetDataTable(strSQL)

            Dim drEntity As DataRow
            Dim drRowEntity As UltraDataRow

            udDeletedRecords.Rows.Clear()

            If Not tblEntity Is Nothing Then

                For Each drEntity In tblEntity.Rows
                    drRowEntity = udDeletedRecords.Rows.Add
                    drRowEntity(0) = drEntity.Item("ID")
                    drRowEntity(1) = CDate(drEntity.Item("DeletedDate")).ToLocalTime().ToString
                    drRowEntity(2) = drEntity.Item("DeletedBy")
                    drRowEntity(3) = CDate(drEntity.Item("RecordDeletedDate")).ToLocalTime().ToString
                    drRowEntity(4) = drEntity.Item("RecordDeletedBy")
                Next drEntity


            End If
            btnPermission = mApp.GetEntityPermissions(mstrEntityUN)

            ' The bitwise And tests the Allow flag within the Delete permission, and any nonzero
            ' result counts as True.
            If (btnPermission.Delete And EntityPermissionType.Allow) Then
                mbAllowUndelete = True
            Else
                mbAllowUndelete = False
            End If
            mbDeleteOpened = True
        End If

    End Sub

    ''' <summary>
    ''' Lists the entity's data fields in ID order. Grid columns 0 to 4 hold Name, Type, Required,
    ''' Description and Field, and the Field value is written to column 4 ahead of 2 and 3.
    ''' </summary>
    Private Sub LoadFields()
        If Not mbFieldsOpened Then
            Dim datAction As DataAction = New DataAction(mApp.UserCredentials)
            Dim tblEntity As DataTable
            Dim strSQL As String

            strSQL = "SELECT " & _
                        "Name" & _
                        "," & _
                        "Type" & _
                        "," & _
                        "Required" & _
                        "," & _
                        "Description" & _
                        "," & _
                        "Field" & _
                        " FROM " & entitiesDB & "." & "dbo" & "." & "vwEntity" & "DataFields WHERE EntityID=" & CStr(mlngRecordID) & _
                        " ORDER BY ID"


            tblEntity = datAction.GetDataTable(strSQL)

            Dim drEntity As DataRow
            Dim drRowEntity As UltraDataRow

            udFields.Rows.Clear()

            If Not tblEntity Is Nothing Then

                For Each drEntity In tblEntity.Rows
                    drRowEntity = udFields.Rows.Add
                    drRowEntity(0) = drEntity.Item("Name")
                    drRowEntity(1) = drEntity.Item("Type")
                    drRowEntity(4) = drEntity.Item("Field")
                    drRowEntity(2) = drEntity.Item("Required")
                    drRowEntity(3) = drEntity.Item("Description")
                Next drEntity
            End If
            mbFieldsOpened = True
        End If
    End Sub

    ''' <summary>
    ''' Index 0, the General tab, is loaded by the Load handler and so has no case here. Index 1
    ''' shows fields, 2 shows activity and 3 shows deleted records.
    ''' </summary>
    Private Sub tabPanel_SelectedTabChanged(ByVal sender As System.Object, ByVal e As Infragistics.Win.UltraWinTabControl.SelectedTabChangedEventArgs) Handles tabPanel.SelectedTabChanged
        Select Case e.Tab.Index
            Case 1
                LoadFields()
            Case 2
                LoadRecentActivityValues()
            Case 3
                Call LoadDeletedValues()
        End Select
    End Sub

    ''' <summary>
    ''' Routes the activity sub-tabs: index 0 to the detail loader, 1 to the user loader and 2 to
    ''' the date loader.
    ''' </summary>
    Private Sub tabActivity_SelectedTabChanged(ByVal sender As System.Object, ByVal e As Infragistics.Win.UltraWinTabControl.SelectedTabChangedEventArgs) Handles tabActivity.SelectedTabChanged
        Select Case e.Tab.Index
            Case 0
                LoadRecentDetailValues()
            Case 1
                LoadRecentUserValues()
            Case 2
                LoadRecentDateValues()
        End Select
    End Sub

    ''' <summary>
    ''' Draws an etched separator as two lines: a darker one 6 pixels above Refresh and a light one
    ''' 4 pixels above it. Both run from the Contains label's left edge to the Refresh button's
    ''' right edge.
    ''' </summary>
    Private Sub tabGeneral_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles tabGeneral.Paint

        If Me.tabPanel.Tabs(0).Visible = True Then
            Dim oGraphics As Graphics
            oGraphics = e.Graphics()
            oGraphics.DrawLine(SystemPens.InactiveCaption, New Point(Me.lblContainsDisplay.Location.X, Me.cmdRefresh.Location.Y - 6), New Point(Me.cmdRefresh.Location.X + Me.cmdRefresh.Width, Me.cmdRefresh.Location.Y - 6))
            oGraphics = e.Graphics()
            oGraphics.DrawLine(SystemPens.Window, New Point(Me.lblContainsDisplay.Location.X, Me.cmdRefresh.Location.Y - 4), New Point(Me.cmdRefresh.Location.X + Me.cmdRefresh.Width, Me.cmdRefresh.Location.Y - 4))
        End If

    End Sub

    ''' <summary>
    ''' Keeps tabPanel's bottom 6 pixels above the Close button. With Close at Y=400 and tabPanel at
    ''' Y=10 the height is 384; if the form is too short the height is clamped to 0 instead of going
    ''' negative.
    ''' </summary>
    Private Sub EntityPropertiesForm_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        If (Me.cmdClose.Location.Y - (Me.tabPanel.Location.Y + 6) > 0) Then
            Me.tabPanel.Height = Me.cmdClose.Location.Y - (Me.tabPanel.Location.Y + 6)
        Else
            Me.tabPanel.Height = 0
        End If
    End Sub

    ''' <summary>
    ''' Opens the entity definition in a new ValroVan built from the current credentials.
    ''' LoadEntityProperties disables this link for users who are not sysadmins.
    ''' </summary>
    Private Sub lnklblService_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnklblService.Click
        Dim objApp As New ValroVan(mUCred)

        objApp.DisplayEntityRecord("Entities", mlngRecordID, False, Me)

    End Sub

End Class
