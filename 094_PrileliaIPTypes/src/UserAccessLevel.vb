''' <summary>
''' Numbered from 1, so a default value of 0 names no member.
''' </summary>
Public Enum UserAccessLevel
    FullAccess = 1
    NoAccess = 2
    [Readonly] = 3
    FieldLevel = 4
End Enum
