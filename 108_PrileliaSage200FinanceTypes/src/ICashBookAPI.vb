Imports Prilelia.DTO.Base
Imports Prilelia.DTO.Base.Attributes
Imports Prilelia.Sage200.Finance.Server.Types
Imports Prilelia.Sage200.Types.Interfaces
Imports System.ServiceModel

''' <summary>
''' Every member here carries OperationContract, so all of them are client operations.
''' CalculatePrices declares IMainBusinessObject as its return type, so the concrete object it
''' returns must be a type the data contract serializer knows.
''' </summary>
<ServiceContract([Namespace]:="http://www.vendor.example/IxleVo")>
Public Interface ICashBookAPI
    Inherits IS200BusinessAPI

    ''' <summary>Gets a List of Banks.</summary>
    <OperationContract>
    <CompanyPermissionRequired()>
    Function GetBanks() As List(Of BankDTO)

    ''' <summary>Gets a list of currencies</summary>
    <OperationContract>
    <CompanyPermissionRequired()>
    Function GetCurrencies() As List(Of DTO.Base.CodeAndNameDTO)

    ''' <summary>Gets Tax Code details</summary>
    <OperationContract>
    <CompanyPermissionRequired()>
    Function GetTaxCodes() As List(Of TaxCodeDTO)

    ''' <summary>Gets nominal transaction analysis</summary>
    <OperationContract>
    <CompanyPermissionRequired()>
    Function GetTransactionAnalysisCodes() As List(Of DTO.Base.CodeAndNameDTO)

    ''' <summary>Gets project codes</summary>
    <OperationContract>
    <CompanyPermissionRequired()>
    Function GetProjectCodes() As List(Of ProjectCodeForBrowse)

    ''' <summary>Gets project items by code</summary>
    <OperationContract>
    <CompanyPermissionRequired()>
    Function GetProjectItems(projectCode As String, asCostElseRevenue As Boolean) As List(Of ProjectItemForBrowse)

    ''' <summary>Gets Cost Revenue Types for Project items</summary>
    <OperationContract>
    <CompanyPermissionRequired()>
    Function GetCostRevenueTypes() As List(Of DTO.Base.CodeAndNameDTO)

    ''' <summary>Calculates line prices</summary>
    <OperationContract>
    <CompanyPermissionRequired()>
    Function CalculatePrices(batchDTO As DTO.Base.MainBusinessDTO) As DTO.Base.Core.IMainBusinessObject

    ''' <summary>Prints cashbook</summary>
    <OperationContract>
    <CompanyPermissionRequired()>
    Function PrintCashBook(bankCodes As List(Of String), useLayout As String) As Boolean

End Interface
