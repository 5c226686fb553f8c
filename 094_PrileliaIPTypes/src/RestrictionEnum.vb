' Restriction levels numbered from zero, so Full is the default value.
Option Strict On

Public Enum RestrictionEnum
   Full = 0
   [Readonly] = 1
   Write = 2
   NoAccess = 3
   FieldLevel = 4
End Enum
