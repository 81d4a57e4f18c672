''' <summary>
''' NotSupported is 0, so an uninitialized value means not supported. None and ComboBox are the
''' names the find dialog uses for NotSupported and Supported.
''' </summary>
Public Enum FieldGUITypeSingleSelect
    NotSupported
    Supported
    None = NotSupported
    ComboBox = Supported
End Enum
