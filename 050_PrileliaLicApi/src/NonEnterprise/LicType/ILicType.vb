' Contract for items that expose a read-only LicenceType value.
Namespace NonEnterprise.LicType
Public Interface ILicType
    ReadOnly Property LicenceType As LicenceType
End Interface
End Namespace
