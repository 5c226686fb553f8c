Imports Prilelia.API.Framework.Licence
Imports Prilelia.IxleVo.Common
Imports Prilelia.IxleVo.Distribution.Types.CostOfSales

''' <summary>
''' Cost of sale codes: the nominal accounts of each pair of sales and stock G/L categories,
''' downloaded, validated by COSMasterValidationGroup and saved as master records.
''' </summary>
Public Class CostOfSaleCodesAPI
    Inherits MasterRecordAPI(Of CostOfSaleCodesDTO)
    Implements ICostOfSaleCodesAPI

    Protected Overrides ReadOnly Property AuditItemSaveEvent() As String
        Get
            Return ""
        End Get
    End Property

    Protected Overrides Function LicenceServiceFactory() As LicenceService
        Return New CostOfSaleCodesLicence()
    End Function
End Class

''' <summary>
''' The codes the download browse lists.
''' </summary>
Public Class CostOfSaleCodesBrowseAPI
    Inherits Finance.Common.FinanceBrowseAPI
    Implements ICostOfSaleCodesBrowseAPI

    Public Property CostOfSaleCodesDAO As IxleVo.Common.Data.IMasterCodeDAO(Of CostOfSaleCodesDTO, CostOfSaleCodesBrowseDTO)

    Public Function GetAllData() As List(Of CostOfSaleCodesBrowseDTO) Implements ICostOfSaleCodesBrowseAPI.GetAllData
        Return CostOfSaleCodesDAO.GetBrowseData()
    End Function
End Class
