''' <summary>
''' In-place edit access levels. AllUsers is 0 and the default, and SpecifiedUsersGroups is 1.
''' </summary>
Public Enum InPlaceEditSecurity
    AllUsers
    SpecifiedUsersGroups
End Enum
