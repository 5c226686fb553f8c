' Declares the common ledger service contract: lookups of analysis codes, document types and cost
' centres, default nominal account details, and printing, each requiring company permission. Only
' GetCostCentres is marked OperationContract, so under WCF it alone is exposed as an operation of
' this contract.
Imports System.ServiceModel
Imports Prilelia.Sage200.Finance.Server.Types
Imports WCFExtrasPlus.Wsdl.Documentation
Imports Prilelia.Sage200.Types.Interfaces
Imports Prilelia.DTO.Base.Attributes
Imports Prilelia.DTO.Base.Models

<ServiceContract([Namespace]:="http://www.vendor.example/IxleVo")>
Public Interface ILedgerAPI
    Inherits IS200BusinessAPI

    ''' <summary>Gets nominal transaction analysis</summary>
    <CompanyPermissionRequired()>
    Function GetNominalTransactionAnalysis() As List(Of DTO.Base.CodeAndNameDTO)

    ''' <summary>Gets nominal transaction analysis</summary>
    <CompanyPermissionRequired()>
    Function GetDocumentTypes() As List(Of DTO.Base.CodeAndNameDTO)

    ''' <summary>
    ''' Looks up a nominal account by its three key parts, account number, department and cost
    ''' centre, and returns it in browse form.
    ''' </summary>
    <CompanyPermissionRequired()>
    Function GetDefaultNominalCodeDetails(accountNumber As String, department As String, costCentre As String) As NominalAccountBrowseDTO

    ''' <summary>Prints a documents according to the given criteria</summary>
    <CompanyPermissionRequired()>
    Function PrintItems(items As List(Of String), useLayout As String) As Boolean

    ''' <summary>
    ''' Cost centre codes.
    ''' </summary>
    <OperationContract>
    <CompanyPermissionRequired()>
    Function GetCostCentres() As List(Of DTO.Base.CodeAndNameDTO)

End Interface
