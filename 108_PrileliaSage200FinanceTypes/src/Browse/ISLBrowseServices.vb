' Declares the sales ledger browse contract on top of IBrowseServerServices. Every browse query
' takes a BrowseGetDataArgs, which carries the fields and filters, and returns untyped rows, a
' credit and debit allocation DTO, or code and name pairs. The remaining members hand out browse
' metadata and customer DTOs built from master data arguments.
Imports Prilelia.DTO.Base.Models
Imports Prilelia.Sage200.Types.Interfaces
Imports Prilelia.Sage200.Finance.Server.Types.SalesLedger
Imports System.ServiceModel
Imports Prilelia.DTO.Base.Attributes
Imports Prilelia.DTO.Base
Imports Prilelia.DTO.Base.MetaData
Imports Prilelia.Sage200.Finance.Server.Types.LedgerInvoice.Allocation
Imports Prilelia.Sage200.Types.Browse

Namespace Browse

    Public Interface ISLBrowseServices
        Inherits IBrowseServerServices


        ''' <summary>
        ''' The first five members carry both OperationContract and CompanyPermissionRequired. They
        ''' return rows as List(Of Object), so callers must know the shape of each row.
        ''' </summary>
        <OperationContract()>
        <CompanyPermissionRequired>
        Function CustomersByFieldsAsObjects(dataArgs As BrowseGetDataArgs) As List(Of Object)

        <OperationContract()>
        <CompanyPermissionRequired>
        Function CustomerDeliveryAddressByFieldsAsObjects(dataArgs As BrowseGetDataArgs) As List(Of Object)

        ''' <summary>
        ''' Unlike the other queries, this one returns a single allocation DTO rather than a list.
        ''' </summary>
        <OperationContract()>
        <CompanyPermissionRequired>
        Function GetCustomersCreditDebitEntries(dataArgs As BrowseGetDataArgs) As LedgerAllocationCreditDebitDTO

        <OperationContract()>
        <CompanyPermissionRequired>
        Function TaxSettlementByFieldsAsObjects(dataArgs As BrowseGetDataArgs) As List(Of Object)

        <OperationContract()>
        <CompanyPermissionRequired>
        Function GetAnalysisCodes(index As Short) As List(Of CodeAndNameDTO)

        ''' <summary>
        ''' These metadata and DTO members carry neither OperationContract nor
        ''' CompanyPermissionRequired, unlike the five members above.
        ''' </summary>
        Function GetCustomerMetadata() As List(Of BrowseMetadata)

        Function GetTaxSettlementMetadata() As List(Of BrowseMetadata)

        Function GetCustomerDeliveryAddressMetadata() As List(Of BrowseMetadata)

        Function GetDTOs(ByVal masterDataServiceArgs As MasterDataServiceArgs) As List(Of CustomerDTO)

        ''' <summary>
        ''' Returns the browse form of the customer, whereas GetDTOs returns the full CustomerDTO
        ''' for the same kind of arguments.
        ''' </summary>
        Function GetBrowseDTOs(ByVal masterDataServiceArgs As MasterDataServiceArgs) As List(Of CustomerBrowseDTO)

    End Interface
End Namespace
