Imports System.ServiceModel
Imports Prilelia.DTO.Base.Attributes
Imports Prilelia.Sage200.Finance.Server.Types

''' <summary>
''' Closes ILedgerInvoiceAPI with PLInvoiceDTO, so GetSelectedTransactions returns PLInvoiceDTO.
''' PLInvoiceBaseDTO is registered for serialization.
''' </summary>
<ServiceContract([Namespace]:="http://www.vendor.example/IxleVo")>
<ServiceKnownType(GetType(PLInvoiceBaseDTO))>
Public Interface IPLInvoiceAPI
  Inherits ILedgerInvoiceAPI(Of PLInvoiceDTO)

  ''' <summary>Returns a Suppliers.</summary>
  '''<remarks>Only returns enough for the Browse grid not the whole object.</remarks>
  ''' <returns>List of AccountsBrowse info.</returns>
  <CompanyPermissionRequired()>
  Function GetSuppliers() As List(Of SupplierBrowseDTO)

End Interface
