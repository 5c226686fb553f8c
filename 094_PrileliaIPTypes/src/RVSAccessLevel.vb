' Serializable access level of allow, deny or read-only, numbered from 1.
Imports System.Runtime.InteropServices

<Serializable()> _
Public Enum RVSAccessLevel
    Allow = 1
    Deny = 2
    [Readonly] = 3
End Enum
