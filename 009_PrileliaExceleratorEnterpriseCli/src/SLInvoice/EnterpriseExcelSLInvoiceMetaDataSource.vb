Imports Prilelia.Excelerator.Enterprise.Common.Core

Namespace SLInvoice

    ''' <summary>
    ''' Initialises Enterprise Excelerator SLInvoice meta data source.
    ''' </summary>
    Public Class EnterpriseExcelSLInvoiceMetaDataSource
        Inherits EnterpriseExcelMetaDataSource

        Protected Overrides ReadOnly Property GetMetaDataCacheKey() As String
            Get
                ' There is one key per module, following the GetMetaData-<module> pattern used by
                ' the other sources.
                Return "GetMetaData-SLInvoice"
            End Get
        End Property
    End Class
End Namespace
