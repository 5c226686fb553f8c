Imports System.ServiceModel
Imports Prilelia.Sage200.Finance.Server.Types.CustomerDeliveryAddress
Imports WCFExtrasPlus.Wsdl.Documentation
Imports Prilelia.Sage200.Types.Interfaces
Imports Prilelia.DTO.Base.Attributes
Imports Prilelia.Sage200.Finance.Server.Types


''' <summary>
''' Stock types are registered as known types on this contract. The single operation looks up by
''' account reference.
''' </summary>
<ServiceContract([Namespace]:="http://www.vendor.example/IxleVo")>
<ServiceKnownType(GetType(StockBaseDto))>
<ServiceKnownType(GetType(StockDto))>
<XmlComments()>
Public Interface ICustomerDeliveryAddressAPI
    Inherits IS200BusinessAPI

    ''' <summary>Gets information about Customer Delivery Address by Document Number.</summary>
    <CompanyPermissionRequired()>
    <OperationContract>
    Function GetCustomerDeliveryAddressDetails(accountReference As String) As CustomerDeliveryAddressDTO

    ''' <summary>Prints the delivery addresses of the customers given, with the layout named.</summary>
    <CompanyPermissionRequired()>
    <OperationContract>
    Function PrintItems(items As List(Of String), useLayout As String) As Boolean

End Interface
