Imports System.ComponentModel
Imports Zallevia.Framework.DataServices
Imports Zallevia.Framework.DigitalDashboard
Imports Zallevia.Framework.ExceptionManagement

''' <summary>
''' Lists the rows of a view's SQL in a read-only grid, one record a line, with an optional
''' caption above and a status bar below (record count and, with EnablePaging, page buttons).
''' Row numbers are one-based: row 0 stands for the header, so Rows is the record count + 1.
''' </summary>
Public Class EntityListView
    Inherits UserControl

    Public Enum ELVResize
        None
        ''' <summary>Columns fit their contents.</summary>
        Contents
        ''' <summary>Columns share the width of the list.</summary>
        Fill
    End Enum

    Public Enum ELVInPlaceEditMode
        [Single]
    End Enum

    Public Enum ELVPreviewToggleMode
        RecordEdit
    End Enum

    ''' <summary>
    ''' Raised when a record is double-clicked. Unless a handler cancels, the control's
    ''' DoubleClick event follows.
    ''' </summary>
    Public Event BeforeDoubleClickEx(ByVal sender As Object, ByVal e As ELVCancelEventArgs)

    Private WithEvents mGrid As New ListGrid
    Private lblCaption As New Label
    Private stsStatus As New StatusStrip
    Private lblStatus As New ToolStripStatusLabel
    Private WithEvents btnPrev As New ToolStripButton("<")
    Private WithEvents btnNext As New ToolStripButton(">")
    Private mTable As New DataTable
    Private mPage As Integer
    Private mAutoResize As ELVResize = ELVResize.None
    Private mAllowSorting As Boolean = True
    Private mCol As Integer = 1

    Public Sub New()
        mGrid.Dock = DockStyle.Fill
        mGrid.ReadOnly = True
        mGrid.AllowUserToAddRows = False
        mGrid.AllowUserToDeleteRows = False
        mGrid.RowHeadersVisible = False
        mGrid.MultiSelect = False
        mGrid.SelectionMode = DataGridViewSelectionMode.FullRowSelect
        mGrid.BackgroundColor = SystemColors.Window
        lblCaption.Dock = DockStyle.Top
        lblCaption.Font = New Font(Font, FontStyle.Bold)
        lblCaption.Visible = False
        btnPrev.Enabled = False
        btnNext.Enabled = False
        lblStatus.Spring = True
        lblStatus.TextAlign = ContentAlignment.MiddleLeft
        stsStatus.SizingGrip = False
        stsStatus.Items.AddRange(New ToolStripItem() {lblStatus, btnPrev, btnNext})
        Controls.Add(mGrid)
        Controls.Add(lblCaption)
        Controls.Add(stsStatus)
    End Sub

#Region " Data "

    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Property UserCredentials() As UserCredentials

    ''' <summary>
    ''' With paging, at most PageSize records are listed at a time; the status bar pages.
    ''' </summary>
    Public Property EnablePaging() As Boolean
    Public Property PageSize() As Integer = 1000

    ''' <summary>
    ''' The SQL last listed.
    ''' </summary>
    Public Property ViewSQL() As String = ""

    ''' <summary>
    ''' Runs SQL through DataAction on UserCredentials, bypassing the data cache, and lists the
    ''' result from its first page. With ResetColumns the columns get their default widths;
    ''' otherwise columns of the same name keep the widths the user gave them.
    ''' A failing query is published and leaves the list empty, with the error in the status bar.
    ''' </summary>
    Public Sub ExecuteViewSQL(ByVal SQL As String, ByVal ResetColumns As Boolean)
        Dim widths As New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase)
        If Not ResetColumns Then
            For Each c As DataGridViewColumn In mGrid.Columns
                widths(c.Name) = c.Width
            Next
        End If
        ViewSQL = SQL
        mPage = 0
        Try
            mTable = New DataAction(UserCredentials).GetDataTable(SQL, IZalleviaDataAction.DSLCacheSetting.BypassCache)
            ShowPage()
        Catch ex As Exception
            ExceptionManager.Publish(ex)
            mTable = New DataTable
            ShowPage()
            lblStatus.Text = ex.Message
        End Try
        For Each c As DataGridViewColumn In mGrid.Columns
            If widths.ContainsKey(c.Name) Then c.Width = widths(c.Name)
        Next
    End Sub

    ''' <summary>
    ''' The records listed (of the current page) + 1 for the header row.
    ''' </summary>
    <Browsable(False)> _
    Public ReadOnly Property Rows() As Integer
        Get
            Return mGrid.Rows.Count + 1
        End Get
    End Property

    ''' <summary>
    ''' The columns of the listed data, by field name.
    ''' </summary>
    <Browsable(False)> _
    Public ReadOnly Property Columns() As DataColumnCollection
        Get
            Return mTable.Columns
        End Get
    End Property

    ''' <summary>
    ''' The current record, from 1; -1 when there is none. Setting a number outside the records
    ''' listed is ignored.
    ''' </summary>
    Public Property Row() As Integer
        Get
            If mGrid.CurrentCell Is Nothing Then Return -1
            Return mGrid.CurrentCell.RowIndex + 1
        End Get
        Set(ByVal Value As Integer)
            If Value >= 1 AndAlso Value <= mGrid.Rows.Count AndAlso mGrid.Columns.Count > 0 Then
                mGrid.CurrentCell = mGrid.Rows(Value - 1).Cells(Math.Max(0, Math.Min(mCol, mGrid.Columns.Count) - 1))
            End If
        End Set
    End Property

    ''' <summary>
    ''' The current column, from 1 (0 would be the row header).
    ''' </summary>
    Public Property Col() As Integer
        Get
            If mGrid.CurrentCell Is Nothing Then Return mCol
            Return mGrid.CurrentCell.ColumnIndex + 1
        End Get
        Set(ByVal Value As Integer)
            mCol = Value
            If mGrid.CurrentCell IsNot Nothing AndAlso Value >= 1 AndAlso Value <= mGrid.Columns.Count Then
                mGrid.CurrentCell = mGrid.Rows(mGrid.CurrentCell.RowIndex).Cells(Value - 1)
            End If
        End Set
    End Property

    ''' <summary>
    ''' The value of a field in a record (from 1, in the order shown); Nothing when the record or
    ''' field does not exist.
    ''' </summary>
    Public Function GetData(ByVal Row As Integer, ByVal ColumnName As String) As Object
        If Row < 1 OrElse Row > mGrid.Rows.Count Then Return Nothing
        Return New ELVRowInfo(RecordAt(Row - 1)).Item(ColumnName)
    End Function

    Private Function RecordAt(ByVal GridRow As Integer) As DataRow
        Return CType(mGrid.Rows(GridRow).DataBoundItem, DataRowView).Row
    End Function

    Private Sub ShowPage()
        Dim page As DataTable = mTable
        If EnablePaging AndAlso PageSize > 0 AndAlso mTable.Rows.Count > PageSize Then
            page = mTable.Clone()
            For r As Integer = mPage * PageSize To Math.Min(mTable.Rows.Count, (mPage + 1) * PageSize) - 1
                page.ImportRow(mTable.Rows(r))
            Next
        End If
        mGrid.DataSource = page
        ApplyColumnSettings()
        Dim n As Integer = mTable.Rows.Count
        If page Is mTable Then
            lblStatus.Text = n & If(n = 1, " record", " records")
        Else
            lblStatus.Text = "Records " & (mPage * PageSize + 1) & " to " & (mPage * PageSize + page.Rows.Count) & " of " & n
        End If
        btnPrev.Visible = page IsNot mTable
        btnNext.Visible = page IsNot mTable
        btnPrev.Enabled = mPage > 0
        btnNext.Enabled = (mPage + 1) * PageSize < n
    End Sub

    Private Sub ApplyColumnSettings()
        For Each c As DataGridViewColumn In mGrid.Columns
            c.SortMode = If(mAllowSorting, DataGridViewColumnSortMode.Automatic, DataGridViewColumnSortMode.NotSortable)
        Next
        Select Case mAutoResize
            Case ELVResize.Contents
                mGrid.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.DisplayedCells
            Case ELVResize.Fill
                mGrid.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
            Case Else
                mGrid.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.None
        End Select
    End Sub

    Private Sub btnPrev_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnPrev.Click
        mPage -= 1
        ShowPage()
    End Sub

    Private Sub btnNext_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnNext.Click
        mPage += 1
        ShowPage()
    End Sub

    Private Sub mGrid_CellDoubleClick(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles mGrid.CellDoubleClick
        If e.RowIndex < 0 Then Return
        Dim args As New ELVCancelEventArgs(New ELVRowInfo(RecordAt(e.RowIndex)))
        RaiseEvent BeforeDoubleClickEx(Me, args)
        If Not args.Cancel Then OnDoubleClick(EventArgs.Empty)
    End Sub

    Protected Overrides Sub OnGotFocus(ByVal e As EventArgs)
        MyBase.OnGotFocus(e)
        mGrid.Focus()
    End Sub

    ''' <summary>
    ''' Leaves Enter to the form's KeyDown (with KeyPreview) instead of moving to the next
    ''' record, so the form can take Enter to pick the current record.
    ''' </summary>
    Private Class ListGrid
        Inherits DataGridView

        Protected Overrides Function ProcessDialogKey(ByVal keyData As Keys) As Boolean
            If (keyData And Keys.KeyCode) = Keys.Enter Then Return False
            Return MyBase.ProcessDialogKey(keyData)
        End Function

        Protected Overrides Function ProcessDataGridViewKey(ByVal e As KeyEventArgs) As Boolean
            If e.KeyCode = Keys.Enter Then Return False
            Return MyBase.ProcessDataGridViewKey(e)
        End Function
    End Class

#End Region

#Region " Appearance "

    Public Property Caption() As String
        Get
            Return lblCaption.Text
        End Get
        Set(ByVal Value As String)
            lblCaption.Text = Value
        End Set
    End Property

    Public Property ShowCaption() As Boolean
        Get
            Return mShowCaption
        End Get
        Set(ByVal Value As Boolean)
            mShowCaption = Value
            lblCaption.Visible = Value
        End Set
    End Property
    Private mShowCaption As Boolean

    Public Property ShowStatusBar() As Boolean
        Get
            Return mShowStatusBar
        End Get
        Set(ByVal Value As Boolean)
            mShowStatusBar = Value
            stsStatus.Visible = Value
        End Set
    End Property
    Private mShowStatusBar As Boolean = True

    Public Property RowBackColor() As Color
        Get
            Return mGrid.RowsDefaultCellStyle.BackColor
        End Get
        Set(ByVal Value As Color)
            mGrid.RowsDefaultCellStyle.BackColor = Value
        End Set
    End Property

    Public Property AlternateRowBackColor() As Color
        Get
            Return mGrid.AlternatingRowsDefaultCellStyle.BackColor
        End Get
        Set(ByVal Value As Color)
            mGrid.AlternatingRowsDefaultCellStyle.BackColor = Value
        End Set
    End Property

    Public Property AutoResize() As ELVResize
        Get
            Return mAutoResize
        End Get
        Set(ByVal Value As ELVResize)
            mAutoResize = Value
            ApplyColumnSettings()
        End Set
    End Property

    Public Property AllowSorting() As Boolean
        Get
            Return mAllowSorting
        End Get
        Set(ByVal Value As Boolean)
            mAllowSorting = Value
            ApplyColumnSettings()
        End Set
    End Property



    ' Settings of the entity and view behind the list, kept for the host; the list itself does
    ' not act on them.
    Public Property EntityID() As Long = -1
    Public Property EntityName() As String = ""
    Public Property ViewID() As Long = -1
    Public Property ExtraFilterSQL() As String
    Public Property ReportName() As String
    Public Property NewRecordParameters() As String = ""
    Public Property CurrencyFormatString() As String = "C"
    Public Property AllowDeleteRecord() As Boolean
    Public Property AllowNewRecord() As Boolean
    Public Property AllowOpenRecord() As Boolean
    Public Property AllowInPlaceEditing() As Boolean
    Public Property InPlaceEditMode() As ELVInPlaceEditMode
    Public Property AllowTogglePreview() As Boolean
    Public Property PreviewToggleMode() As ELVPreviewToggleMode
    Public Property EnableHierarchy() As Boolean
    Public Property ShowToolbar() As Boolean
    Public Property Mode() As DashboardMode = CType(-1, DashboardMode)
    Public Property State() As ComponentState = CType(-1, ComponentState)

#End Region

End Class

''' <summary>
''' The fields of one record of an EntityListView, by name.
''' </summary>
Public Class ELVRowInfo
    Private mRow As DataRow

    Public Sub New(ByVal Row As DataRow)
        mRow = Row
    End Sub

    ''' <summary>
    ''' The field's value; Nothing when the record has no such field.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal ColumnName As String) As Object
        Get
            Dim i As Integer = IndexOfColumn(ColumnName)
            If i < 0 Then Return Nothing
            Return mRow(i)
        End Get
    End Property

    ''' <summary>
    ''' The field's position, or -1 when there is no such field. Names match case-insensitively.
    ''' </summary>
    Public Function IndexOfColumn(ByVal ColumnName As String) As Integer
        Return mRow.Table.Columns.IndexOf(ColumnName)
    End Function
End Class

Public Class ELVCancelEventArgs
    Inherits CancelEventArgs

    Private mRowInfo As ELVRowInfo

    Public Sub New(ByVal RowInfo As ELVRowInfo)
        mRowInfo = RowInfo
    End Sub

    ''' <summary>
    ''' The record double-clicked.
    ''' </summary>
    Public ReadOnly Property RowInfo() As ELVRowInfo
        Get
            Return mRowInfo
        End Get
    End Property
End Class
