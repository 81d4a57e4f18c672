Imports Zallevia.Framework.AttributeManagement.Exceptions

''' <summary>
''' Finds the settings declared with Attribute on a type, and keeps in-memory overrides of their
''' values for the life of the process.
''' </summary>
Public NotInheritable Class AttributeManager
    Private Shared ReadOnly mOverrides As New Dictionary(Of String, Object)

    Private Sub New()
    End Sub

    ''' <summary>
    ''' The setting Name declared on OwnerType or its base types; the name must match exactly.
    ''' </summary>
    Public Shared Function GetAttribute(ByVal OwnerType As Type, ByVal Name As String) As Attribute
        For Each declared As Attribute In OwnerType.GetCustomAttributes(GetType(Attribute), True)
            If declared.Name = Name Then
                Dim value As Object = Nothing
                SyncLock mOverrides
                    If Not mOverrides.TryGetValue(Key(OwnerType, Name), value) Then Return declared
                End SyncLock
                Return declared.WithValue(value)
            End If
        Next
        Throw New AttributeNotFoundException(OwnerType, Name)
    End Function

    ''' <summary>
    ''' Sets the value that GetAttribute hands back for this setting of OwnerType from now on.
    ''' </summary>
    Public Shared Sub OverrideInMemoryAttributeValue(ByVal Attribute As Attribute, ByVal Value As Object, ByVal OwnerType As Type)
        If Attribute.IsReadOnly Then
            Throw New AttributeManagerConfigurationException(Attribute.Name & " is read-only.")
        End If
        SyncLock mOverrides
            mOverrides(Key(OwnerType, Attribute.Name)) = Value
        End SyncLock
    End Sub

    Private Shared Function Key(ByVal OwnerType As Type, ByVal Name As String) As String
        Return OwnerType.AssemblyQualifiedName & "|" & Name
    End Function
End Class
