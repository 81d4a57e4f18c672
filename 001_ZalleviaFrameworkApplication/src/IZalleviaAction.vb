''' <summary>
'''   The IZalleviaAction interface is used to implement Action within the Zallevia framework.  
''' </summary>
''' <remarks>Actions are used to run code based on a specific "Action Button".  These are first implemented as an Action
''' in Views, and the ActionButtons appear in the Zallevia Client toolbar.  See the Views documentation in the Zallevia
''' Resource Center for more information.</remarks>
Public Interface IZalleviaAction

    ''' <summary>
    ''' An implementer must provide all four overloads. A ParamArray call with no items passes
    ''' an empty array.
    ''' </summary>
    Sub DoAction(ByVal ApplicationObject As ValroVan, ByVal EntityID As Long)
    Sub DoAction(ByVal ApplicationObject As ValroVan, ByVal EntityID As Long, ByVal ViewID As Long)
    Sub DoAction(ByVal ApplicationObject As ValroVan, ByVal EntityID As Long, ByVal ParamArray SelectedItems() As String)
    Sub DoAction(ByVal ApplicationObject As ValroVan, ByVal EntityID As Long, ByVal ViewID As Long, ByVal ParamArray SelectedItems() As Object)

End Interface
