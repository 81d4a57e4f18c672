''' <summary>
''' Asks for the comments of a new record version, with the name, title, phone and e-mail of the
''' person making it, below the list of the changes.
''' </summary>
Friend Class VersionCommentsForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Every box docks to fill its table cell, so each one stretches with the second column, which
    ''' takes all the width the captions leave.
    ''' </summary>
    Private ReadOnly txtChanges As New TextBox With {.Multiline = True, .ReadOnly = True, .ScrollBars = ScrollBars.Vertical, .Dock = DockStyle.Fill}
    Private ReadOnly txtComments As New TextBox With {.Multiline = True, .ScrollBars = ScrollBars.Vertical, .Dock = DockStyle.Fill}
    Private ReadOnly txtName As New TextBox With {.Dock = DockStyle.Fill}
    Private ReadOnly txtTitle As New TextBox With {.Dock = DockStyle.Fill}
    Private ReadOnly txtPhone As New TextBox With {.Dock = DockStyle.Fill}
    Private ReadOnly txtEmail As New TextBox With {.Dock = DockStyle.Fill}

    ''' <summary>
    ''' The Value properties below read the boxes directly, so they return whatever the user typed
    ''' however the dialog was closed; the caller has to check the dialog result itself.
    ''' </summary>
    Public Sub New(ByVal Changes As String)
        Text = "Version Comments"
        StartPosition = FormStartPosition.CenterParent
        ClientSize = New Size(480, 420)
        txtChanges.Text = Changes

        ' Column 0 sizes itself to its widest caption, and column 1 takes 100 percent of the width
        ' that remains.
        Dim layout As New TableLayoutPanel With {.Dock = DockStyle.Fill, .ColumnCount = 2}
        layout.ColumnStyles.Add(New ColumnStyle(SizeType.AutoSize))
        layout.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100))
        ' Percent rows share the height left after the auto-sized rows. Changes and Comments split
        ' it 40 to 60, and the four one-line rows keep their natural height.
        AddRow(layout, "Changes:", txtChanges, 40)
        AddRow(layout, "Comments:", txtComments, 60)
        AddRow(layout, "Name:", txtName, 0)
        AddRow(layout, "Title:", txtTitle, 0)
        AddRow(layout, "Phone:", txtPhone, 0)
        AddRow(layout, "E-mail:", txtEmail, 0)

        Dim btnOK As New Button With {.Text = "OK", .DialogResult = DialogResult.OK}
        Dim btnCancel As New Button With {.Text = "Cancel", .DialogResult = DialogResult.Cancel}
        ' With right-to-left flow the first control added sits at the right edge, so Cancel ends
        ' up to the right of OK.
        Dim buttons As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .FlowDirection = FlowDirection.RightToLeft, .AutoSize = True}
        buttons.Controls.Add(btnCancel)
        buttons.Controls.Add(btnOK)
        ' Enter clicks OK and Esc clicks Cancel, and each button's DialogResult closes a modal
        ' form with that result.
        AcceptButton = btnOK
        CancelButton = btnCancel

        ' WinForms docks the control added later first. The bottom button strip therefore claims
        ' its space before the fill table takes the rest. If these two lines were swapped, the
        ' table would run underneath the buttons.
        Controls.Add(layout)
        Controls.Add(buttons)
    End Sub

    Private Shared Sub AddRow(ByVal Layout As TableLayoutPanel, ByVal Caption As String, ByVal Box As TextBox, ByVal Percent As Single)
        ' A Percent of 0 or less gives an auto-sized row.
        Layout.RowStyles.Add(If(Percent > 0, New RowStyle(SizeType.Percent, Percent), New RowStyle(SizeType.AutoSize)))
        ' The caption is anchored to the top left, so beside a tall multi-line box it stays level
        ' with the box's first line.
        Layout.Controls.Add(New Label With {.Text = Caption, .AutoSize = True, .Anchor = AnchorStyles.Left Or AnchorStyles.Top})
        Layout.Controls.Add(Box)
    End Sub

    Public ReadOnly Property CommentsValue() As String
        Get
            Return txtComments.Text
        End Get
    End Property

    Public ReadOnly Property NameValue() As String
        Get
            Return txtName.Text
        End Get
    End Property

    Public ReadOnly Property TitleValue() As String
        Get
            Return txtTitle.Text
        End Get
    End Property

    Public ReadOnly Property PhoneValue() As String
        Get
            Return txtPhone.Text
        End Get
    End Property

    Public ReadOnly Property EmailValue() As String
        Get
            Return txtEmail.Text
        End Get
    End Property
End Class
