Imports Zallevia.Framework.DataServices
Imports Zallevia.Framework.BusinessLogic.GenericEntity

''' <summary>
''' The Zallevia Framework can support a plug-in form of allowing free text, User Defined Views
''' to be executed from within the Zallevia Client interface.&nbsp;&nbsp;See the Views
''' documentation in the Zallevia Resource Center for more information.
''' </summary>
''' <remarks></remarks>
Public Interface IZalleviaViewDialog
    ''' <summary>
    ''' Both NewView overloads start from an entity ID. LoadView instead opens an existing view
    ''' by its ViewID.
    ''' </summary>
    Sub NewView(ByVal Application As ValroVan, ByVal EntityID As Long)
    Sub NewView(ByVal Application As ValroVan, ByVal EntityID As Long, ByVal ViewCategoryID As Long)
    Sub LoadView(ByVal Application As ValroVan, ByVal ViewID As Long)

    ''' <summary>
    ''' The property is read-only, so callers can use the entity but cannot swap it for another.
    ''' </summary>
    ReadOnly Property ViewsEntityObject() As MitaNexBase
    Function ShowViewsDialog() As DialogResult
    ''' <summary>
    ''' This overload matches the Windows Forms ShowDialog(owner) pattern, which lets the caller
    ''' pass the window that owns the dialog.
    ''' </summary>
    Function ShowViewsDialog(ByVal owner As IWin32Window) As DialogResult
End Interface
