''' <summary>
''' Standard is 0 and the default, and Embedded is 1. The other members follow in declaration order.
''' </summary>
Public Enum FieldLinkType
    Standard
    Embedded
    LinkRecord
    SubType
    TranslateCode
    UseSourceValue
    EntityType
End Enum
