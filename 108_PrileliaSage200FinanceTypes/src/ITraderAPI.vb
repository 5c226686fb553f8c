Imports System.ServiceModel
Imports Prilelia.DTO.Base
Imports Prilelia.Sage200.Finance.Server.Types
Imports WCFExtrasPlus.Wsdl.Documentation
Imports Prilelia.DTO.Base.Attributes

''' <summary>
''' XmlComments exports the summary comments below into the WSDL. Only GetTraders and
''' GetAnalysisCodes carry OperationContract. The other lookups are not service operations and
''' serve in-process callers.
''' </summary>
<XmlComments, ServiceContract(Namespace:="http://www.erpservices.example/IxleVo")>
Public Interface ITraderAPI

    ' Shared function used by Supplier and Customer API
    <OperationContract>
    <CompanyPermissionRequired>
    Function GetTraders(activeStatus As Boolean) As List(Of TraderForBrowseDTO)
    ''' <summary>
    ''' Return all salutations list
    ''' </summary>
    <CompanyPermissionRequired>
    Function GetSalutations() As List(Of CodeAndNameDTO)

    ''' <summary>
    ''' Return all roles list
    ''' </summary>
    <CompanyPermissionRequired>
    Function GetRoles() As List(Of CodeAndNameDTO)


    ''' <summary>
    ''' Return all currencies list
    ''' </summary>
    <CompanyPermissionRequired>
    Function GetCurrencies() As List(Of CodeAndNameDTO)

    ''' <summary>
    ''' Return all order priorities
    ''' </summary>
    <CompanyPermissionRequired>
    Function GetOrderPriorities() As List(Of CodeAndNameDTO)

    ''' <summary>
    ''' Return all payment terms
    ''' </summary>
    <CompanyPermissionRequired>
    Function GetPaymentTerms() As List(Of CodeAndNameDTO)

    ''' <summary>
    ''' Return all credit bureau - Customer use only
    ''' </summary>
    <CompanyPermissionRequired>
    Function GetCreditBureau() As List(Of BureauDTO)

    ''' <summary>
    ''' Return all credit position
    ''' </summary>
    <CompanyPermissionRequired>
    Function GetCreditPosition() As List(Of CodeAndNameDTO)


    ''' <summary>
    ''' The index is a Short, so values above 32767 cannot be passed.
    ''' </summary>
    <CompanyPermissionRequired>
    <OperationContract>
    Function GetAnalysisCodes(index As Short) As List(Of CodeAndNameDTO)



    <CompanyPermissionRequired>
    Function GetAnalysisCodeLabels() As List(Of AnalysisCodeMappingDTO)


    ''' <summary>
    ''' Return all status
    ''' </summary>
    <CompanyPermissionRequired>
    Function GetActiveStatus() As List(Of CodeAndNameDTO)

    ''' <summary>
    ''' Plain Boolean setting. It is not a service operation.
    ''' </summary>
    <CompanyPermissionRequired>
    Function GetGenerateAccountsSetting() As Boolean
End Interface

''' <summary>
''' The trader lookups together with the master record calls (download, delete, print) for one
''' kind of trader.
''' </summary>
Public Interface ITraderAPI(Of TDTO)
    Inherits ITraderAPI, Prilelia.Sage200.Types.Interfaces.IMasterAPI(Of TDTO), Prilelia.Sage200.Types.Interfaces.IS200BusinessAPI
End Interface
