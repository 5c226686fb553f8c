' Extends the ledger contract for invoice-style ledgers with tax and price calculation,
' per-account transaction lookups, project items and traders. A non-generic interface holds these
' shared members, and a generic one constrained to LedgerDTO adds a typed selection method, so
' each ledger returns its own header type.
Imports System.ServiceModel
Imports Prilelia.DTO.Base
Imports Prilelia.DTO.Base.Attributes
Imports Prilelia.DTO.Base.Models
Imports Prilelia.Sage200.Finance.Server.Types
Imports WCFExtrasPlus.Wsdl.Documentation

<ServiceContract([Namespace]:="http://www.vendor.example/IxleVo")>
Public Interface ILedgerInvoiceAPI
    Inherits ILedgerAPI

    ''' <summary>Calculates tax/settlement and prices.</summary>
    <CompanyPermissionRequired()>
    Function CalculateTax(batchDTO As MainBusinessDTO) As MainBusinessDTO

    ''' <summary>
    ''' Gets all transactions for an account.
    ''' </summary>
    <CompanyPermissionRequired()>
    Function GetAllTransactionsForAccount(dataArgs As TaskServiceArgs) As List(Of LedgerDTO)

    <CompanyPermissionRequired()>
    Function GetProjectItems(projectCode As String) As List(Of ProjectItemForBrowse)

    ''' <summary>Gets the traders.</summary>
    <CompanyPermissionRequired()>
    Function GetTraders() As List(Of TraderForBrowseDTO)

End Interface

''' <summary>
''' THeader sets the element type of GetSelectedTransactions; for example, IPLInvoiceAPI binds it to
''' PLInvoiceDTO.
''' </summary>
<ServiceContract([Namespace]:="http://www.vendor.example/IxleVo")>
<XmlComments()>
Public Interface ILedgerInvoiceAPI(Of THeader As LedgerDTO)
    Inherits ILedgerInvoiceAPI

    ''' <summary>
    ''' Gets the selected transactions.
    ''' </summary>
    <CompanyPermissionRequired()>
    Function GetSelectedTransactions(browseGetDataArgs As Browse.ItemsGetDataArgs) As List(Of THeader)

End Interface
