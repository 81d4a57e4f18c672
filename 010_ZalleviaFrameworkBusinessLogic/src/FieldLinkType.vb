''' <summary>
''' Standard is 0 and the default, and Embedded is 1.
''' </summary>
Public Enum FieldLinkType
    Standard
    Embedded
End Enum
