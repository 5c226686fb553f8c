Imports System.ServiceModel
Imports Prilelia.DTO.Base.Attributes
Imports Prilelia.IxleVo.Finance.Types.CE
Imports Prilelia.IxleVo.Finance.Types.GL
Imports Prilelia.IxleVo.Finance.Types.Account
Imports Prilelia.IxleVo.Finance.Types.PR

''' <summary>
''' Browse lookups for client tools. Every operation requires company permission and is marked
''' CacheResultByCompany.
''' </summary>
<ServiceContract([Namespace]:="http://www.prilelia.example/IxleVo")>
Public Interface IFinanceBrowseAPI

    ''' <summary>
    ''' Same DTO as IPostingCodeBrowseAPI.GetDataForDownload, which lacks the cache attribute.
    ''' </summary>
    <OperationContract>
    <CompanyPermissionRequired>
    <CacheResultByCompany>
    Function GetNominalCodes() As List(Of PostingCodeDownloadDTO)

    ''' <summary>
    ''' Returns VATCodeDTO, a different shape from the CECenacodeDTO list that GetVATType returns
    ''' further down, so a client cannot use one VAT lookup in place of the other.
    ''' </summary>
    <OperationContract>
    <CompanyPermissionRequired>
    <CacheResultByCompany>
    Function GetVATCodes() As List(Of VATCodeDTO)

    ''' <summary>
    ''' Project codes come back as PRProjectDTO from the imported PR types, the same namespace that
    ''' GetExpRevCodes below draws its PRExpRevDTO from.
    ''' </summary>
    <OperationContract>
    <CompanyPermissionRequired>
    <CacheResultByCompany>
    Function GetProjectCodes() As List(Of PRProjectDTO)

    ''' <summary>
    ''' expRevInd is the only filter among these lookups apart from the analysisCode ones.
    ''' </summary>
    <OperationContract>
    <CompanyPermissionRequired>
    <CacheResultByCompany>
    Function GetExpRevCodes(expRevInd As String) As List(Of PRExpRevDTO)

    ''' <summary>
    ''' No parameter narrows this list, so a client that wants only some short codes has to filter
    ''' the returned NLShortCodeDTO items itself.
    ''' </summary>
    <OperationContract>
    <CompanyPermissionRequired>
    <CacheResultByCompany>
    Function GetShortCodes() As List(Of NLShortCodeDTO)

    ''' <summary>
    ''' VAT registers use CeregsdDTO, a separate shape from the EcvregmDTO that GetECVatRegistration
    ''' returns for EC VAT registration.
    ''' </summary>
    <OperationContract>
    <CompanyPermissionRequired>
    <CacheResultByCompany>
    Function GetVATRegisters() As List(Of CeregsdDTO)

    ''' <summary>
    ''' Customers and suppliers share AccountDownloadDTO, so an item's type does not show which of
    ''' the two lists it came from; only the operation that was called does.
    ''' </summary>
    <OperationContract>
    <CompanyPermissionRequired>
    <CacheResultByCompany>
    Function GetCustomers() As List(Of AccountDownloadDTO)

    <OperationContract>
    <CompanyPermissionRequired>
    <CacheResultByCompany>
    Function GetSuppliers() As List(Of AccountDownloadDTO)

    ''' <summary>
    ''' GetJobCodes and GetJobExpenseCodes both return JobCostingDTO, so, as with customers and
    ''' suppliers, only the operation called tells the two lists apart.
    ''' </summary>
    <OperationContract>
    <CompanyPermissionRequired>
    <CacheResultByCompany>
    Function GetJobCodes() As List(Of JobCostingDTO)

    <OperationContract>
    <CompanyPermissionRequired>
    <CacheResultByCompany>
    Function GetJobExpenseCodes() As List(Of JobCostingDTO)

    ''' <summary>
    ''' GetCurrencyCodes and GetCurrencyTypes also exist on IExchangeRatesAPI, where they are not
    ''' marked for caching.
    ''' </summary>
    <OperationContract>
    <CompanyPermissionRequired>
    <CacheResultByCompany>
    Function GetCurrencyCodes() As List(Of CurrencyCodeDTO)

    ''' <summary>
    ''' Returns CurrencyTypeDTO, so currency codes and currency types come back as two separate
    ''' lists from two separate calls.
    ''' </summary>
    <OperationContract>
    <CompanyPermissionRequired>
    <CacheResultByCompany>
    Function GetCurrencyTypes() As List(Of CurrencyTypeDTO)

    ''' <summary>
    ''' Most coded lists from here on return CECenacodeDTO, the shape ICECenacodeDAO reads.
    ''' </summary>
    <OperationContract>
    <CompanyPermissionRequired>
    <CacheResultByCompany>
    Function GetCreditControllers() As List(Of CECenacodeDTO)

    ''' <summary>
    ''' Despite the singular name, this returns a list, in the same CECenacodeDTO shape as the coded
    ''' lists around it.
    ''' </summary>
    <OperationContract>
    <CompanyPermissionRequired>
    <CacheResultByCompany>
    Function GetVATType() As List(Of CECenacodeDTO)

    <OperationContract>
    <CompanyPermissionRequired>
    <CacheResultByCompany>
    Function GetLanguages() As List(Of CECenacodeDTO)

    <OperationContract>
    <CompanyPermissionRequired>
    <CacheResultByCompany>
    Function GetCarriers() As List(Of CECenacodeDTO)

    <OperationContract>
    <CompanyPermissionRequired>
    <CacheResultByCompany>
    Function GetDeliveryMethods() As List(Of CECenacodeDTO)

    ''' <summary>
    ''' Settlement discount categories do not follow the CECenacodeDTO pattern and return CESettDTO.
    ''' </summary>
    <OperationContract>
    <CompanyPermissionRequired>
    <CacheResultByCompany>
    Function GetSettlementDiscountCategories() As List(Of CESettDTO)

    ''' <summary>
    ''' analysisCode selects one of EAnalysisA to EAnalysisF; IsHeader and IsDetail are also enum
    ''' members.
    ''' </summary>
    <OperationContract>
    <CompanyPermissionRequired>
    <CacheResultByCompany>
    Function GetCustomerAnalysisCodes(analysisCode As analysisCodeType) As List(Of CECenacodeDTO)

    ''' <summary>
    ''' Payer references, responsibilities and delivery reasons take no argument, unlike the
    ''' analysis code lookups on either side of them.
    ''' </summary>
    <OperationContract>
    <CompanyPermissionRequired>
    <CacheResultByCompany>
    Function GetPayerReferences() As List(Of CECenacodeDTO)

    <OperationContract>
    <CompanyPermissionRequired>
    <CacheResultByCompany>
    Function GetResponsibilities() As List(Of CECenacodeDTO)

    <OperationContract>
    <CompanyPermissionRequired>
    <CacheResultByCompany>
    Function GetDeliveryReasons() As List(Of CECenacodeDTO)

    ''' <summary>
    ''' EC VAT registration is another exception to the CECenacodeDTO pattern and returns
    ''' EcvregmDTO.
    ''' </summary>
    <OperationContract>
    <CompanyPermissionRequired>
    <CacheResultByCompany>
    Function GetECVatRegistration() As List(Of EcvregmDTO)

    <OperationContract>
    <CompanyPermissionRequired>
    <CacheResultByCompany>
    Function GetDeliveryTerms() As List(Of CECenacodeDTO)

    ''' <summary>
    ''' Nature of transaction and mode of transport are separate lookups, and each returns its own
    ''' CECenacodeDTO list.
    ''' </summary>
    <OperationContract>
    <CompanyPermissionRequired>
    <CacheResultByCompany>
    Function GetNatureOfTransactions() As List(Of CECenacodeDTO)

    <OperationContract>
    <CompanyPermissionRequired>
    <CacheResultByCompany>
    Function GetModeOfTransports() As List(Of CECenacodeDTO)

    <OperationContract>
    <CompanyPermissionRequired>
    <CacheResultByCompany>
    Function GetDisputeTypes() As List(Of CECenacodeDTO)

    ''' <summary>
    ''' Supplier counterpart of GetCustomerAnalysisCodes, taking the same analysisCodeType
    ''' parameter. The signature accepts any member of that enum, IsHeader and IsDetail included, so
    ''' it does not by itself limit callers to the six analysis selections.
    ''' </summary>
    <OperationContract>
    <CompanyPermissionRequired>
    <CacheResultByCompany>
    Function GetSupplierAnalysisCodes(analysisCode As analysisCodeType) As List(Of CECenacodeDTO)

    ''' <summary>
    ''' Retention codes use CeracodeDTO, not CECenacodeDTO.
    ''' </summary>
    <OperationContract>
    <CompanyPermissionRequired>
    <CacheResultByCompany>
    Function GetRetentionCodes() As List(Of CeracodeDTO)

End Interface
