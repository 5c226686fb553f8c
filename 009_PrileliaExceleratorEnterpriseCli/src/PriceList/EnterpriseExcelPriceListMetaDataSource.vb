Imports Prilelia.Excelerator.Enterprise.Common.Core

Namespace PriceList

    ''' <summary>
    ''' Initialises Enterprise Excelerator PriceList meta data source.
    ''' </summary>
    Public Class EnterpriseExcelPriceListMetaDataSource
        Inherits EnterpriseExcelMetaDataSource

        Protected Overrides ReadOnly Property GetMetaDataCacheKey() As String
            Get
                ' This key differs from the Stock, SLInvoice and Supplier keys. Keep it unique per
                ' module.
                Return "GetMetaData-PriceList"
            End Get
        End Property
    End Class
End Namespace
