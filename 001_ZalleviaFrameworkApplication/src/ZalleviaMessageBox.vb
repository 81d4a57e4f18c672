Imports Zallevia.Framework.BusinessLogic
Imports Zallevia.Framework.DataServices
Imports Zallevia.Framework.ExceptionManagement

''' <summary>
''' The framework's message box. The Culture forms look the text and the caption up as culture
''' strings (key and default text), turn each {br} into a line break and fill {0}, {1}, ... from
''' Args. With credentials that allow no user interface (a silent run) nothing is shown: the
''' message is published instead and the answer is the one that goes on with no action.
''' </summary>
Public Class ZalleviaMessageBox

    Public Shared Function CultureMsgBox(ByVal MessageKey As String, ByVal DefaultMessage As String, ByVal UserCredentials As UserCredentials, ByVal Style As MsgBoxStyle, ByVal DefaultCaption As String, ByVal CaptionKey As String, Optional ByVal Args() As String = Nothing) As MsgBoxResult
        Return CultureMsgBox(MessageKey, DefaultMessage, UserCredentials, Nothing, Style, DefaultCaption, CaptionKey, Args)
    End Function

    Public Shared Function CultureMsgBox(ByVal MessageKey As String, ByVal DefaultMessage As String, ByVal UserCredentials As UserCredentials, ByVal Owner As Form, ByVal Style As MsgBoxStyle, ByVal DefaultCaption As String, ByVal CaptionKey As String, ByVal Args() As String) As MsgBoxResult
        Dim text As String = Localize(MessageKey, DefaultMessage, UserCredentials)
        If Args IsNot Nothing AndAlso Args.Length > 0 Then text = String.Format(text, Args)
        Return ShowBox(text, Style, Localize(CaptionKey, DefaultCaption, UserCredentials), Owner, UserCredentials)
    End Function

    ''' <summary>
    ''' The message text is its own culture string name.
    ''' </summary>
    Public Shared Function CultureMsgBox(ByVal Message As String, ByVal UserCredentials As UserCredentials, ByVal Style As MsgBoxStyle, ByVal Caption As String, ByVal Args() As String) As MsgBoxResult
        Return CultureMsgBox(Message, Message, UserCredentials, Nothing, Style, Caption, Caption, Args)
    End Function

    Public Shared Function ShowMsgBox(ByVal Message As String, ByVal Style As MsgBoxStyle, ByVal Caption As String) As MsgBoxResult
        Return ShowBox(Message, Style, Caption, Nothing, Nothing)
    End Function

    Public Shared Sub Show(ByVal Message As String)
        ShowBox(Message, MsgBoxStyle.Exclamation, Constants.MessageBoxCaption(), Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Detail, such as the error text, follows the message after a blank line.
    ''' </summary>
    Public Shared Sub Show(ByVal Message As String, ByVal Detail As String, ByVal Caption As String)
        ShowBox(Message & Environment.NewLine & Environment.NewLine & Detail, MsgBoxStyle.Exclamation, Caption, Nothing, Nothing)
    End Sub

    Private Shared Function Localize(ByVal Key As String, ByVal DefaultText As String, ByVal UserCredentials As UserCredentials) As String
        Dim text As String = DefaultText
        If Not String.IsNullOrEmpty(Key) AndAlso Not String.IsNullOrEmpty(DefaultText) Then text = CultureUtility.GetCultureLocal(Key, DefaultText, UserCredentials)
        If text Is Nothing Then Return ""
        Return text.Replace("{br}", Environment.NewLine)
    End Function

    Private Shared Function ShowBox(ByVal Text As String, ByVal Style As MsgBoxStyle, ByVal Caption As String, ByVal Owner As Form, ByVal UserCredentials As UserCredentials) As MsgBoxResult
        If UserCredentials IsNot Nothing AndAlso Not UserCredentials.AllowGUI Then
            ExceptionManager.Publish(New ZalleviaApplicationException(Caption & ": " & Text))
            Select Case Style And 7
                Case MsgBoxStyle.OkOnly : Return MsgBoxResult.Ok
                Case MsgBoxStyle.AbortRetryIgnore : Return MsgBoxResult.Abort
                Case MsgBoxStyle.YesNo : Return MsgBoxResult.No
                Case Else : Return MsgBoxResult.Cancel
            End Select
        End If
        Dim buttons As MessageBoxButtons = CType(Style And 7, MessageBoxButtons)
        Dim icon As MessageBoxIcon = CType(Style And &H70, MessageBoxIcon)
        Dim defaultButton As MessageBoxDefaultButton = CType(Style And &H300, MessageBoxDefaultButton)
        Return CType(System.Windows.Forms.MessageBox.Show(Owner, Text, Caption, buttons, icon, defaultButton), MsgBoxResult)
    End Function
End Class

''' <summary>
''' Writes a message that the user has already been shown to the session's exception log.
''' </summary>
Public Class MessageBox
    Public Sub LogMessage(ByVal Message As String, ByVal Detail As String, ByVal Caption As String)
        ExceptionManager.Publish(New ZalleviaApplicationException(Caption & ": " & Message & Environment.NewLine & Detail))
    End Sub
End Class
