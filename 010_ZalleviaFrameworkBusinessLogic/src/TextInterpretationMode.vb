''' <summary>
''' None is 0 and the default. Values follow declaration order up to 4.
''' </summary>
Public Enum TextInterpretationMode
    None
    RTF
    HTML
    Text
    BusinessDocument
End Enum
