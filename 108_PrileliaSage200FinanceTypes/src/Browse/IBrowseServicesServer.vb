Imports Prilelia.DTO.Base
Imports Prilelia.Sage200.Finance.Server.Types

Imports Prilelia.DTO.Base.MetaData
Imports Prilelia.DTO.Base.Models
Imports Prilelia.DTO.Base.Attributes
Imports Prilelia.Sage200.Finance.Server.Types.Warehouse
Imports Prilelia.Sage200.Finance.Server.Types.PurchaseLedger
Imports System.ServiceModel


Namespace Browse

    ''' <summary>
    ''' Shared lookup contract for browse screens. Every member is an OperationContract, so each one
    ''' is a WCF operation that requires company permission. Several names repeat ITraderAPI
    ''' members, most of which are not exposed there.
    ''' </summary>
    Public Interface IBrowseServicesServer
        Inherits IBrowseServerServices

        <OperationContract>
        <CompanyPermissionRequired>
        Function GetCountries() As List(Of CodeAndNameDTO)
        ''' <summary>
        ''' Return Layouts for the passed type
        ''' </summary>
        <OperationContract>
        <CompanyPermissionRequired>
        Function GetDocumentLayouts(enumValue As DocumentTypeEnum) As List(Of CodeAndNameDTO)

        <OperationContract>
        <CompanyPermissionRequired>
        Function GetCurrencies() As List(Of CodeAndNameDTO)

        <OperationContract>
        <CompanyPermissionRequired>
        Function GetAccountTypes() As List(Of CodeAndNameDTO)

        ''' <summary>
        ''' Return all status
        ''' </summary>
        <OperationContract>
        <CompanyPermissionRequired>
        Function GetActiveStatus() As List(Of CodeAndNameDTO)

        ''' <summary>
        ''' Return all credit bureau - Customer use only
        ''' </summary>
        <OperationContract>
        <CompanyPermissionRequired>
        Function GetCreditBureau() As List(Of BureauDTO)

        ''' <summary>
        ''' Return all credit position
        ''' </summary>
        <OperationContract>
        <CompanyPermissionRequired>
        Function GetCreditPosition() As List(Of CodeAndNameDTO)

        ''' <summary>
        ''' Return all order priorities
        ''' </summary>
        <OperationContract>
        <CompanyPermissionRequired>
        Function GetOrderPriorities() As List(Of CodeAndNameDTO)

        ''' <summary>
        ''' Return all payment terms
        ''' </summary>
        <OperationContract>
        <CompanyPermissionRequired>
        Function GetPaymentTerms() As List(Of CodeAndNameDTO)

        ''' <summary>
        ''' Return all salutations list
        ''' </summary>
        <OperationContract>
        <CompanyPermissionRequired>
        Function GetSalutations() As List(Of CodeAndNameDTO)


        ''' <summary>
        ''' return the tax codes
        ''' </summary>
        <OperationContract>
        <CompanyPermissionRequired>
        Function GetTaxCodes(taxCodeFilter As Prilelia.Sage200.Finance.Server.Types.TaxCodeFilter) As List(Of TaxCodeDTO)


        <OperationContract>
        <CompanyPermissionRequired>
        Function GetDocumentTypes() As List(Of CodeAndNameDTO)

        ''' <summary>
        ''' Returns project codes without an account filter. GetProjectCodesForSOP limits them to a
        ''' single account.
        ''' </summary>
        <OperationContract>
        <CompanyPermissionRequired>
        Function GetProjectCodes() As List(Of ProjectCodeForBrowse)

        ''' <summary>
        ''' Returns the Analysis Code Labels defined for the company
        ''' </summary>
        ''' <returns>List(Of AnalysisCodeMappingDTO)</returns>
        ''' <remarks>uses Current Company</remarks>
        <OperationContract>
        <CompanyPermissionRequired>
        Function GetAnalysisCodeLabels(GetEntityClassName As String) As List(Of AnalysisCodeMappingDTO)


        ''' <summary>
        ''' Return banks
        ''' </summary>
        <OperationContract>
        <CompanyPermissionRequired>
        Function GetBanks() As List(Of BankDTO)

        ''' <summary>
        ''' Returns tax type: standard/reduced/zero/exempt
        ''' </summary>
        ''' <returns>TaxType</returns>
        <OperationContract>
        <CompanyPermissionRequired>
        Function GetTaxTypes() As List(Of CodeAndNameDTO)

        <OperationContract>
        <CompanyPermissionRequired>
        Function GetProjectItems(projectCode As String, PCType As String, asCostOrRevenue As Boolean) As List(Of ProjectItemForBrowse)
        ''' <summary>
        ''' Return Project codes qualified for SOP for particular account only 
        ''' </summary>
        <OperationContract>
        <CompanyPermissionRequired>
        Function GetProjectCodesForSOP(accountNo As String) As List(Of ProjectCodeForBrowse)


        <OperationContract>
        <CompanyPermissionRequired>
        Function GetPaymentMethods() As List(Of CodeAndNameDTO)

        <OperationContract>
        <Attributes.CompanyPermissionRequired>
        Function GetDiscountAndSurcharge() As List(Of CodeAndNameDTO)

        ''' <summary>
        ''' Additional charges come back as stock browse rows, selected by the orderType string.
        ''' </summary>
        <OperationContract>
        <CompanyPermissionRequired>
        Function GetAdditionalCharges(orderType As String) As List(Of Server.Types.Stock.StockBrowseDTO)


    End Interface

End Namespace
