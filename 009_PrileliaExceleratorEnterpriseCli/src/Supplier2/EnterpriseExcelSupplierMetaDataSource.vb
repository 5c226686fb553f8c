Imports Prilelia.Excelerator.Enterprise.Common.Core

Namespace Supplier2

    ''' <summary>
    ''' Initialises Enterprise Excelerator Supplier meta data source.
    ''' </summary>
    Public Class EnterpriseExcelSupplierMetaDataSource
        Inherits EnterpriseExcelMetaDataSource

        Protected Overrides ReadOnly Property GetMetaDataCacheKey() As String
            Get
                ' Keep this distinct from the other modules' keys. The Supplier2 namespace does
                ' not change this key.
                Return "GetMetaData-Supplier"
            End Get
        End Property
    End Class
End Namespace
