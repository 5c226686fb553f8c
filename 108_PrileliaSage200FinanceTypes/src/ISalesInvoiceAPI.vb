' Sales invoice contract built on ILedgerInvoiceAPI(Of SalesInvoiceDTO) that adds a customer
' browse. The ServiceKnownType attributes let WCF serialize SalesInvoiceBaseDTO and the generic
' base contract type.
Imports Prilelia.Sage200.Finance.Server.Types.SalesInvoice
Imports Prilelia.DTO.Base
Imports Prilelia.Sage200.Finance.Server.Types.SalesLedger

Imports Prilelia.DTO.Base.Attributes

Imports WCFExtrasPlus.Wsdl.Documentation
Imports System.ServiceModel

<XmlComments, ServiceContract(Namespace:="http://www.erpservices.example/IxleVo"), ServiceKnownType(GetType(SalesInvoiceBaseDTO)), ServiceKnownType(GetType(ILedgerInvoiceAPI(Of SalesInvoiceDTO)))>
Public Interface ISalesInvoiceAPI
    Inherits ILedgerInvoiceAPI(Of SalesInvoiceDTO)

    <CompanyPermissionRequired>
    Function GetCustomers() As List(Of CustomerBrowseDTO)



End Interface
