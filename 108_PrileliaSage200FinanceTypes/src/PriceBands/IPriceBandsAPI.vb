' Declares the price band contract on top of IS200BusinessAPI. It browses bands, fetches them by
' code or by parameters, fills in band details, deletes, prints, and supplies the code lists for
' band types, selling price terms and currencies. Every member carries OperationContract and
' CompanyPermissionRequired.
Imports Prilelia.Sage200.Types.Interfaces
Imports System.ServiceModel
Imports Prilelia.Sage200.Finance.Server.Types.PriceBook
Imports Prilelia.DTO.Base.Attributes
Imports Prilelia.DTO.Base
Imports Prilelia.DTO.Base.Models
Imports Prilelia.Sage200.Finance.Types.Browse

Namespace PriceBands
    Public Interface IPriceBandsAPI
        Inherits IS200BusinessAPI


        <OperationContract>
        <CompanyPermissionRequired>
        Function GetPriceBandsBrowse(dataArgs As BrowseGetDataArgs) As List(Of PriceBandBrowseDTO)

        ''' <summary>
        ''' This method and GetPriceBandByParameters take the same PriceBandsDataServiceArgs and
        ''' return the same list type, but they are separate operations.
        ''' </summary>
        <OperationContract>
        <CompanyPermissionRequired>
        Function GetPriceBandsForCodes(priceBands As PriceBandsDataServiceArgs) As List(Of PriceBandsDTO)


        <OperationContract>
        <CompanyPermissionRequired>
        Function GetPriceBandTypes() As List(Of CodeAndNameDTO)

        <OperationContract>
        <CompanyPermissionRequired>
        Function GetSellingPriceTerms() As List(Of CodeAndNameDTO)


        ''' <summary>
        ''' Takes no arguments, so the result is not narrowed to any particular band.
        ''' </summary>
        <OperationContract>
        <CompanyPermissionRequired>
        Function GetLinkedCustomers() As List(Of LinkedCustomerBrowseDTO)

        <OperationContract>
        <CompanyPermissionRequired>
        Function GetPriceBandByParameters(priceBands As PriceBandsDataServiceArgs) As List(Of PriceBandsDTO)

        <OperationContract>
        <CompanyPermissionRequired>
        Function GetCurrencies() As List(Of CodeAndNameDTO)

        ''' <summary>
        ''' Takes a list of delete parameters and returns a list of the same type, so callers read
        ''' the outcome from the returned items.
        ''' </summary>
        <OperationContract>
        <CompanyPermissionRequired>
        Function Delete(priceBands As List(Of PriceBandDeleteParameter)) As List(Of PriceBandDeleteParameter)

        ''' <summary>
        ''' Takes a base DTO and returns the same type, so a caller sends a partly filled band and
        ''' receives the completed one.
        ''' </summary>
        <OperationContract>
        <CompanyPermissionRequired>
        Function PopulatePriceBandsDetails(dto As PriceBandsBaseDTO) As PriceBandsBaseDTO

        ''' <summary>
        ''' The price band codes are printed with the layout named by useLayout, and the Boolean is
        ''' the whole result.
        ''' </summary>
        <OperationContract>
        <CompanyPermissionRequired>
        Function Print(priceBands As List(Of String), useLayout As String) As Boolean

    End Interface
End Namespace
