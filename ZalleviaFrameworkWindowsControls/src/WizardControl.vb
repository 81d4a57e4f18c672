Imports Zallevia.Framework.BusinessLogic
Imports Zallevia.Framework.DataServices

''' <summary>
''' The button bar of a wizard dialog (Back, Next, Finish, Cancel, Help under a line). It steps
''' through the panels given to AddPanel, showing only the current one in the area above the bar.
''' Finish closes the form with OK and Cancel with Cancel, unless a Before handler cancels.
''' </summary>
Public Class WizardControl
    Inherits UserControl

    Public Event BeforeNext(ByRef Cancel As Boolean)
    Public Event BeforeFinish(ByRef Cancel As Boolean)
    Public Event BeforeCancel(ByRef Cancel As Boolean)
    Public Event HelpClick As EventHandler

    Private WithEvents btnBack As New Button
    Private WithEvents btnNext As New Button
    Private WithEvents btnFinish As New Button
    Private WithEvents btnCancel As New Button
    Private WithEvents btnHelp As New Button
    Private lblLine As New Label
    Private mPanels As New List(Of Control)
    Private mStep As Integer
    ' Show* and *Enabled are kept here: a button's own Visible reads False until the form shows.
    Private mShow As New Dictionary(Of Button, Boolean)
    Private mEnabled As New Dictionary(Of Button, Boolean)

    Public Sub New()
        lblLine.BorderStyle = BorderStyle.Fixed3D
        lblLine.Height = 2
        lblLine.Dock = DockStyle.Top
        Dim buttons() As Button = {btnBack, btnNext, btnFinish, btnCancel, btnHelp}
        For Each b As Button In buttons
            b.Size = New Size(75, 23)
            b.FlatStyle = FlatStyle.System
            mShow(b) = True
            mEnabled(b) = True
        Next
        Controls.Add(lblLine)
        Controls.AddRange(buttons)
        SetTexts(Nothing)
        Size = New Size(584, 29)
    End Sub

    Private Sub SetTexts(ByVal UserCredentials As UserCredentials)
        btnBack.Text = CultureUtility.GetCultureLocal("BTN_WIZARD_BACK", "< &Back", UserCredentials)
        btnNext.Text = CultureUtility.GetCultureLocal("BTN_WIZARD_NEXT", "&Next >", UserCredentials)
        btnFinish.Text = CultureUtility.GetCultureLocal("BTN_WIZARD_FINISH", "&Finish", UserCredentials)
        btnCancel.Text = CultureUtility.GetCultureLocal("BTN_WIZARD_CANCEL", "Cancel", UserCredentials)
        btnHelp.Text = CultureUtility.GetCultureLocal("BTN_WIZARD_HELP", "&Help", UserCredentials)
    End Sub

    ''' <summary>
    ''' Sets the button texts from the culture strings of the user's culture. Without
    ''' credentials, and for strings not localized, the English texts stay.
    ''' </summary>
    Public Sub DoLocalization(ByVal UserCredentials As UserCredentials)
        SetTexts(UserCredentials)
    End Sub

    ''' <summary>
    ''' Adds the next step. The panel is put on the parent form if it is not there yet. Only the
    ''' current step's panel is visible, sized to the area above the bar when it is shown.
    ''' </summary>
    Public Sub AddPanel(ByVal Panel As Control)
        If Panel.Parent Is Nothing AndAlso Parent IsNot Nothing Then Parent.Controls.Add(Panel)
        mPanels.Add(Panel)
        ShowStep()
    End Sub

    Private Sub FitPanel(ByVal Panel As Control)
        If Parent Is Nothing Then Return
        Parent.PerformLayout()
        Panel.SetBounds(0, 0, Parent.ClientSize.Width, Top)
    End Sub

    ''' <summary>
    ''' The zero-based index of the panel shown. Values outside the added panels are clamped.
    ''' </summary>
    Public Property CurrentStep() As Integer
        Get
            Return mStep
        End Get
        Set(ByVal Value As Integer)
            mStep = Math.Max(0, If(mPanels.Count > 0, Math.Min(Value, mPanels.Count - 1), Value))
            ShowStep()
        End Set
    End Property

    Public Property ShowBack() As Boolean
        Get
            Return mShow(btnBack)
        End Get
        Set(ByVal Value As Boolean)
            SetShow(btnBack, Value)
        End Set
    End Property

    Public Property ShowNext() As Boolean
        Get
            Return mShow(btnNext)
        End Get
        Set(ByVal Value As Boolean)
            SetShow(btnNext, Value)
        End Set
    End Property

    Public Property ShowFinish() As Boolean
        Get
            Return mShow(btnFinish)
        End Get
        Set(ByVal Value As Boolean)
            SetShow(btnFinish, Value)
        End Set
    End Property

    Public Property ShowCancel() As Boolean
        Get
            Return mShow(btnCancel)
        End Get
        Set(ByVal Value As Boolean)
            SetShow(btnCancel, Value)
        End Set
    End Property

    Public Property ShowHelp() As Boolean
        Get
            Return mShow(btnHelp)
        End Get
        Set(ByVal Value As Boolean)
            SetShow(btnHelp, Value)
        End Set
    End Property

    Public Property ShowLine() As Boolean
        Get
            Return mShowLine
        End Get
        Set(ByVal Value As Boolean)
            mShowLine = Value
            lblLine.Visible = Value
        End Set
    End Property
    Private mShowLine As Boolean = True

    ''' <summary>
    ''' Back is also disabled on the first step, Next on the last, and Finish before the last.
    ''' </summary>
    Public Property BackEnabled() As Boolean
        Get
            Return mEnabled(btnBack)
        End Get
        Set(ByVal Value As Boolean)
            mEnabled(btnBack) = Value
            ShowStep()
        End Set
    End Property

    Public Property NextEnabled() As Boolean
        Get
            Return mEnabled(btnNext)
        End Get
        Set(ByVal Value As Boolean)
            mEnabled(btnNext) = Value
            ShowStep()
        End Set
    End Property

    Public Property FinishEnabled() As Boolean
        Get
            Return mEnabled(btnFinish)
        End Get
        Set(ByVal Value As Boolean)
            mEnabled(btnFinish) = Value
            ShowStep()
        End Set
    End Property

    Public Property CancelEnabled() As Boolean
        Get
            Return mEnabled(btnCancel)
        End Get
        Set(ByVal Value As Boolean)
            mEnabled(btnCancel) = Value
            ShowStep()
        End Set
    End Property

    Public Property HelpEnabled() As Boolean
        Get
            Return mEnabled(btnHelp)
        End Get
        Set(ByVal Value As Boolean)
            mEnabled(btnHelp) = Value
            ShowStep()
        End Set
    End Property

    Private Sub SetShow(ByVal b As Button, ByVal Value As Boolean)
        mShow(b) = Value
        b.Visible = Value
        PerformLayout()
    End Sub

    Private Sub ShowStep()
        For i As Integer = 0 To mPanels.Count - 1
            If i = mStep Then FitPanel(mPanels(i))
            mPanels(i).Visible = (i = mStep)
        Next
        Dim last As Boolean = mStep >= mPanels.Count - 1
        btnBack.Enabled = mEnabled(btnBack) AndAlso mStep > 0
        btnNext.Enabled = mEnabled(btnNext) AndAlso Not last
        btnFinish.Enabled = mEnabled(btnFinish) AndAlso last
        btnCancel.Enabled = mEnabled(btnCancel)
        btnHelp.Enabled = mEnabled(btnHelp)
    End Sub

    ''' <summary>
    ''' The shown buttons sit right-aligned in the order Back, Next, Finish, Cancel, Help.
    ''' </summary>
    Protected Overrides Sub OnLayout(ByVal e As LayoutEventArgs)
        MyBase.OnLayout(e)
        If mShow Is Nothing Then Return
        Dim x As Integer = ClientSize.Width - 6
        For Each b As Button In New Button() {btnHelp, btnCancel, btnFinish, btnNext, btnBack}
            If mShow(b) Then
                x -= b.Width
                b.Location = New Point(x, ClientSize.Height - b.Height - 2)
                x -= 6
            End If
        Next
    End Sub

    Private Sub btnBack_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnBack.Click
        CurrentStep = mStep - 1
    End Sub

    Private Sub btnNext_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnNext.Click
        Dim bCancel As Boolean = False
        RaiseEvent BeforeNext(bCancel)
        If Not bCancel Then CurrentStep = mStep + 1
    End Sub

    Private Sub btnFinish_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnFinish.Click
        Dim bCancel As Boolean = False
        RaiseEvent BeforeFinish(bCancel)
        If Not bCancel Then CloseForm(DialogResult.OK)
    End Sub

    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnCancel.Click
        Dim bCancel As Boolean = False
        RaiseEvent BeforeCancel(bCancel)
        If Not bCancel Then CloseForm(DialogResult.Cancel)
    End Sub

    Private Sub btnHelp_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnHelp.Click
        RaiseEvent HelpClick(Me, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' A modal form closes by getting its DialogResult; any other form is closed as well.
    ''' </summary>
    Private Sub CloseForm(ByVal Result As DialogResult)
        Dim f As Form = FindForm()
        If f Is Nothing Then Return
        f.DialogResult = Result
        If Not f.Modal Then f.Close()
    End Sub
End Class
