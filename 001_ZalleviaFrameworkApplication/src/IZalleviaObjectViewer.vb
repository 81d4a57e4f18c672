Imports Zallevia.Framework.DataServices
Imports Zallevia.Framework.BusinessLogic.GenericEntity
''' <summary>
''' 	the iObjectViewer is an interface used by dynamic form display object
''' </summary>
''' <remarks>
''' </remarks>
Public Interface IZalleviaObjectViewer
    ''' <summary>
    ''' 	the following should be on the controls to use a viewer
    ''' </summary>
    ''' <remarks></remarks>
    Property EntityName() As String
    Property RecordID() As Long

    ''' <summary>
    ''' GE is ByRef, so an implementation may replace the caller's entity reference. The
    ''' read-only dialogs take GE ByVal and cannot replace it.
    ''' </summary>
    Sub Show(ByRef GE As MitaNexBase)
    Function ShowDialog(ByRef GE As MitaNexBase) As DialogResult
    Function ShowDialog(ByRef GE As MitaNexBase, ByVal parentForm As Form) As DialogResult
    Sub ShowReadOnlyDialog(ByVal GE As MitaNexBase)
    Sub ShowReadOnlyDialog(ByVal GE As MitaNexBase, ByVal parentForm As Form)
    ''' <summary>
    ''' Unlike the other ShowDialog overloads, this one takes a flag that decides whether a
    ''' dialog is used.
    ''' </summary>
    Function DisplayViewer(ByRef GE As MitaNexBase, ByVal ShowDialog As Boolean, ByVal parentForm As Form) As DialogResult
    Sub EntitySaved(ByVal RecordID As Long)
End Interface
