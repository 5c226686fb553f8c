' Supply the pair of licence product codes for the supplier price list API. SupplierPriceListAPI
' picks SupplierPriceListExLicence when IsExcelerator is true and SupplierPriceListLicence
' otherwise. Both classes return the same two codes, with EnterpriseProductCode and ProductCode
' swapped between them.
Imports Prilelia.API.Framework.Licence

Public Class SupplierPriceListExLicence
    Inherits LicenceService

    Public Overrides ReadOnly Property EnterpriseProductCode As String
        Get
            Return "ES200SPLENPR"
        End Get
    End Property

    Public Overrides ReadOnly Property ProductCode As String
        Get
            Return "ES200SPLSTPR"
        End Get
    End Property
End Class

Public Class SupplierPriceListLicence
    Inherits LicenceService

    Public Overrides ReadOnly Property EnterpriseProductCode As String
        Get
            Return "ES200SPLSTPR"
        End Get
    End Property

    Public Overrides ReadOnly Property ProductCode As String
        Get
            Return "ES200SPLENPR"
        End Get
    End Property
End Class
