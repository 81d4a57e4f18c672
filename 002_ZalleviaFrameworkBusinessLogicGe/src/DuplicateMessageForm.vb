''' <summary>
''' A Form User Interface used by the Zallevia Application to display a Duplicate Check Message Action to the User
''' </summary>
Partial Public Class DuplicateMessageForm

    ''' <summary>
    ''' This keeps the enum's default value until a button is clicked.
    ''' </summary>
    Dim mDupeAction As DuplicateCheckMessageAction

    ''' <summary>
    ''' Constructor to initialize the object and component
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Configures the UI elements
    ''' </summary>
    ''' <param name="Message">The duplicate check message to display</param>
    ''' <param name="EntityDisplayName">The name of the entity to display</param>
    Public Sub Config(ByVal Message As String, ByVal EntityDisplayName As String)
        ' Me.Text from the resources is used as a format string, so the entity name fills its {0}
        ' placeholder. A second call finds no placeholder left and leaves the caption unchanged.
        Me.Text = String.Format(Me.Text, EntityDisplayName)
        Me.lblMessage.Text = Message
    End Sub

    ''' <summary>
    ''' The Duplicate Check Action selected by the user
    ''' </summary>
    Public ReadOnly Property DuplicateAction() As DuplicateCheckMessageAction
        Get
            Return mDupeAction
        End Get
    End Property

    ''' <summary>
    ''' Save Button Clicked - set the DuplicateCheckMessageAction and close
    ''' </summary>
    ''' <param name="sender">the object raising the event. this is btnSaveRecord</param>
    Private Sub btnSaveRecord_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnSaveRecord.Click
        mDupeAction = DuplicateCheckMessageAction.SaveRecord
        DialogResult = Windows.Forms.DialogResult.OK


    End Sub

    ''' <summary>
    ''' View Duplicates Clicked - set the DuplicateCheckMessageAction and close
    ''' </summary>
    ''' <param name="sender">the object raising the event. this is btnViewDuplicates</param>
    Private Sub btnViewDuplicates_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnViewDuplicates.Click
        ' The Enter key also lands here, since this button is the form's AcceptButton.
        mDupeAction = DuplicateCheckMessageAction.ViewDuplicates
        DialogResult = Windows.Forms.DialogResult.OK

    End Sub

    ''' <summary>
    ''' Cancel Save button pressed or ESC key pressed. close the form.
    ''' </summary>
    ''' <param name="sender">the object raising the event. this is btnCancelSave</param>
    Private Sub btnCancelSave_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnCancelSave.Click
        mDupeAction = DuplicateCheckMessageAction.CancelSave
        ' This returns OK even though the button's DialogResult is Cancel, because this handler
        ' runs after the button sets it. Callers must read DuplicateAction, not DialogResult, to
        ' detect a cancel.
        DialogResult = Windows.Forms.DialogResult.OK

    End Sub

End Class
