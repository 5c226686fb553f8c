' Declares the customer contract as ITraderAPI specialised for CustomerDTO. It adds lookups for
' finance charges, statement and document layouts, price bands, discount groups, order value
' discounts and head offices. The base and browse customer DTOs are registered as known types, and
' every member requires company permission.
Imports Prilelia.DTO.Base.Attributes
Imports System.ServiceModel
Imports Prilelia.Sage200.Finance.Server.Types.PriceBook
Imports Prilelia.Sage200.Finance.Server.Types.SalesLedger
Imports Prilelia.DTO.Base
Imports WCFExtrasPlus.Wsdl.Documentation

Namespace SalesLedger

    ''' <summary>
    ''' XmlComments comes from WCFExtrasPlus.Wsdl.Documentation, and it applies to the XML
    ''' documentation comments on this contract.
    ''' </summary>
    <XmlComments>
    <ServiceContract(Namespace:="http://www.erpvendor.example/IxleVo")>
    <ServiceKnownType(GetType(CustomerBaseDTO))>
    <ServiceKnownType(GetType(CustomerBrowseDTO))>
    Public Interface ICustomerAPI
        Inherits ITraderAPI(Of CustomerDTO)


        <CompanyPermissionRequired>
        Function GetFinanceCharges() As List(Of CodeAndNameDTO)

        <CompanyPermissionRequired>
        Function GetStatementLayout() As List(Of CodeAndNameDTO)

        ''' <summary>
        ''' The short namespace Server.Types resolves under the enclosing Prilelia.Sage200.Finance
        ''' namespace. Order value discounts below use the same DTO type.
        ''' </summary>
        <CompanyPermissionRequired>
        Function GetPriceBands() As List(Of Server.Types.PriceBook.PriceBandAndOrderDiscountDTO)

        ''' <summary>
        ''' Discount groups come back as plain code and name pairs, while price bands and order
        ''' value discounts use the richer PriceBook DTO.
        ''' </summary>
        <CompanyPermissionRequired>
        Function GetDiscountGroup() As List(Of CodeAndNameDTO)

        <CompanyPermissionRequired>
        Function GetOrderValueDiscounts() As List(Of Server.Types.PriceBook.PriceBandAndOrderDiscountDTO)

        <CompanyPermissionRequired>
        Function GetSalesInvoiceLayouts() As List(Of CodeAndNameDTO)

        <CompanyPermissionRequired>
        Function GetCreditNotesLayouts() As List(Of CodeAndNameDTO)

        ''' <summary>
        ''' Returns head offices as code and name pairs. GetHeadOfficeAccounts below returns them as
        ''' customer browse rows.
        ''' </summary>
        <CompanyPermissionRequired>
        Function GetHeadOffice() As List(Of CodeAndNameDTO)

        <CompanyPermissionRequired>
        Function GetHeadOfficeAccounts() As List(Of CustomerBrowseDTO)
    End Interface
End Namespace
