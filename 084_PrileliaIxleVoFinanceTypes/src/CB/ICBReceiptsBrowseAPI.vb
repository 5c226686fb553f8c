' WCF browse contract for cash-book receipts that supplies payment types and banks, with
' CBReceiptsBaseDTO and WarningMessageDTO registered as known types.
Imports System.ServiceModel
Imports Prilelia.DTO.Base
Imports Prilelia.DTO.Base.Attributes
Imports Prilelia.IxleVo.Finance.Types.CB.DTO
Imports Prilelia.IxleVo.Finance.Types.Data

Namespace CB
<ServiceContract([Namespace]:="http://www.prilelia.example/IxleVo")>
<ServiceKnownType(GetType(CBReceiptsBaseDTO))>
<ServiceKnownType(GetType(WarningMessageDTO))>
Public Interface ICBReceiptsBrowseAPI
    Inherits IFinanceBrowseAPI

    ''' <summary>
    ''' Returns the IList interface, unlike GetBanks, which returns a concrete List.
    ''' </summary>
    <OperationContract>
    <CompanyPermissionRequired>
    <CacheResultByCompany>
    Function GetPaymentTypes() As IList(Of CBPaymentTypeDTO)

    <OperationContract>
    <CompanyPermissionRequired>
    <CacheResultByCompany>
    Function GetBanks() As List(Of CBBankDTO)

End Interface
End Namespace
