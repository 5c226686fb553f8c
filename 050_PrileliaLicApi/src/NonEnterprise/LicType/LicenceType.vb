' Licence kinds that ILicType items carry: Standard and TerminalCitrix.
Namespace NonEnterprise.LicType
Public Enum LicenceType
    Standard
    TerminalCitrix
End Enum
End Namespace
