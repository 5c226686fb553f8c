' Serves read-only lookups for receipt entry, passing the payment types and banks straight through
' from the injected DAOs. Both DAO properties must be set before these methods are called.
Imports Prilelia.IxleVo.Finance.Common
Imports Prilelia.IxleVo.Finance.Types.CB
Imports Prilelia.IxleVo.Finance.Types.CB.DTO


Public Class CBReceiptsBrowseAPI
    Inherits FinanceBrowseAPI
    Implements ICBReceiptsBrowseAPI

#Region "Properties"
    Public Property CBPaymentTypesDAO() As ICBPaymentTypesDAO

    Public Property CBBankDAO() As Finance.Common.Data.CB.ICBBankDAO

#End Region

#Region "API Method implementations (ICBReceiptsBrowseAPI)"

    Public Function GetPaymentTypes() As IList(Of CBPaymentTypeDTO) Implements ICBReceiptsBrowseAPI.GetPaymentTypes
        Return CBPaymentTypesDAO.GetPaymentTypes()
    End Function

    Public Function GetBanks() As List(Of Finance.Types.Data.CBBankDTO) Implements ICBReceiptsBrowseAPI.GetBanks
        Return CBBankDAO.GetBanks()
    End Function

#End Region

End Class
