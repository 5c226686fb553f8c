' Names the access level an operation needs: read, write, or no restriction.
Namespace RVS

    Public Enum AccessLevelRequired
        ReadLevel
        WriteLevel
        NoRestrictions
    End Enum


End Namespace
