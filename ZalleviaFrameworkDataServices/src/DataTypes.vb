''' <summary>
''' The data set that the data layer hands back, so that callers can rely on its type.
''' </summary>
<Serializable()> _
Public Class ZalleviaDataSet
    Inherits DataSet
End Class

''' <summary>
''' A server and database, such as the place a transfer mapping is stored.
''' </summary>
Public Class DataLocation
    Public Server As String = ""
    Public Database As String = ""
End Class

''' <summary>
''' The colour schemes a user can pick for the framework's forms.
''' </summary>
Public Enum ZalleviaColorScheme
    [Default] = 0
    Office2007
    Blue
    LightBlue
    Silver
    Black
    Gray
    Olive
    Classic
    Sunset
    XPBlue
    XPGray
    XPSilver
    Light
    Dark
    High_Contrast
End Enum

''' <summary>
''' A user's user-interface preferences.
''' </summary>
Public Class ZalleviaUISettings
    Public ColorScheme As ZalleviaColorScheme = ZalleviaColorScheme.Default
End Class
