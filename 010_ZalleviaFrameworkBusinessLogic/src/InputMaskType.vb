''' <summary>
''' Input mask modes. Automatic is 0 and the default, and Manual is 1.
''' </summary>
Public Enum InputMaskType
    Automatic
    Manual
End Enum
