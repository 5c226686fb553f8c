' Declares the nominal reconciliation service: browsing reconciliation sessions with or without
' their transactions, listing posted nominal account items and allocations, getting the allocated
' amount of a transaction with one session excluded, and printing. Every member requires company
' permission and is marked OperationContract, so all are exposed. WCF operation names must be
' unique, so the parameterless GetNLReconciliationSessions overload is published as
' GetAllNLReconciliationSessions, while the overload taking a NominalCodeDTO keeps the plain name.
Imports System.ServiceModel
Imports Prilelia.Sage200.Finance.Server.Types
Imports Prilelia.Sage200.Finance.Server.Types.NominalReconciliation
Imports WCFExtrasPlus.Wsdl.Documentation
Imports Prilelia.DTO.Base.Models
Imports Prilelia.Sage200.Types.Interfaces
Imports Prilelia.DTO.Base.Attributes
Imports Prilelia.Sage200.Finance.Server.Types.Stock

''' <summary>
''' StockBaseDto and StockDto are registered as known types so the serializer can carry these stock
''' types where a member's declared type is a base or object type.
''' </summary>
<ServiceContract([Namespace]:="http://www.vendor.example/IxleVo")>
<ServiceKnownType(GetType(StockBaseDto))>
<ServiceKnownType(GetType(StockDto))>
<XmlComments()>
Public Interface INominalReconciliationAPI
    Inherits IS200BusinessAPI

    ''' <summary>Gets Nominal Ledger info</summary>
    ''' <remarks></remarks>
    <CompanyPermissionRequired>
    <OperationContract()>
    Function GetNLReconciliationSessionWithTrans(ByVal nlReconArgs As BrowseGetDataArgs) As List(Of NominalReconciliationDTO)

    ''' <summary>Gets Nominal Ledger sessions info</summary>
    ''' <remarks>Sessions info</remarks>
    <CompanyPermissionRequired>
    <OperationContract()>
    Function GetNLReconciliationSessions(ByVal nominalCode As NominalCodeDTO) As List(Of NominalReconciliationBrowseDTO)

    ''' <summary>Gets Nominal Ledger info</summary>
    ''' <remarks></remarks>
    <CompanyPermissionRequired>
    <OperationContract(Name:="GetAllNLReconciliationSessions")>
    Function GetNLReconciliationSessions() As List(Of NominalReconciliationBrowseDTO)

    ''' <summary>Gets Nominal Ledger info</summary>
    ''' <remarks></remarks>
    <CompanyPermissionRequired>
    <OperationContract()>
    Function GetPostedNominalAccountsByParameters(ByVal nlBands As BrowseGetDataArgs) As List(Of Server.Types.NominalAccountItemsDetailDTO)

    ''' <summary>Gets Nominal Ledger allocations info</summary>
    ''' <remarks></remarks>
    <CompanyPermissionRequired>
    <OperationContract()>
    Function GetNLReconciliationAllocationsByParameters(ByVal dataArgs As BrowseGetDataArgs) As List(Of NLReconciliationAllocationsDTO)

    ''' <summary>Gets allocated amount</summary>
    ''' <remarks></remarks>
    <CompanyPermissionRequired>
    <OperationContract()>
    Function FetchAllocatedAmount(transactionID As Long, excludeSessionID As Integer) As Decimal

    ''' <summary>Prints a documents according to the given criteria</summary>
    ''' <remarks></remarks>
    <CompanyPermissionRequired()>
    <OperationContract>
    Function PrintItems(items As List(Of String), useLayout As String) As Boolean

End Interface
