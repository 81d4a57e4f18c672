' Shows, in a grid, the records that depend on one entity record, and opens any of them on
' double-click. The dependencies are either passed to the constructor or fetched from App the
' first time ShowDependencies runs. ConvertDependenciesToDataTable flattens them into a fixed
' ten-column table, and GroupDependencyData can optionally merge rows that share an entity and
' record ID. ShowDependencies then configures the grid columns by position and shows the form
' modally. Entity icons are loaded through the object repository and cached per path, and the
' cache is disposed when the form closes.
Partial Public Class ShowDependenciesForm

    Dim App As ValroVan
    Dim UserCred As Zallevia.Framework.DataServices.UserCredentials
    Dim _EntityName As String
    Dim _RecordID As Long
    Dim _Dependencies As BusinessLogic.GenericEntity.EntityDependenciesBase
    ''' <summary>
    ''' Caches icons by repository path; the form owns these images and disposes them in FormClosed.
    ''' </summary>
    Private mDependentEntityImages As New System.Collections.Generic.Dictionary(Of String, Image)
    ''' <summary>
    ''' Created on the first cache miss in GetDependentEntityImage and reused afterwards.
    ''' </summary>
    Private mZalleviaRepository As ObjectRepository.ZalleviaObjectRepository


    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub
    ''' <summary>
    ''' Stores only the entity and record ID, so ShowDependencies must fetch the dependencies later.
    ''' </summary>
    Friend Sub New(ByVal Application As ValroVan, ByVal EntityName As String, ByVal RecordID As Long)
        Me.New()
        Me.App = Application
        If Not IsNothing(Me.App) Then
            Me.UserCred = Me.App.UserCredentials
        End If
        Me.App.LoadBrandIcon(Me, "")

        ' SetupForm only needs UserCred, so it can run before the entity fields are assigned.
        SetupForm()

        _EntityName = EntityName
        _RecordID = RecordID
    End Sub


    ''' <summary>
    ''' Takes dependencies that were already computed, so ShowDependencies skips retrieval; the
    ''' entity and record ID are read from them, so the argument must be non-null.
    ''' </summary>
    Friend Sub New(ByVal Application As ValroVan, ByVal Dependencies As BusinessLogic.GenericEntity.EntityDependenciesBase)
        Me.New()
        Me.App = Application
        If Not IsNothing(Me.App) Then
            Me.UserCred = Me.App.UserCredentials
        End If

        SetupForm()

        _Dependencies = Dependencies
        _EntityName = _Dependencies.Entity
        _RecordID = _Dependencies.RecordID
    End Sub
    Private Sub SetupForm()
        Me.lblWaiting.Text = BusinessLogic.CultureUtility.GetCultureLocal("Please wait while the dependencies are retrieved.", "ShowDependencies_RetrievingDependencies_ErrorText", Me.UserCred)
    End Sub

    ''' <summary>
    ''' Returns the cached image for a path, or retrieves a file through the repository and loads
    ''' it. An empty result, a load failure or any other exception falls back to the picEntity
    ''' image. Failures are not cached, so the same path is retried on every call.
    ''' </summary>
    Private Function GetDependentEntityImage(ByVal path As String) As Image
        Try
            If mDependentEntityImages.ContainsKey(path) Then
                Return mDependentEntityImages(path)
            Else
                If mZalleviaRepository Is Nothing Then
                    mZalleviaRepository = New ObjectRepository.ZalleviaObjectRepository(Me.App.UserCredentials)
                End If
                Dim file As String = mZalleviaRepository.RetrieveObjectByName(path)
                ' Len of Nothing is 0 in Visual Basic, so a Nothing result also takes the fallback
                ' branch.
                If Len(file) > 0 Then
                    Try
                        Dim img As Image = Image.FromFile(file)
                        mDependentEntityImages.Add(path, img)
                        Return img
                    Catch
                        Return Me.picEntity.Image
                    End Try
                Else
                    Return Me.picEntity.Image
                End If
            End If
        Catch ex As Exception
            Zallevia.Framework.ExceptionManagement.ExceptionManager.Publish(ex)
            Return Me.picEntity.Image
        End Try
    End Function
    ''' <summary>
    ''' Default view: group records and show the field and sub-type columns, with no owner form.
    ''' </summary>
    Public Function ShowDependencies() As Boolean
        Return ShowDependencies(True, True, True, Nothing)
    End Function
    Public Function ShowDependencies(ByVal ParentForm As Form) As Boolean
        Return ShowDependencies(True, True, True, ParentForm)
    End Function

    ''' <summary>
    ''' Column order matters here: ShowDependencies addresses the grid columns by index 0 to 9, so
    ''' inserting or reordering columns breaks its layout. HasSubTypeDependencies is only ever set
    ''' to True, never reset, so callers must initialise it. Returns Nothing after publishing any
    ''' exception.
    ''' </summary>
    Public Function ConvertDependenciesToDataTable(ByVal Dependencies As BusinessLogic.GenericEntity.EntityDependenciesBase, Optional ByVal EntityToSkip As String = "", Optional ByVal RecordIDToSkip As Long = -1, Optional ByRef HasSubTypeDependencies As Boolean = False) As DataTable
        Try
            Dim dt As New DataTable
            Dim dc As DataColumn

            dc = New DataColumn("ImagePathPicEntity", GetType(Image))
            dc.Caption = ""
            dt.Columns.Add(dc)

            dc = New DataColumn("Entity", GetType(String))
            dt.Columns.Add(dc)

            dc = New DataColumn("EntityDisplayName", GetType(String))
            dc.Caption = BusinessLogic.CultureUtility.GetCultureLocal("Display Name", "Entity", Me.UserCred)
            dt.Columns.Add(dc)

            dc = New DataColumn("SubType", GetType(String))
            dt.Columns.Add(dc)

            dc = New DataColumn("SubTypeDisplayName", GetType(String))
            dc.Caption = BusinessLogic.CultureUtility.GetCultureLocal("Display Name", "SubType", Me.UserCred)
            dt.Columns.Add(dc)

            dc = New DataColumn("Field", GetType(String))
            dt.Columns.Add(dc)

            dc = New DataColumn("FieldDisplayName", GetType(String))
            dc.Caption = BusinessLogic.CultureUtility.GetCultureLocal("Display Name", "Field", Me.UserCred)
            dt.Columns.Add(dc)

            dc = New DataColumn("RecordID", GetType(Long))
            dc.Caption = BusinessLogic.CultureUtility.GetCultureLocal("Record ID", "RecordID", Me.UserCred)
            dt.Columns.Add(dc)

            dc = New DataColumn("HasDependencies", GetType(Boolean))
            dc.Caption = BusinessLogic.CultureUtility.GetCultureLocal("Has Dependencies", "HasDependencies", Me.UserCred)
            dt.Columns.Add(dc)

            dc = New DataColumn("EntityRecordName", GetType(String))
            dc.Caption = BusinessLogic.CultureUtility.GetCultureLocal("Entity Record Name", "EntityRecordName", Me.UserCred)
            dt.Columns.Add(dc)
            Dim dr As DataRow
            For Each d As BusinessLogic.GenericEntity.EntityDependant In Dependencies
                ' A dependant is skipped only when both its entity (case-insensitive) and its
                ' record ID match. For example, with "Order" and 5, ("order", 5) is skipped, but
                ' ("Order", 6) and ("Invoice", 5) are kept.
                If (String.Compare(d.Entity, EntityToSkip, True) <> 0) OrElse (d.RecordID <> RecordIDToSkip) Then
                    dr = dt.NewRow
                    ' An entity with no icon path shows the form's default picture instead.
                    If Len(Me.App(d.Entity).Icon) > 0 Then

                        dr("ImagePathPicEntity") = GetDependentEntityImage(Me.App(d.Entity).Icon)
                    Else
                        dr("ImagePathPicEntity") = Me.picEntity.Image
                    End If

                    dr("Entity") = d.Entity
                    dr("EntityDisplayName") = d.EntityDisplayName
                    dr("SubType") = d.SubType
                    dr("SubTypeDisplayName") = d.SubTypeDisplayName
                    If Len(d.SubTypeDisplayName) > 0 Then
                        HasSubTypeDependencies = True
                    End If
                    dr("Field") = d.Field
                    dr("FieldDisplayName") = d.FieldDisplayName
                    dr("RecordID") = d.RecordID


                    ' Looks up each record name separately, once per row.
                    dr("EntityRecordName") = App.GetEntityRecordName(d.Entity, d.RecordID)

                    ' Reflects whether the nested collection object exists, not how many items it
                    ' holds.
                    If Not d.EntityDependencies Is Nothing Then
                        dr("HasDependencies") = True
                    Else
                        dr("HasDependencies") = False
                    End If
                    dt.Rows.Add(dr)
                End If
            Next
            Return dt
        Catch ex As Exception
            ExceptionManagement.ExceptionManager.Publish(ex)
            Return Nothing
        End Try
    End Function

    Public Function ShowDependencies(ByVal GroupRecords As Boolean, ByVal ShowFieldColumn As Boolean, ByVal ShowSubTypeColumn As Boolean) As Boolean
        Return ShowDependencies(GroupRecords, ShowFieldColumn, ShowSubTypeColumn, Nothing)
    End Function
    ''' <summary>
    ''' Fetches the dependencies only if none are held yet, so later calls reuse them. Calling this
    ''' method again while the form is visible refreshes the grid in place without showing the form
    ''' a second time. Returns True on success, or False after publishing any exception.
    ''' </summary>
    Public Function ShowDependencies(ByVal GroupRecords As Boolean, ByVal ShowFieldColumn As Boolean, ByVal ShowSubTypeColumn As Boolean, ByVal ParentForm As Form) As Boolean
        Try
            Dim HasSubTypeDependencies As Boolean = False
            Cursor.Current = Cursors.WaitCursor
            If _Dependencies Is Nothing Then
                Me.lblWaiting.Visible = True
                _Dependencies = Me.App.GetEntityDependencies(_EntityName, _RecordID)
                Me.lblWaiting.Visible = False
            End If

            Dim dt As DataTable = ConvertDependenciesToDataTable(_Dependencies, _EntityName, _RecordID, HasSubTypeDependencies)
            If GroupRecords Then
                GroupDependencyData(dt)
            End If
            ' Redraw stays off while the data source and columns change, so the grid paints only
            ' once.
            With Me.flexDependencies
                .Redraw = False
                .DataSource = dt
                ' setup the columns
                .Cols(0).Width = 18
                .Cols(0).AllowResizing = False
                .Cols(0).Caption = ""
                .Cols(1).Visible = False
                .Cols(2).Caption = dt.Columns(2).Caption
                ' Widths are fractions of the grid width; with an 800-pixel grid this column gets
                ' 120 pixels. The visible fractions add up to at most 0.95, plus the fixed
                ' 18-pixel icon column.
                .Cols(2).Width = CInt(.Width * 0.15)
                .Cols(3).Visible = False
                ' Shown only when at least one row had a sub-type and the caller asked for the
                ' column.
                If HasSubTypeDependencies AndAlso ShowSubTypeColumn Then
                    .Cols(4).Caption = dt.Columns(4).Caption
                    .Cols(4).Width = CInt(.Width * 0.1)
                Else
                    .Cols(4).Visible = False
                End If
                .Cols(5).Visible = False
                If ShowFieldColumn Then
                    .Cols(6).Caption = dt.Columns(6).Caption
                    .Cols(6).Width = CInt(.Width * 0.2)
                Else
                    .Cols(6).Visible = False
                End If

                .Cols(7).Caption = dt.Columns(7).Caption
                .Cols(7).Width = CInt(.Width * 0.1)
                .Cols(8).Caption = dt.Columns(8).Caption
                .Cols(8).Width = CInt(.Width * 0.05)
                .Cols(9).Caption = dt.Columns(9).Caption
                .Cols(9).Width = CInt(.Width * 0.35)

                .Redraw = True
            End With
            If Not Me.Visible Then
                Me.ShowDialog(ParentForm)
            End If
            Return True
        Catch ex As Exception
            Zallevia.Framework.ExceptionManagement.ExceptionManager.Publish(ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Loops through an EntityDependantCollection to group the dependencies together.
    ''' </summary>
    ''' <param name="dt">Datatable containing the dependent fields.</param>
    ''' <remarks></remarks>
    Public Overridable Sub GroupDependencyData(ByVal dt As DataTable)
        ' Walks the rows by index. Any row whose entity and record ID occur more than once absorbs
        ' the sub-type and field text of all its matches, and then the other matches are deleted.
        ' Earlier rows never share a key with row i, because their duplicates were already
        ' removed, so the index stays valid. For example, (Invoice, 7, "", Customer) and (Invoice,
        ' 7, Retail, Account) become one row with "All, Retail" and "Customer, Retail:Account". An
        ' exception leaves the table partly grouped.
        Try
            Dim Finished As Boolean = False
            Dim dr As DataRow
            Dim i As Integer = 0
            Dim d As String
            Dim f As String
            d = ""
            f = ""
            While Not Finished
                If i < dt.Rows.Count Then

                    dr = dt.Rows(i)
                    ' The count includes the row itself, so more than one means duplicates exist.
                    If CountMatchingRows(dt, dr("Entity").ToString, CLng(dr("RecordID"))) > 1 Then
                        SetDependentSubTypeAndFieldesString(dt, dr("Entity").ToString, CLng(dr("RecordID")), d, f)
                        dr("SubTypeDisplayName") = d
                        dr("FieldDisplayName") = f
                        DeleteExtraMatchingRows(dt, i, dr("Entity").ToString, CLng(dr("RecordID")))
                    End If
                    i += 1
                Else

                    Finished = True
                End If

            End While
        Catch ex As Exception
            Zallevia.Framework.ExceptionManagement.ExceptionManager.Publish(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Removes the rows that match the entity and record id values but are not in the current row (and aren't the current row).
    ''' </summary>
    ''' <param name="dt">Datatable containing dependent fields.</param>
    ''' <param name="ValuesRowIndex">Current row in the table.</param>
    ''' <param name="Entity">Entity Name</param>
    ''' <param name="RecordID">Record ID of the Entity Name</param>
    ''' <remarks>The current row is not removed, all other rows with matching entities and record ids are removed.</remarks>
    Private Sub DeleteExtraMatchingRows(ByVal dt As DataTable, ByVal ValuesRowIndex As Integer, ByVal Entity As String, ByVal RecordID As Long)
        ' Advances only when a row is kept, because Remove shifts the later rows down. Assumes no
        ' match comes before ValuesRowIndex; otherwise the kept row would move off that index.
        Dim i As Integer = 0
        Dim dr As DataRow
        While i < dt.Rows.Count
            If ValuesRowIndex <> i Then
                dr = dt.Rows(i)
                If String.Compare(dr("Entity").ToString, Entity, True) = 0 AndAlso CLng(dr("RecordID")) = RecordID Then
                    dt.Rows.Remove(dr)
                Else
                    i += 1
                End If
            Else
                i += 1
            End If
        End While
    End Sub
    ''' <summary>
    ''' Matches the entity case-insensitively and the record ID exactly; the row being checked
    ''' counts itself.
    ''' </summary>
    Private Function CountMatchingRows(ByVal dt As DataTable, ByVal Entity As String, ByVal RecordID As Long) As Integer
        Dim i As Integer = 0
        For Each dr As DataRow In dt.Rows
            If String.Compare(Entity, dr("Entity").ToString, True) = 0 AndAlso CLng(dr("RecordID")) = RecordID Then
                i += 1
            End If
        Next
        Return i
    End Function
    ''' <summary>
    ''' Builds two distinct, comma-separated lists from all matching rows. An empty sub-type is
    ''' listed as "All" and leaves the field unprefixed, while a named sub-type prefixes its field
    ''' as "SubType:Field". Both outputs are reset at the start.
    ''' </summary>
    Private Sub SetDependentSubTypeAndFieldesString(ByVal datasource As DataTable, ByVal Entity As String, ByVal RecordID As Long, ByRef SubType As String, ByRef FieldString As String)
        SubType = ""
        FieldString = ""
        For Each dr As DataRow In datasource.Rows
            If String.Compare(Entity, dr("Entity").ToString, True) = 0 AndAlso CLng(dr("RecordID")) = RecordID Then
                Dim s As String = Trim(dr("SubTypeDisplayName").ToString)
                Dim t As String = Trim(dr("FieldDisplayName").ToString)
                If s.Length = 0 Then
                    s = "All"
                Else
                    t = s & ":" & t
                End If
                ' Removes duplicates case-insensitively, so "retail" is not added after "Retail".
                If Not IsInList(SubType, s) Then
                    SubType = SubType & IIf(Len(SubType) = 0, "", ", ").ToString & s
                End If
                If Not IsInList(FieldString, t) Then
                    FieldString = FieldString & IIf(Len(FieldString) = 0, "", ", ").ToString & t
                End If
            End If
        Next
    End Sub
    ''' <summary>
    ''' Splits on commas and trims each part, so IsInList("All, Retail", "retail") is True. An empty
    ''' list yields one empty part, which matches only an empty value, so empty fields are never
    ''' appended.
    ''' </summary>
    Private Function IsInList(ByVal ListText As String, ByVal ValueText As String) As Boolean
        Dim a() As String = ListText.Split(",")
        Dim s As String
        For Each s In a
            If String.Compare(ValueText, Trim(s), True) = 0 Then
                Return True
            End If
        Next
        Return False
    End Function

    Private Sub ShowDependenciesForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' The title text serves as both the default and the lookup key; placeholder {0} receives
        ' the entity and {1} the record ID.
        Me.Text = String.Format(BusinessLogic.CultureUtility.GetCultureLocal(Me.Text, Me.Text, Me.UserCred), _EntityName, _RecordID.ToString)

        ' Restores the wait cursor that ShowDependencies set before it showed the dialog.
        Cursor.Current = Cursors.Default
    End Sub
    Private Sub ShowDependenciesForm_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles MyBase.FormClosed
        ' Only cached images are disposed here; the shared picEntity fallback image is never
        ' placed in the cache.
        For Each img As Image In mDependentEntityImages.Values
            img.Dispose()
        Next
        mDependentEntityImages.Clear()
    End Sub
    Private Sub Dependencies_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles flexDependencies.DoubleClick
        With Me.flexDependencies
            Dim RowIndex As Integer = .Row
            ' Ignores double-clicks on the fixed header rows.
            If RowIndex < .Rows.Fixed Then Exit Sub
            ' Columns are looked up by name, so this works whether or not they are visible.
            Dim EntityIndex As Integer = .Cols("Entity").Index
            Dim RecordIDIndex As Integer = .Cols("RecordID").Index
            App.DisplayEntityRecord(.Item(RowIndex, EntityIndex).ToString, CType(.Item(RowIndex, RecordIDIndex), Long), False, Me)
        End With
    End Sub


End Class
