Imports Prilelia.DTO.Base
Imports Prilelia.DTO.Base.Core
Imports Prilelia.IxleVo.Common.Data
Imports Prilelia.IxleVo.Finance.Common
Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.IxleVo.Finance.Types.Account
Imports Prilelia.IxleVo.Finance.Types.AgedCreditorsDebtors
Imports Prilelia.IxleVo.Finance.Types.Data
Imports Prilelia.IxleVo.Finance.Types.PL.Creditors
Imports Prilelia.IxleVo.Finance.Types.SL.Debtors

''' <summary>
''' An aged report: the outstanding items of the accounts in a range, aged into the periods of the
''' parameters, as of today or a retrospective date. It reads only, so nothing is saved or
''' validated here.
''' </summary>
Public MustInherit Class AgedAccountsAPI(Of TChild As {New, BaseCreditorsDebtorsDTO}, TList As BusinessListBase(Of TChild), T As {New, AgedCreditorsDebtorsMainBaseDTO(Of TChild, TList)})
  Inherits Prilelia.IxleVo.Common.Core.SEBusinessAPI
  Implements IAgedDebtorsAPI

  Public Property AgedDebtorsDAO As IAgedDebtorsDAO(Of TChild, TList, T)

  Public Function ExtractFromSage(parameters As AgedDebtorsParameters) As MainBusinessDTO Implements IAgedDebtorsAPI.ExtractFromSage
    Return AgedDebtorsDAO.Extract(parameters)
  End Function

  Protected Overrides Function LicenceServiceFactory() As API.Framework.Licence.LicenceService
    Return New AgedDebtorsLicence()
  End Function

  Public Overrides Function Save(batchDTO As MainBusinessDTO) As MainBusinessDTO
    Throw New NotSupportedException("An aged report is not saved.")
  End Function

  Public Overrides Function Validate(batchDTO As MainBusinessDTO) As IList(Of ErrorMessageDTO)
    Throw New NotSupportedException("An aged report is not validated.")
  End Function
End Class

Public Class AgedDebtorsAPI
  Inherits AgedAccountsAPI(Of AgedDebtorsDTO, AgedDebtorsList, AgedDebtorsBaseDTO)
End Class

Public Class AgedCreditorsAPI
  Inherits AgedAccountsAPI(Of AgedCreditorsDTO, AgedCreditorsList, AgedCreditorsBaseDTO)
End Class

''' <summary>
''' The customers and suppliers the account range of the download form is picked from.
''' </summary>
Public Class AgedDebtorsBrowseAPI
  Inherits FinanceBrowseAPI
  Implements IAgedDebtorsBrowseAPI

  Public Property CustomerDAO As IMasterCodeDAO(Of CustomerDTO, AccountDownloadDTO)
  Public Property PLSupplierDAO As IMasterCodeDAO(Of SupplierDTO, AccountDownloadDTO)

  Public Function GetCustomersData() As IEnumerable(Of AccountBaseDTO) Implements IAgedDebtorsBrowseAPI.GetCustomersData
    Return CustomerDAO.GetData().Cast(Of AccountBaseDTO)().ToList()
  End Function

  Public Function GetSuppliersData() As IEnumerable(Of AccountBaseDTO) Implements IAgedDebtorsBrowseAPI.GetSuppliersData
    Return PLSupplierDAO.GetData().Cast(Of AccountBaseDTO)().ToList()
  End Function
End Class
