''' <summary>
''' The entity object of a sub-type record when the sub-type names no data plug-in of its own
''' (ZalleviaSubType.CreateSubTypeGE).
''' </summary>
Public Class ZalleviaGenericSubType
    Inherits MitaNex
End Class
