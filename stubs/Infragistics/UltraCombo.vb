' Stand-in for the Infragistics UltraCombo control (Infragistics.Win.UltraWinGrid.UltraCombo), which no
' package registry serves. It is not the vendor's code: a text box with a drop button whose list is
' a Windows Forms DataGridView bound to DataSource, showing every column of the data.
'   - Value is the ValueMember cell of the selected row (the first column when ValueMember is
'     empty); the text shows its DisplayMember cell. Setting Value or Text selects the row that
'     holds it, case ignored.
'   - RowSelected is raised whenever the selected row changes, from the user or from code, also to
'     Nothing; binding new data keeps the value when the new rows still hold it, and raises nothing.
'   - With DropDownStyle DropDownList only rows can be chosen; with DropDown the text is free, and
'     Value is that text while no row matches it.

Imports System.ComponentModel

Namespace UltraWinGrid

    Public Enum UltraComboStyle
        DropDown = 0
        DropDownList = 1
    End Enum

    Public Class UltraCombo
        Inherits UserControl
        Implements ISupportInitialize

        Private Const MaxDropDownRows As Integer = 8

        Private ReadOnly m_text As TextBox
        Private ReadOnly m_button As Button
        Private ReadOnly m_list As DataGridView
        Private ReadOnly m_dropDown As ToolStripDropDown
        Private ReadOnly m_host As ToolStripControlHost
        Private ReadOnly m_layout As UltraGridLayout
        Private ReadOnly m_rows As RowsCollection
        Private m_displayMember As String = ""
        Private m_valueMember As String = ""
        Private m_dropDownStyle As UltraComboStyle = UltraComboStyle.DropDown
        ' The selected row, kept as its data item (the DataRow for data tables).
        Private m_selected As Object
        Private m_settingText As Boolean

        ''' <summary>Raised when the selected row changes; e.Row is Nothing when none is selected.</summary>
        Public Event RowSelected(ByVal sender As Object, ByVal e As RowSelectedEventArgs)

        Public Sub New()
            m_text = New TextBox()
            m_text.Dock = DockStyle.Fill
            m_button = New Button()
            m_button.Dock = DockStyle.Right
            m_button.Width = 18
            m_button.Text = "v"
            m_button.TabStop = False
            m_button.FlatStyle = FlatStyle.Flat
            m_button.FlatAppearance.BorderSize = 0
            Controls.Add(m_text)
            Controls.Add(m_button)

            m_list = New DataGridView()
            m_list.ReadOnly = True
            m_list.AllowUserToAddRows = False
            m_list.AllowUserToDeleteRows = False
            m_list.AllowUserToResizeRows = False
            m_list.RowHeadersVisible = False
            m_list.SelectionMode = DataGridViewSelectionMode.FullRowSelect
            m_list.MultiSelect = False
            m_list.BorderStyle = System.Windows.Forms.BorderStyle.None
            m_list.BackgroundColor = SystemColors.Window
            ' The list keeps its own binding position, so several combos can share one table.
            m_list.BindingContext = New BindingContext()
            m_layout = New UltraGridLayout(m_list)
            m_rows = New RowsCollection(Me, m_list)

            m_host = New ToolStripControlHost(m_list)
            m_host.AutoSize = False
            m_host.Margin = Padding.Empty
            m_host.Padding = Padding.Empty
            m_dropDown = New ToolStripDropDown()
            m_dropDown.Padding = Padding.Empty
            m_dropDown.Items.Add(m_host)

            AddHandler m_button.Click, AddressOf OnButtonClick
            AddHandler m_text.KeyDown, AddressOf OnTextKeyDown
            AddHandler m_text.KeyPress, AddressOf OnTextKeyPress
            AddHandler m_text.TextChanged, AddressOf OnTextBoxChanged
            AddHandler m_list.CellClick, AddressOf OnListCellClick
            AddHandler m_list.KeyDown, AddressOf OnListKeyDown
            Height = m_text.PreferredHeight
        End Sub

#Region "Data and value"

        ''' <summary>The rows to choose from: a DataTable, DataView or any list.</summary>
        Public Property DataSource() As Object
            Get
                Return m_list.DataSource
            End Get
            Set(ByVal value As Object)
                Dim oldValue As Object = Me.Value
                m_list.DataSource = value
                m_layout.ApplyAll()
                m_layout.ReapplySort()
                ' The same value stays selected when the new rows still hold it.
                Dim row As DataGridViewRow = Nothing
                If oldValue IsNot Nothing Then row = FindRow(ValueColumnIndex(), oldValue)
                If row IsNot Nothing Then
                    m_selected = Identity(row)
                    SetText(DisplayText(row))
                Else
                    m_selected = Nothing
                    If m_dropDownStyle = UltraComboStyle.DropDownList Then SetText("")
                End If
            End Set
        End Property

        ''' <summary>Key of the column whose cell the text shows.</summary>
        Public Property DisplayMember() As String
            Get
                Return m_displayMember
            End Get
            Set(ByVal value As String)
                m_displayMember = If(value, "")
                Dim row As DataGridViewRow = SelectedGridRow()
                If row IsNot Nothing Then SetText(DisplayText(row))
            End Set
        End Property

        ''' <summary>Key of the column whose cell is the Value.</summary>
        Public Property ValueMember() As String
            Get
                Return m_valueMember
            End Get
            Set(ByVal value As String)
                m_valueMember = If(value, "")
            End Set
        End Property

        ''' <summary>The ValueMember cell of the selected row; with no row, the free text, or Nothing.</summary>
        <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
        Public Property Value() As Object
            Get
                Dim row As DataGridViewRow = SelectedGridRow()
                If row IsNot Nothing Then
                    Dim index As Integer = ValueColumnIndex()
                    If index < 0 Then Return Nothing
                    Return row.Cells(index).Value
                End If
                If m_dropDownStyle = UltraComboStyle.DropDownList OrElse m_text.Text.Length = 0 Then Return Nothing
                Return m_text.Text
            End Get
            Set(ByVal value As Object)
                Dim row As DataGridViewRow = Nothing
                If value IsNot Nothing Then row = FindRow(ValueColumnIndex(), value)
                If row IsNot Nothing Then
                    SelectRow(row)
                Else
                    SelectRow(Nothing)
                    If m_dropDownStyle = UltraComboStyle.DropDownList OrElse value Is Nothing OrElse Convert.IsDBNull(value) Then
                        SetText("")
                    Else
                        SetText(value.ToString())
                    End If
                End If
            End Set
        End Property

        ''' <summary>The shown text; setting it selects the row whose DisplayMember cell it is.</summary>
        <Browsable(True)> _
        Public Overrides Property Text() As String
            Get
                If m_text Is Nothing Then Return MyBase.Text
                Return m_text.Text
            End Get
            Set(ByVal value As String)
                If m_text Is Nothing Then
                    MyBase.Text = value
                    Exit Property
                End If
                If value Is Nothing Then value = ""
                Dim row As DataGridViewRow = FindRow(DisplayColumnIndex(), value)
                If row IsNot Nothing AndAlso value.Length > 0 Then
                    SelectRow(row)
                Else
                    SelectRow(Nothing)
                    SetText(If(m_dropDownStyle = UltraComboStyle.DropDownList, "", value))
                End If
            End Set
        End Property

        ''' <summary>The rows of the list, in the order shown.</summary>
        Public ReadOnly Property Rows() As RowsCollection
            Get
                Return m_rows
            End Get
        End Property

        ''' <summary>The selected row, or Nothing.</summary>
        Public ReadOnly Property SelectedRow() As UltraGridRow
            Get
                Dim row As DataGridViewRow = SelectedGridRow()
                If row Is Nothing Then Return Nothing
                Return New UltraGridRow(Me, row)
            End Get
        End Property

        ''' <summary>Columns and look of the drop-down list.</summary>
        Public ReadOnly Property DisplayLayout() As UltraGridLayout
            Get
                Return m_layout
            End Get
        End Property

#End Region

#Region "Look"

        Public Property CharacterCasing() As CharacterCasing
            Get
                Return m_text.CharacterCasing
            End Get
            Set(ByVal value As CharacterCasing)
                m_text.CharacterCasing = value
            End Set
        End Property

        Public Property DisplayStyle() As EmbeddableElementDisplayStyle

        ''' <summary>DropDownList allows only the rows of the list; DropDown also free text.</summary>
        Public Property DropDownStyle() As UltraComboStyle
            Get
                Return m_dropDownStyle
            End Get
            Set(ByVal value As UltraComboStyle)
                m_dropDownStyle = value
                m_text.ReadOnly = (value = UltraComboStyle.DropDownList)
                m_text.BackColor = SystemColors.Window
            End Set
        End Property

        ''' <summary>Width of the drop-down list; 0 makes it as wide as the combo.</summary>
        Public Property DropDownWidth() As Integer

#End Region

#Region "Selection"

        Friend Function IsSelectedRow(ByVal row As DataGridViewRow) As Boolean
            Return m_selected IsNot Nothing AndAlso Identity(row) Is m_selected
        End Function

        ''' <summary>Selects row (or clears the selection when selected is False), as UltraGridRow.Selected does.</summary>
        Friend Sub SelectRowFromList(ByVal row As DataGridViewRow, ByVal selected As Boolean)
            If selected Then
                SelectRow(row)
            ElseIf IsSelectedRow(row) Then
                SelectRow(Nothing)
                SetText("")
            End If
        End Sub

        ''' <summary>Makes row the selected one and shows its text; raises RowSelected when it changes.</summary>
        Private Sub SelectRow(ByVal row As DataGridViewRow)
            Dim item As Object = If(row Is Nothing, Nothing, Identity(row))
            Dim changed As Boolean = item IsNot m_selected
            m_selected = item
            If row IsNot Nothing Then SetText(DisplayText(row))
            If changed Then
                RaiseEvent RowSelected(Me, New RowSelectedEventArgs(If(row Is Nothing, Nothing, New UltraGridRow(Me, row))))
            End If
        End Sub

        Private Function SelectedGridRow() As DataGridViewRow
            If m_selected Is Nothing Then Return Nothing
            For Each row As DataGridViewRow In m_list.Rows
                If Identity(row) Is m_selected Then Return row
            Next
            Return Nothing
        End Function

        ' What stays the same for a row across sorting and rebinding: its DataRow, or its item.
        Private Shared Function Identity(ByVal row As DataGridViewRow) As Object
            Dim item As Object = row.DataBoundItem
            If TypeOf item Is DataRowView Then Return DirectCast(item, DataRowView).Row
            If item IsNot Nothing Then Return item
            Return row
        End Function

        Private Function ColumnIndexOf(ByVal key As String) As Integer
            If String.IsNullOrEmpty(key) Then Return -1
            Dim column As DataGridViewColumn = m_layout.FindGridColumn(key)
            If column Is Nothing Then Return -1
            Return column.Index
        End Function

        Private Function ValueColumnIndex() As Integer
            Dim index As Integer = ColumnIndexOf(m_valueMember)
            If index < 0 AndAlso m_list.Columns.Count > 0 Then index = 0
            Return index
        End Function

        Private Function DisplayColumnIndex() As Integer
            Dim index As Integer = ColumnIndexOf(m_displayMember)
            If index < 0 Then index = ValueColumnIndex()
            Return index
        End Function

        Private Function DisplayText(ByVal row As DataGridViewRow) As String
            Dim index As Integer = DisplayColumnIndex()
            If index < 0 Then Return ""
            Dim value As Object = row.Cells(index).Value
            If value Is Nothing OrElse Convert.IsDBNull(value) Then Return ""
            Return value.ToString()
        End Function

        ''' <summary>The first row whose cell in column index equals value (as text, case ignored).</summary>
        Private Function FindRow(ByVal index As Integer, ByVal value As Object) As DataGridViewRow
            If index < 0 OrElse value Is Nothing Then Return Nothing
            Dim text As String = value.ToString()
            For Each row As DataGridViewRow In m_list.Rows
                Dim cell As Object = row.Cells(index).Value
                If Object.Equals(cell, value) Then Return row
                If cell IsNot Nothing AndAlso String.Equals(cell.ToString(), text, StringComparison.OrdinalIgnoreCase) Then Return row
            Next
            Return Nothing
        End Function

        Private Sub SetText(ByVal value As String)
            m_settingText = True
            Try
                m_text.Text = value
            Finally
                m_settingText = False
            End Try
        End Sub

#End Region

#Region "User input"

        Private Sub OnTextBoxChanged(ByVal sender As Object, ByVal e As EventArgs)
            If m_settingText Then Exit Sub
            ' Typed text selects the row it names, or no row.
            Dim row As DataGridViewRow = Nothing
            If m_text.Text.Length > 0 Then row = FindRow(DisplayColumnIndex(), m_text.Text)
            SelectRow(row)
        End Sub

        Private Sub OnTextKeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
            OnKeyDown(e)
            If e.Handled Then Exit Sub
            If e.KeyCode = Keys.F4 OrElse (e.Alt AndAlso e.KeyCode = Keys.Down) Then
                ToggleDropDown()
                e.Handled = True
            ElseIf e.KeyCode = Keys.Down OrElse e.KeyCode = Keys.Up Then
                Dim current As DataGridViewRow = SelectedGridRow()
                Dim index As Integer = If(current Is Nothing, -1, current.Index)
                index += If(e.KeyCode = Keys.Down, 1, -1)
                If index >= 0 AndAlso index < m_list.Rows.Count Then SelectRow(m_list.Rows(index))
                e.Handled = True
            End If
        End Sub

        Private Sub OnTextKeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs)
            OnKeyPress(e)
            If e.Handled OrElse m_dropDownStyle <> UltraComboStyle.DropDownList OrElse Char.IsControl(e.KeyChar) Then Exit Sub
            ' In a list-only combo a letter picks the next row whose text starts with it.
            Dim current As DataGridViewRow = SelectedGridRow()
            Dim start As Integer = If(current Is Nothing, 0, current.Index + 1)
            For n As Integer = 0 To m_list.Rows.Count - 1
                Dim row As DataGridViewRow = m_list.Rows((start + n) Mod m_list.Rows.Count)
                If DisplayText(row).StartsWith(e.KeyChar.ToString(), StringComparison.CurrentCultureIgnoreCase) Then
                    SelectRow(row)
                    Exit For
                End If
            Next
            e.Handled = True
        End Sub

        Private Sub OnButtonClick(ByVal sender As Object, ByVal e As EventArgs)
            ToggleDropDown()
        End Sub

        Private Sub ToggleDropDown()
            If m_dropDown.Visible Then
                m_dropDown.Close()
                Exit Sub
            End If
            If m_list.Rows.Count = 0 Then Exit Sub
            Dim width As Integer = If(DropDownWidth > 0, DropDownWidth, Me.Width)
            Dim rowHeight As Integer = m_list.RowTemplate.Height
            Dim height As Integer = m_list.ColumnHeadersHeight + Math.Min(m_list.Rows.Count, MaxDropDownRows) * rowHeight + 2
            m_host.Size = New Size(width, height)
            m_list.Size = m_host.Size
            Dim current As DataGridViewRow = SelectedGridRow()
            If current IsNot Nothing Then
                m_list.CurrentCell = FirstVisibleCell(current)
            End If
            m_dropDown.Show(Me, New Point(0, Me.Height))
            m_list.Focus()
        End Sub

        Private Shared Function FirstVisibleCell(ByVal row As DataGridViewRow) As DataGridViewCell
            For Each cell As DataGridViewCell In row.Cells
                If cell.Visible Then Return cell
            Next
            Return Nothing
        End Function

        Private Sub OnListCellClick(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs)
            If e.RowIndex < 0 Then Exit Sub
            SelectRow(m_list.Rows(e.RowIndex))
            m_dropDown.Close()
            m_text.Focus()
        End Sub

        Private Sub OnListKeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
            If e.KeyCode = Keys.Enter AndAlso m_list.CurrentRow IsNot Nothing Then
                SelectRow(m_list.CurrentRow)
                m_dropDown.Close()
                m_text.Focus()
                e.Handled = True
            ElseIf e.KeyCode = Keys.Escape Then
                m_dropDown.Close()
                m_text.Focus()
                e.Handled = True
            End If
        End Sub

        Protected Overrides Sub OnGotFocus(ByVal e As EventArgs)
            MyBase.OnGotFocus(e)
            m_text.Focus()
        End Sub

        Protected Overrides Sub SetBoundsCore(ByVal x As Integer, ByVal y As Integer, ByVal width As Integer, ByVal height As Integer, ByVal specified As BoundsSpecified)
            ' The combo is one text line high.
            If m_text IsNot Nothing Then height = m_text.PreferredHeight
            MyBase.SetBoundsCore(x, y, width, height, specified)
        End Sub

        Public Overrides Function GetPreferredSize(ByVal proposedSize As Size) As Size
            If m_text Is Nothing Then Return MyBase.GetPreferredSize(proposedSize)
            Return New Size(Width, m_text.PreferredHeight)
        End Function

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then m_dropDown.Dispose()
            MyBase.Dispose(disposing)
        End Sub

#End Region

        Private Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Private Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub

    End Class

End Namespace
