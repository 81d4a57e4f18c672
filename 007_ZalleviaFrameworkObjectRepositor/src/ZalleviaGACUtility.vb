Namespace Global.Zallevia.Framework.GACUtility

    Public NotInheritable Class ZalleviaGACUtility

        ''' <summary>
        ''' Returns whether the assembly in the given file is installed in the global assembly cache.
        ''' A file that is no assembly, or an assembly that cannot be found, gives False.
        ''' </summary>
        Public Shared Function IsInGAC(ByVal FileName As String) As Boolean
            Try
                Return Reflection.Assembly.ReflectionOnlyLoad(Reflection.AssemblyName.GetAssemblyName(FileName).FullName).GlobalAssemblyCache
            Catch ex As Exception
                Return False
            End Try
        End Function

    End Class

End Namespace
