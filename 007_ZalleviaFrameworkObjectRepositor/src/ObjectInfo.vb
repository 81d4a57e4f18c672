''' <summary>
''' Holds object info properties
''' </summary>
Public Structure ObjectInfo
    ''' <summary>
    ''' Value type, so an assignment copies all five fields.
    ''' </summary>
    Public Name As String
    Public ID As Long
    Public ObjectType As String
    Public PackageName As String
    Public Version As String
End Structure
