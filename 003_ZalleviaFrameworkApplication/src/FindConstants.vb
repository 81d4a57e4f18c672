Public Class FindConstants
    ''' <summary>
    ''' One shared manager serves every call; GetString without a culture uses the current UI
    ''' culture.
    ''' </summary>
    Private Shared mResourceManager As Resources.ResourceManager = New System.Resources.ResourceManager(GetType(FindConstants))

    ''' <summary>Encloses a search term of several words, as in "New York".</summary>
    Public Const chQuote As Char = """"c

    ''' <summary>
    ''' The where clause of a search none of whose terms fits the data type of any searched field:
    ''' it matches no record.
    ''' </summary>
    Public Const strNoMatchingResultsError As String = "1=0"

    ''' <summary>The wildcard of the LIKE patterns the search builds.</summary>
    Public Const strPrimarySearchWildCard As String = "%"

    Public Shared Function GenericFindConfigurationMessage(ByVal UserCredentials As Zallevia.Framework.DataServices.UserCredentials, ByVal EntityName As String) As String
        ' The resource text is a format string filled with EntityName, so its braces must stay
        ' valid for String.Format.
        Return String.Format(GetResourceString(StringShifter.ShiftChars("ᒯᒲᒷᒭᓈᒬᒸᒷᒯᒲᒰᓈᒻᒮᒺᒾᒲᒻᒮᒭ")), EntityName)
    End Function

    Public Shared Function FindSelectMessage() As String
        Return GetResourceString(StringShifter.ShiftChars("ᒯᒲᒷᒭᓈᒼᒮᒵᒮᒬᒽᓈᒶᒮᒼᒼᒪᒰᒮ"))
    End Function

    Public Shared Function GetFindRequiresFilterCaption() As String
        Return GetResourceString(StringShifter.ShiftChars("ᒯᒲᒷᒭᓈᒻᒮᒺᒾᒲᒻᒮᒼᓈᒯᒲᒵᒽᒮᒻ"))
    End Function

    Public Shared Function GetZalleviaFindCaption() As String
        Return GetResourceString(StringShifter.ShiftChars("ᒪᒹᒽᒲᒯᓂᓈᒯᒲᒷᒭᓈᒬᒪᒹᒽᒲᒸᒷ"))
    End Function

    Public Shared Function GetNoRecordsFoundMessage() As String
        Return GetResourceString(StringShifter.ShiftChars("ᒯᒲᒷᒭᓈᒷᒸᓈᒻᒮᒬᒸᒻᒭᒼᓈᒯᒸᒾᒷᒭ"))
    End Function

    Public Shared Function GetFindResultsErrorMessage() As String
        Return GetResourceString(StringShifter.ShiftChars("ᒯᒲᒷᒭᓈᒻᒮᒼᒾᒵᒽᒼᓈᒮᒻᒻᒸᒻ"))
    End Function

    ''' <summary>
    ''' Returns the key itself when the resource is absent, so callers never get Nothing and a
    ''' missing entry shows on screen as its key.
    ''' </summary>
    Public Shared Function GetResourceString(ByVal ResourceKey As String) As String
        Dim s As String = mResourceManager.GetString(ResourceKey)
        If s Is Nothing Then
            Return ResourceKey
        Else
            Return s
        End If
    End Function

End Class
