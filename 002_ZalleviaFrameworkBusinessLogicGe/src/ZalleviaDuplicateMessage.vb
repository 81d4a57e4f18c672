Imports System.Windows.Forms
Imports Zallevia.Framework.BusinessLogic
Imports Zallevia.Framework.Application
Imports Zallevia.Framework.DataServices

''' <summary>
''' this class is instantiated automatically when a save record is committed for a record that
''' needs a unique check. This OOTB behavior change from MitaNexBase control class 
''' in components as of 4.0, so individual entities can be configured to use unique constraint
''' and/or duplicate checks automatically. previously, the duplicate check had to be implemented
''' autonomously, a logic which is centralized in this class
''' </summary>
''' <remarks></remarks>
Public Class ZalleviaDuplicateMessage
    Implements IZalleviaDuplicateMessage

    ''' <summary>
    ''' Only set in the Duplicate branch when the parent GE has credentials; otherwise it stays
    ''' Nothing and is passed on as such.
    ''' </summary>
    Private mCredentials As UserCredentials
    Private mDuplicateIDs() As Long
    Private mDuplicateResult As DuplicateCheckResult
    Private mParentGE As MitaNexBase


    ''' <summary>
    ''' display message box, form or other external notification to subscriber
    ''' </summary>
    ''' <returns>DuplicateCheckMessageAction enum indicating which action is desired</returns>
    ''' <remarks></remarks>
    Public Function Display() As DuplicateCheckMessageAction Implements IZalleviaDuplicateMessage.Display
        ' Stays 0 when no IDs were set, and the message is still shown with that count.
        Dim cnt As Integer = 0
        If Not mDuplicateIDs Is Nothing Then
            cnt = mDuplicateIDs.Length
        End If
        ' Only Duplicate and PotentialDuplicate put anything in front of the user.
        Select Case mDuplicateResult

            Case DuplicateCheckResult.Duplicate
                Dim caption As String = GEConstants.DuplicateCheckMessageCaption(mParentGE.EntityDisplayName)
                If Not mParentGE Is Nothing AndAlso Not mParentGE.UserCredentials Is Nothing Then
                    mCredentials = mParentGE.UserCredentials
                End If
                Dim mesg As String = String.Format(CultureUtility.GetCultureLocal(StringDecoder.Decode("ᒪᓙᓝᓒᓏᓢᒰᓎᓗᓎᓛᓒᓌᒮᓗᓝᓒᓝᓢᒗᒪᓙᓝᓒᓏᓢᒭᓞᓙᓕᓒᓌᓊᓝᓎᒶᓎᓜᓜᓊᓐᓎᒗᒭᓒᓜᓙᓕᓊᓢᒗᒭᓞᓙᓕᓒᓌᓊᓝᓎ"), StringDecoder.Decode("ᓤᒙᓦᒉᒭᓞᓙᓕᓒᓌᓊᓝᓎᒉᒬᓑᓎᓌᓔ"), mCredentials), mParentGE.EntityDisplayNameWCulture)
                Dim qsMesg As String
                ' More than one duplicate ID selects a different culture text; one or none use
                ' the other text.
                If cnt > 1 Then
                    qsMesg = CultureUtility.GetCultureLocal(StringDecoder.Decode("ᒪᓙᓝᓒᓏᓢᒰᓎᓗᓎᓛᓒᓌᒮᓗᓝᓒᓝᓢᒗᒪᓙᓝᓒᓏᓢᒭᓞᓙᓕᓒᓌᓊᓝᓎᒶᓎᓜᓜᓊᓐᓎᒗᒭᓒᓜᓙᓕᓊᓢᒗᒭᓞᓙᓕᓒᓌᓊᓝᓎᒻᓎᓌᓘᓛᓍᒭᓊᓝᓊᓋᓊᓜᓎ"), GEConstants.ExactDuplicateRecordQueryMessage(cnt), mCredentials)
                Else
                    qsMesg = CultureUtility.GetCultureLocal(StringDecoder.Decode("ᒪᓙᓝᓒᓏᓢᒰᓎᓗᓎᓛᓒᓌᒮᓗᓝᓒᓝᓢᒗᒪᓙᓝᓒᓏᓢᒭᓞᓙᓕᓒᓌᓊᓝᓎᒶᓎᓜᓜᓊᓐᓎᒗᒭᓒᓜᓙᓕᓊᓢᒗᒭᓞᓙᓕᓒᓌᓊᓝᓎᒻᓎᓌᓘᓛᓍ"), GEConstants.ExactDuplicateRecordQueryMessage(cnt), mCredentials)
                End If
                Dim Result As MsgBoxResult = ZalleviaMessageBox.CultureMsgBox(qsMesg, mCredentials, MsgBoxStyle.YesNo Or MsgBoxStyle.Question, mesg, Nothing)
                ' Only Yes goes on to ActionPerformCheck; No or any other result cancels the
                ' save.
                If Result = MsgBoxResult.Yes Then
                    Return DuplicateCheckMessageAction.ActionPerformCheck
                Else
                    Return DuplicateCheckMessageAction.ActionCancel
                End If
            Case DuplicateCheckResult.PotentialDuplicate


                Dim mesg As String = GEConstants.PotentialDuplicateRecordQueryMessage(cnt)
                ' Potential duplicates use a form rather than a message box, and the chosen
                ' action is read back from the form.
                Using frm As New DuplicateMessageForm
                    frm.Config(mesg, mParentGE.EntityDisplayName)
                    Dim dr As DialogResult = frm.ShowDialog()

                    ' Only Cancel and OK are mapped to an action.
                    Select Case dr
                        Case DialogResult.Cancel
                            Return DuplicateCheckMessageAction.ActionCancel
                        Case DialogResult.OK
                            ' The form is still referenced after ShowDialog returns, so the choice
                            ' made on it can be read here.
                            Return frm.DuplicateAction
                    End Select
                End Using
        End Select

    End Function

    ''' <summary>
    ''' apply the duplicate check result from the save record method
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public WriteOnly Property DuplicateResult() As DuplicateCheckResult Implements IZalleviaDuplicateMessage.DuplicateResult
        Set(ByVal Value As DuplicateCheckResult)
            mDuplicateResult = Value
        End Set
    End Property

    ''' <summary>
    ''' apply the ID array of records that were found in the save record's dupecheck call
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public WriteOnly Property DuplicateIDs() As Long() Implements IZalleviaDuplicateMessage.DuplicateIDs
        Set(ByVal Value As Long())
            ' Stores the caller's array itself, not a copy, so later changes by the caller
            ' show up in the count.
            mDuplicateIDs = Value
        End Set
    End Property
    ''' <summary>
    ''' apply the parent GE calling object
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public WriteOnly Property GE() As MitaNexBase Implements IZalleviaDuplicateMessage.GE
        Set(ByVal Value As MitaNexBase)
            ' Must be set before Display, since both branches read EntityDisplayName from it.
            mParentGE = Value
        End Set
    End Property
End Class
