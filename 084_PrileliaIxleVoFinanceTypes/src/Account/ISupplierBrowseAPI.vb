' WCF browse contract for supplier screens that exposes two code lists as CECenacodeDTO entries,
' each marked with CompanyPermissionRequired and CacheResultByCompany.
Imports System.ServiceModel
Imports Prilelia.DTO.Base.Attributes
Imports Prilelia.IxleVo.Finance.Types.CE

Namespace Account
<ServiceContract([Namespace]:="http://www.prilelia.example/IxleVo")>
<ServiceKnownType(GetType(SupplierBaseDTO))>
Public Interface ISupplierBrowseAPI
    Inherits IFinanceBrowseAPI

    ''' <summary>
    ''' Has the same return type as GetPaymentIndicators, so callers can tell the two lists apart
    ''' only by which operation they call.
    ''' </summary>
    <OperationContract>
    <CompanyPermissionRequired>
    <CacheResultByCompany>
    Function GetPaymentTypes() As List(Of CECenacodeDTO)

    <OperationContract>
    <CompanyPermissionRequired>
    <CacheResultByCompany>
    Function GetPaymentIndicators() As List(Of CECenacodeDTO)

End Interface
End Namespace
