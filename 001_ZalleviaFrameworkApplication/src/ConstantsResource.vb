''' <summary>
''' Names the resources of Constants: ConstantsResource.resx, embedded under this class's full name.
''' </summary>
Friend NotInheritable Class ConstantsResource
    Private Sub New()
    End Sub
End Class
