''' <summary>
''' Licence service that returns two fixed product codes. StockAPIBase chooses it when IsExcelerator
''' is false.
''' </summary>
Public Class StockLicence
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
