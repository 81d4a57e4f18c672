' Stand-in for the Infragistics text editor (namespace Infragistics.Win.UltraWinEditors), which no
' package registry serves. It is not the vendor's code: UltraTextEditor is a Windows Forms TextBox
' with buttons at its right (ButtonsRight). A click on a button raises EditorButtonClick; a change
' of the text raises ValueChanged; the key and mouse events of the text box and buttons are raised
' as the editor's own. UIElement.LastElementEntered tells which part the mouse is over, and its
' GetContext(GetType(EditorButtonBase)) gives the button there.

Imports System.ComponentModel

Namespace UltraWinEditors

    Public Class UltraTextEditor
        Inherits UserControl
        Implements ISupportInitialize

        Private ReadOnly m_text As TextBox
        Private ReadOnly m_buttonsRight As EditorButtonsCollection
        Private ReadOnly m_element As Global.Infragistics.Win.UIElement
        Private ReadOnly m_textElement As Global.Infragistics.Win.UIElement

        ''' <summary>Raised when the user clicks one of the editor's buttons.</summary>
        Public Event EditorButtonClick(ByVal sender As Object, ByVal e As EditorButtonEventArgs)
        ''' <summary>Raised when the text changes.</summary>
        Public Event ValueChanged As EventHandler

        Public Sub New()
            m_text = New TextBox()
            m_text.Dock = DockStyle.Fill
            Controls.Add(m_text)
            m_element = New Global.Infragistics.Win.UIElement(Me)
            m_textElement = New Global.Infragistics.Win.UIElement(Nothing)
            m_buttonsRight = New EditorButtonsCollection(Me)
            AddHandler m_text.TextChanged, AddressOf OnTextBoxChanged
            AddHandler m_text.KeyDown, AddressOf OnTextBoxKeyDown
            AddHandler m_text.KeyPress, AddressOf OnTextBoxKeyPress
            AddHandler m_text.KeyUp, AddressOf OnTextBoxKeyUp
            AddHandler m_text.MouseMove, AddressOf OnPartMouseMove
            Height = m_text.PreferredHeight
        End Sub

        <Browsable(True)> _
        Public Overrides Property Text() As String
            Get
                If m_text Is Nothing Then Return MyBase.Text
                Return m_text.Text
            End Get
            Set(ByVal value As String)
                If m_text Is Nothing Then
                    MyBase.Text = value
                Else
                    m_text.Text = value
                End If
            End Set
        End Property

        ''' <summary>The buttons shown at the right of the text.</summary>
        Public ReadOnly Property ButtonsRight() As EditorButtonsCollection
            Get
                Return m_buttonsRight
            End Get
        End Property

        Public Property DisplayStyle() As EmbeddableElementDisplayStyle

        ''' <summary>The editor's main element; LastElementEntered is the part under the mouse.</summary>
        <Browsable(False)> _
        Public ReadOnly Property UIElement() As Global.Infragistics.Win.UIElement
            Get
                Return m_element
            End Get
        End Property

        ''' <summary>Makes the button control of an editor button added to ButtonsRight.</summary>
        Friend Sub AddButton(ByVal editorButton As EditorButtonBase)
            Dim button As New Button()
            button.Dock = DockStyle.Right
            button.Width = Math.Max(Height, 20)
            button.TabStop = False
            button.Tag = New Global.Infragistics.Win.UIElement(editorButton)
            Dim withLook As EditorButton = TryCast(editorButton, EditorButton)
            If withLook IsNot Nothing Then
                button.Text = withLook.Text
                If withLook.Appearance IsNot Nothing Then button.Image = TryCast(withLook.Appearance.Image, Image)
            End If
            editorButton.Control = button
            AddHandler button.Click, Sub(sender As Object, e As EventArgs) RaiseEvent EditorButtonClick(Me, New EditorButtonEventArgs(editorButton))
            AddHandler button.MouseMove, AddressOf OnPartMouseMove
            Controls.Add(button)
        End Sub

        Private Sub OnTextBoxChanged(ByVal sender As Object, ByVal e As EventArgs)
            OnTextChanged(e)
            RaiseEvent ValueChanged(Me, e)
        End Sub

        Private Sub OnTextBoxKeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
            OnKeyDown(e)
        End Sub

        Private Sub OnTextBoxKeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs)
            OnKeyPress(e)
        End Sub

        Private Sub OnTextBoxKeyUp(ByVal sender As Object, ByVal e As KeyEventArgs)
            OnKeyUp(e)
        End Sub

        ' The mouse over the text box or a button counts as over the editor, at the same point.
        Private Sub OnPartMouseMove(ByVal sender As Object, ByVal e As MouseEventArgs)
            Dim part As Control = DirectCast(sender, Control)
            Dim element As Global.Infragistics.Win.UIElement = TryCast(part.Tag, Global.Infragistics.Win.UIElement)
            m_element.LastElementEntered = If(element, m_textElement)
            OnMouseMove(New MouseEventArgs(e.Button, e.Clicks, e.X + part.Left, e.Y + part.Top, e.Delta))
        End Sub

        Protected Overrides Sub OnContextMenuStripChanged(ByVal e As EventArgs)
            MyBase.OnContextMenuStripChanged(e)
            m_text.ContextMenuStrip = ContextMenuStrip
        End Sub

        Protected Overrides Sub OnGotFocus(ByVal e As EventArgs)
            MyBase.OnGotFocus(e)
            m_text.Focus()
        End Sub

        Protected Overrides Sub SetBoundsCore(ByVal x As Integer, ByVal y As Integer, ByVal width As Integer, ByVal height As Integer, ByVal specified As BoundsSpecified)
            ' The editor is one text line high.
            If m_text IsNot Nothing Then height = m_text.PreferredHeight
            MyBase.SetBoundsCore(x, y, width, height, specified)
        End Sub

        Private Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Private Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    ''' <summary>The buttons on one side of an editor.</summary>
    Public Class EditorButtonsCollection
        Private ReadOnly m_owner As UltraTextEditor

        Friend Sub New(ByVal owner As UltraTextEditor)
            m_owner = owner
        End Sub

        Public Sub Add(ByVal button As EditorButtonBase)
            m_owner.AddButton(button)
        End Sub
    End Class

    ''' <summary>What every editor button has: a key and whether it can be clicked.</summary>
    Public MustInherit Class EditorButtonBase
        Private m_enabled As Boolean = True
        Private m_control As Button

        Public Property Key() As String = ""

        Public Property Enabled() As Boolean
            Get
                Return m_enabled
            End Get
            Set(ByVal value As Boolean)
                m_enabled = value
                If m_control IsNot Nothing Then m_control.Enabled = value
            End Set
        End Property

        Friend Property Control() As Button
            Get
                Return m_control
            End Get
            Set(ByVal value As Button)
                m_control = value
                If value IsNot Nothing Then value.Enabled = m_enabled
            End Set
        End Property
    End Class

    ''' <summary>A push button of an editor.</summary>
    Public Class EditorButton
        Inherits EditorButtonBase

        Public Sub New(ByVal key As String)
            Me.Key = key
        End Sub

        Public Property Appearance() As Global.Infragistics.Win.Appearance
        Public Property ButtonStyle() As UIElementButtonStyle
        Public Property Text() As String = ""
    End Class

    Public Class EditorButtonEventArgs
        Inherits EventArgs

        Private ReadOnly m_button As EditorButtonBase

        Public Sub New(ByVal button As EditorButtonBase)
            m_button = button
        End Sub

        Public ReadOnly Property Button() As EditorButtonBase
            Get
                Return m_button
            End Get
        End Property
    End Class

End Namespace
