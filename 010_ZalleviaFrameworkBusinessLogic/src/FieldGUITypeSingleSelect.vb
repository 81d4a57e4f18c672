''' <summary>
''' NotSupported is 0, so an uninitialized value means not supported.
''' </summary>
Public Enum FieldGUITypeSingleSelect
    NotSupported
    Supported
End Enum
