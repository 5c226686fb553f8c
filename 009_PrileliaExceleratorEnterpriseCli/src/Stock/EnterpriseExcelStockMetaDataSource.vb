Imports Prilelia.Excelerator.Enterprise.Common.Core

Namespace Stock

    ''' <summary>
    ''' Initialises Enterprise Excelerator Stock meta data source.
    ''' </summary>
    Public Class EnterpriseExcelStockMetaDataSource
        Inherits EnterpriseExcelMetaDataSource

        Protected Overrides ReadOnly Property GetMetaDataCacheKey() As String
            Get
                ' Keep this distinct from the other modules' keys, such as GetMetaData-PriceList.
                Return "GetMetaData-Stock"
            End Get
        End Property
    End Class
End Namespace
