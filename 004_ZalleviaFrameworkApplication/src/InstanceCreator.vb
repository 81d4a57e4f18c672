''' <summary>
''' Creates an object of a class that is known only by its assembly and full class name, such as a
''' plug-in or a part that must not be referenced at compile time.
''' </summary>
Public NotInheritable Class InstanceCreator
    Private Sub New()
    End Sub

    Public Shared Function CreateInstance(ByVal AssemblyName As String, ByVal ClassName As String, ByVal ParamArray Arguments() As Object) As Object
        Return Activator.CreateInstance(Reflection.Assembly.Load(AssemblyName).GetType(ClassName, True), Arguments)
    End Function
End Class
