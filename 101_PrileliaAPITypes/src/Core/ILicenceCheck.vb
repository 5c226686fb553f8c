' Declares a licence summary lookup by product code and the current licence type.
Namespace Core
Public Interface ILicenceCheck
    Function GetLicenceSummary(productCode As String) As Licence.LicenceDataDTO
    ReadOnly Property LicenceType As Licence.LicenceType
End Interface
End Namespace
