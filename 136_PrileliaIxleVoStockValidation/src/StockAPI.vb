Imports Prilelia.API.Framework.Licence
Imports Prilelia.IxleVo.Common
Imports Prilelia.IxleVo.Distribution.Types.ST
Imports Prilelia.IxleVo.Finance.Types.CE

Namespace Global.Prilelia.IxleVo.Stock

    ''' <summary>
    ''' Stock items: download by key (warehouse and product), validate and save through
    ''' StockMasterValidationGroup and the stock DAO, which also creates the stock bins the user
    ''' chose to create.
    ''' </summary>
    Public Class StockAPI
        Inherits MasterRecordAPI(Of StockDTO)
        Implements Distribution.Types.IStockAPI

        Protected Overrides ReadOnly Property AuditItemSaveEvent As String
            Get
                Return ""
            End Get
        End Property

        ''' <summary>
        ''' The statistics indicators a stock item takes (those StatisticsIndicatorValidator accepts).
        ''' </summary>
        Public Function GetStatisticsIndicators() As List(Of CECenacodeDTO) Implements Distribution.Types.IStockAPI.GetStatisticsIndicators
            Return {"Y", "N", "S", "E"}.Select(Function(code) New CECenacodeDTO() With {.Code = code}).ToList()
        End Function

        Protected Overrides Function LicenceServiceFactory() As LicenceService
            If IsExcelerator Then
                Return New StockExLicence()
            Else
                Return New StockLicence()
            End If
        End Function
    End Class

    ''' <summary>
    ''' The metadata of a stock item (field lengths and mandatory fields from its DTO attributes).
    ''' </summary>
    Public Class MetaDataSource
        Inherits MetaDataSourceBase(Of StockDTO)
    End Class

    Public Class StockExLicence
        Inherits LicenceService

        Public Overrides ReadOnly Property ProductCode As String = "E1000STKSTPR"
        Public Overrides ReadOnly Property EnterpriseProductCode As String = "E1000STKENPR"
    End Class

    Public Class StockLicence
        Inherits LicenceService

        Public Overrides ReadOnly Property ProductCode As String = "StockAPI"
        Public Overrides ReadOnly Property EnterpriseProductCode As String = "StockAPI"
    End Class
End Namespace
