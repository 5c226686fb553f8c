' WCF contract that treats exchange rates as master records, adding a ranged download, lookups of
' currency types, codes and years, and a system-key lookup.
Imports System.ServiceModel
Imports Prilelia.DTO.Base.Attributes
Imports Prilelia.IxleVo.Common.Types

Namespace CE
<ServiceContract([Namespace]:="http://www.prilelia.example/IxleVo")>
<ServiceKnownType(GetType(ExchangeRateBaseDTO))>
Public Interface IExchangeRatesAPI
    Inherits IMasterRecordAPI(Of ExchangeRateDTO)

    ''' <summary>
    ''' Takes an ExchangeRateDownloadRanges value and returns ExchangeRateDTO rows;
    ''' ExchangeRateBaseDTO is registered as a known type on the contract.
    ''' </summary>
    <OperationContract>
    <CompanyPermissionRequired()>
    Function Download(exchangeRateDownloadRanges As ExchangeRateDownloadRanges) As List(Of ExchangeRateDTO)

    <OperationContract>
    <CompanyPermissionRequired()>
    Function GetCurrencyTypes() As List(Of CurrencyTypeDTO)

    <OperationContract>
    <CompanyPermissionRequired()>
    Function GetCurrencyCodes() As List(Of CurrencyCodeDTO)

    <OperationContract>
    <CompanyPermissionRequired()>
    Function GetCurrencyYears() As List(Of String)

    ''' <summary>
    ''' Takes a list of key strings and returns a string-to-string dictionary, unlike the
    ''' KeyValueDTO list in the budget-actuals browse contract.
    ''' </summary>
    <OperationContract>
    <CompanyPermissionRequired()>
    Function GetSystemKeys(keyList As List(Of String)) As Dictionary(Of String, String)

End Interface
End Namespace
