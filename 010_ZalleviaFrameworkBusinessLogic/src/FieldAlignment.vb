''' <summary>
''' Field alignment choices, numbered 0 to 3. SystemDefault is 0 and the default.
''' </summary>
Public Enum FieldAlignment
    SystemDefault
    Left
    Center
    Right
End Enum
