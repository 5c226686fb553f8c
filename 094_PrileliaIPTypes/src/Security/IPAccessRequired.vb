' Inside Security, names the access check needed, from user level to none.
Namespace Security
Public Enum IPAccessRequired
    UserLevel = 0
    CompanyLevel = 1
    ServiceAccess = 2
    ServiceRead = 3
    ServiceWrite = 4
    None = 5
End Enum
End Namespace
