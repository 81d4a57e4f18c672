''' <summary>
''' Three embedded link sharing modes, numbered 0 to 2. None is 0 and the default.
''' </summary>
Public Enum EmbeddedLinkSharingMode
    None
    StaticShare
    Dynamic
End Enum
