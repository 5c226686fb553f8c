''' <summary>
''' The aged debtors and creditors report's licence, in the form of the other IxleVo modules'
''' licences: ProductCode and EnterpriseProductCode are the same.
''' </summary>
Public Class AgedDebtorsLicence
    Inherits Prilelia.API.Framework.Licence.LicenceService

    Public Overrides ReadOnly Property EnterpriseProductCode As String
        Get
            Return ProductCode
        End Get
    End Property

    Public Overrides ReadOnly Property ProductCode As String
        Get
            Return "AgedDebtorsAPI"
        End Get
    End Property
End Class
