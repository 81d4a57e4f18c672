''' <summary>
''' Multi-select support levels, numbered 0 to 2. NotSupported is 0 and the default.
''' </summary>
Public Enum FieldGUITypeMultiSelect
    NotSupported
    SupportedStandardDialog
    SupportedCustomDialog
End Enum
