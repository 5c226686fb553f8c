' Names the levels a policy can apply to, numbered 0 to 7.
Option Strict On

Public Enum PolicyTo
    Company = 2
    Role = 3
    User = 4
    AllCompanies = 5
    AllRoles = 6
    System = 1
    None = 0
    [Default] = 7
End Enum
