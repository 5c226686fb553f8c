''' <summary>
''' Licence service that returns two fixed product codes, enterprise and standard. StockAPIBase
''' chooses it when IsExcelerator is true.
''' </summary>
Public Class StockExLicence
    Inherits Prilelia.API.Framework.Licence.LicenceService

    Public Overrides ReadOnly Property EnterpriseProductCode As String
        Get
            Return "ES200STMENPR"
        End Get
    End Property

    Public Overrides ReadOnly Property ProductCode As String
        Get
            Return "ES200STMSTPR"
        End Get
    End Property

End Class
