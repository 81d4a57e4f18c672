Namespace Exceptions
    ''' <summary>
    ''' A setting was asked for that the type does not declare.
    ''' </summary>
    <Serializable()> _
    Public Class AttributeNotFoundException
        Inherits ApplicationException

        Public Sub New(ByVal OwnerType As Type, ByVal Name As String)
            MyBase.New("Attribute '" & Name & "' is not declared on " & OwnerType.FullName & ".")
        End Sub
    End Class

    ''' <summary>
    ''' A setting or the service it configures cannot be used as configured.
    ''' </summary>
    <Serializable()> _
    Public Class AttributeManagerConfigurationException
        Inherits ApplicationException

        Public Sub New(ByVal Message As String)
            MyBase.New(Message)
        End Sub
    End Class
End Namespace
