' Fixes the enterprise and standard product codes that the inherited LicenceService reads for this
' journals module.
Imports Prilelia.API.Framework.Licence

Public Class NLJournalsExLicence
    Inherits LicenceService

    Public Overrides ReadOnly Property EnterpriseProductCode As String
        Get
            Return "E1000NLJENPR"
        End Get
    End Property

    Public Overrides ReadOnly Property ProductCode As String
        Get
            Return "E1000NLJSTPR"
        End Get
    End Property
End Class
