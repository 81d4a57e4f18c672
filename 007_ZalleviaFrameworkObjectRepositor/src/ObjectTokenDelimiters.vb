Namespace Global.Zallevia.Framework.Metadata

    ''' <summary>
    ''' Separators of the parts of a fully qualified object name, such as "Package.Object".
    ''' </summary>
    Public NotInheritable Class ObjectTokenDelimiters
        Public Const NamespaceSeparator As String = "."
    End Class

End Namespace
