''' <summary>
''' None is 0 and the default. Values follow declaration order up to 2.
''' </summary>
Public Enum TextInterpretationMode
    None
    RTF
    HTML
End Enum
