' Declares the purchase ledger browse calls for suppliers on top of the shared
' IBrowseServerServices contract. Supplier rows and the supplier credit and debit entries are both
' read from a BrowseGetDataArgs. Analysis codes are fetched by a numeric index.
Imports Prilelia.DTO.Base
Imports Prilelia.Sage200.Finance.Server.Types
Imports Prilelia.DTO.Base.MetaData
Imports Prilelia.Sage200.Finance.Server.Types.LedgerInvoice.Allocation
Imports Prilelia.Sage200.Finance.Server.Types.PurchaseLedger
Imports Prilelia.DTO.Base.Models
Imports Prilelia.DTO.Base.Attributes
Imports System.ServiceModel

Namespace Browse

    Public Interface IPLBrowseServices
        Inherits IBrowseServerServices

        ' Get Suppliers
        <OperationContract>
        <CompanyPermissionRequired>
        Function SuppliersByFieldsAsObjects(dataArgs As BrowseGetDataArgs) As List(Of Object)

        <OperationContract>
        <CompanyPermissionRequired>
        Function GetSuppliersCreditDebitEntries(dataArgs As BrowseGetDataArgs) As LedgerAllocationCreditDebitDTO

        ' Get Analysis Code
        <OperationContract>
        <CompanyPermissionRequired>
        Function GetAnalysisCodes(index As Short) As List(Of CodeAndNameDTO)
        ''' <summary>
        ''' This call and the two below have no OperationContract attribute, so WCF does not publish
        ''' them as remote operations.
        ''' </summary>
        Function GetSupplierMetadata() As List(Of BrowseMetadata)

        <CompanyPermissionRequired>
        Function GetSupplierPaymentGroups() As List(Of PaymentGroupDTO)
        <CompanyPermissionRequired>
        Function GetFactorHouses() As List(Of FactorHouseDTO)
    End Interface
End Namespace
