Namespace Interfaces
    ''' <summary>
    ''' A class whose settings are read through AttributeManager.
    ''' </summary>
    Public Interface ISupportsAttributes
        Function GetAttribute(ByVal Name As String) As Attribute
    End Interface
End Namespace
