' Answers finance lookup requests by passing each call straight to one of the DAO properties and
' returning that DAO's list unchanged. The DAOs are supplied by setting the public properties
' before use, and a call whose DAO was never set fails with a NullReferenceException. Most lookups
' go through CECenacodeDAO.GetCodes and differ only in the fixed group string each method passes.
' The customer analysis-code method picks that group string from an enum value. No state is kept
' between calls, so the methods can be called in any order.
Imports Prilelia.IxleVo.Common.Core
Imports Prilelia.IxleVo.Common.Types
Imports Prilelia.IxleVo.Common.Utils
Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.IxleVo.Finance.Common.Data
Imports Prilelia.DTO.Base.Attributes

<CompanyPermissionRequired>
Public Class FinanceBrowseAPI : Inherits SageBusinessObject
    Implements IFinanceBrowseAPI

    ''' <summary>
    ''' Each DAO property is assigned from outside the class and read again on every call, so
    ''' replacing an instance changes what later calls return.
    ''' </summary>
    Public Property NominalCodeDAO As Data.GL.INominalCodeDAO
    Public Property PLAnalysisCodeDAO As Data.GL.IPLAnalysisCodeDAO
    Public Property VATCodeDAO As Data.CE.IVATCodeDAO
    Public Property FinanceBatchDAO As IFinanceBatchDAO
    Public Property PRProjectDAO As Data.PR.IPRProjectDAO
    Public Property PRExpRevDAO As Data.PR.IPRExpRevDAO
    Public Property NLShortCodeDAO As Data.GL.INLShortCodeDAO
    Public Property CERegsdDAO As Data.CE.ICERegsdDAO
    Public Property CustomerDAO As Data.SL.ICustomerDAO
    Public Property PLSupplierDAO As Data.PL.ISupplierDAO
    Public Property JobCostingDAO As Data.JC.IJobCostingDAO
    ''' <summary>
    ''' CECurrencyDAO backs two lookups: the currency code browse list and the currency types.
    ''' </summary>
    Public Property CECurrencyDAO As Types.CE.ICECurrencyDAO
    ''' <summary>
    ''' CECenacodeDAO is shared by every grouped-code method below, and no two of them pass the same
    ''' group string.
    ''' </summary>
    Public Property CECenacodeDAO As Types.CE.ICECenacodeDAO
    Public Property CESettDAO As Data.CE.ICESettDAO
    Public Property EcvregmDAO As IEcvregmDAO
    Public Property CERacodeDAO As Data.CE.ICERaCodeDAO

    Public Overridable Function GetNominalCodes() As Generic.List(Of GL.PostingCodeDownloadDTO) Implements IFinanceBrowseAPI.GetNominalCodes
        ' NominalCodeDAO is declared as INominalCodeDAO, so it is cast to the generic
        ' IMasterCodeDAO to reach GetBrowseData; CType raises InvalidCastException if the assigned
        ' object does not implement that interface.
        Return CType(NominalCodeDAO, Global.Prilelia.IxleVo.Common.Data.IMasterCodeDAO(Of GL.PostingCodeDTO, GL.PostingCodeDownloadDTO)).GetBrowseData()
    End Function

    Public Overridable Function GetVATCodes() As Generic.List(Of Types.CE.VATCodeDTO) Implements IFinanceBrowseAPI.GetVATCodes
        Return VATCodeDAO.GetCodes()
    End Function

    Public Overridable Function GetProjectCodes() As Generic.List(Of Types.PR.PRProjectDTO) Implements IFinanceBrowseAPI.GetProjectCodes
        Return PRProjectDAO.GetAllData()
    End Function

    ''' <summary>
    ''' expRevInd is passed through untouched, and any filtering it causes happens inside
    ''' PRExpRevDAO.
    ''' </summary>
    Public Overridable Function GetExpRevCodes(ByVal expRevInd As String) As Generic.List(Of Types.PR.PRExpRevDTO) Implements IFinanceBrowseAPI.GetExpRevCodes
        Return PRExpRevDAO.GetAllData(expRevInd)
    End Function

    Public Overridable Function GetShortCodes() As Generic.List(Of GL.NLShortCodeDTO) Implements IFinanceBrowseAPI.GetShortCodes
        Return NLShortCodeDAO.GetCodes()
    End Function

    Public Overridable Function GetVATRegisters() As Generic.List(Of CE.CeregsdDTO) Implements IFinanceBrowseAPI.GetVATRegisters
        Return CERegsdDAO.GetAll()
    End Function
    ''' <summary>
    ''' Customers and suppliers come from different DAOs but share the AccountDownloadDTO shape, so
    ''' callers can handle both lists the same way.
    ''' </summary>
    Public Overridable Function GetCustomers() As Generic.List(Of Account.AccountDownloadDTO) Implements IFinanceBrowseAPI.GetCustomers
        Return CustomerDAO.GetBrowseData
    End Function
    Public Overridable Function GetSuppliers() As Generic.List(Of Account.AccountDownloadDTO) Implements IFinanceBrowseAPI.GetSuppliers
        Return PLSupplierDAO.GetBrowseData
    End Function

    ''' <summary>
    ''' JobCostingDAO serves both job codes and the job expense codes below.
    ''' </summary>
    Public Overridable Function GetJobCodes() As Generic.List(Of JobCostingDTO) Implements IFinanceBrowseAPI.GetJobCodes
        Return JobCostingDAO.GetAllJobCodes()

    End Function

    Public Overridable Function GetJobExpenseCodes() As Generic.List(Of JobCostingDTO) Implements IFinanceBrowseAPI.GetJobExpenseCodes
        Return JobCostingDAO.GetAllExpenseCodes()
    End Function

    Public Overridable Function GetCurrencyCodes() As Generic.List(Of CE.CurrencyCodeDTO) Implements IFinanceBrowseAPI.GetCurrencyCodes
        Return CECurrencyDAO.CurrencyBrowseData
    End Function

    Public Overridable Function GetCurrencyTypes() As Generic.List(Of CE.CurrencyTypeDTO) Implements IFinanceBrowseAPI.GetCurrencyTypes
        Return CECurrencyDAO.GetCurrencyTypes
    End Function

    Public Overridable Function GetVATType() As Generic.List(Of CE.CECenacodeDTO) Implements IFinanceBrowseAPI.GetVATType
        ' The fixed group string decides which code table GetCodes returns, so changing the
        ' literal changes the list.
        Return CECenacodeDAO.GetCodes("006")
    End Function

    Public Overridable Function GetCarriers() As Generic.List(Of CE.CECenacodeDTO) Implements IFinanceBrowseAPI.GetCarriers
        Return CECenacodeDAO.GetCodes("003")
    End Function

    Public Overridable Function GetCreditControllers() As Generic.List(Of CE.CECenacodeDTO) Implements IFinanceBrowseAPI.GetCreditControllers
        Return CECenacodeDAO.GetCodes("020")
    End Function

    Public Overridable Function GetDeliveryMethods() As Generic.List(Of CE.CECenacodeDTO) Implements IFinanceBrowseAPI.GetDeliveryMethods
        Return CECenacodeDAO.GetCodes("002")
    End Function

    Public Overridable Function GetLanguages() As Generic.List(Of CE.CECenacodeDTO) Implements IFinanceBrowseAPI.GetLanguages
        Return CECenacodeDAO.GetCodes("001")
    End Function

    Public Overridable Function GetSettlementDiscountCategories() As Generic.List(Of CE.CESettDTO) Implements IFinanceBrowseAPI.GetSettlementDiscountCategories
        Return CESettDAO.GetAllData()
    End Function

    ''' <summary>
    ''' Maps the enum to a group string locally; for example, Code3 becomes "013". A value outside
    ''' Code1 to Code5 matches no case, so codeGroup stays String.Empty and is still passed to
    ''' GetCodes.
    ''' </summary>
    Public Overridable Function GetCustomerAnalysisCodes(ByVal analysisCode As analysisCodeType) As Generic.List(Of CE.CECenacodeDTO) Implements IFinanceBrowseAPI.GetCustomerAnalysisCodes
        Dim codeGroup As String = String.Empty
        Select Case analysisCode
            Case analysisCodeType.Code1
                codeGroup = "011"
            Case analysisCodeType.Code2
                codeGroup = "012"
            Case analysisCodeType.Code3
                codeGroup = "013"
            Case analysisCodeType.Code4
                codeGroup = "014"
            Case analysisCodeType.Code5
                codeGroup = "015"
        End Select
        Return CECenacodeDAO.GetCodes(codeGroup)
    End Function

    Public Overridable Function GetPayerReferences() As Generic.List(Of CE.CECenacodeDTO) Implements IFinanceBrowseAPI.GetPayerReferences
        Return CECenacodeDAO.GetCodes("017")
    End Function

    Public Overridable Function GetResponsibilities() As Generic.List(Of CE.CECenacodeDTO) Implements IFinanceBrowseAPI.GetResponsibilities
        Return CECenacodeDAO.GetCodes("018")
    End Function

    Public Overridable Function GetDeliveryReasons() As Generic.List(Of CE.CECenacodeDTO) Implements IFinanceBrowseAPI.GetDeliveryReasons
        Return CECenacodeDAO.GetCodes("004")
    End Function

    Public Overridable Function GetECVatRegistration() As Generic.List(Of EcvregmDTO) Implements IFinanceBrowseAPI.GetECVatRegistration
        Return EcvregmDAO.GetData()
    End Function
    Public Overridable Function GetDeliveryTerms() As Generic.List(Of CE.CECenacodeDTO) Implements IFinanceBrowseAPI.GetDeliveryTerms
        Return CECenacodeDAO.GetCodes("094")
    End Function

    Public Overridable Function GetNatureOfTransactions() As Generic.List(Of CE.CECenacodeDTO) Implements IFinanceBrowseAPI.GetNatureOfTransactions
        Return CECenacodeDAO.GetCodes("092")
    End Function

    Public Overridable Function GetModeOfTransports() As Generic.List(Of CE.CECenacodeDTO) Implements IFinanceBrowseAPI.GetModeOfTransports
        Return CECenacodeDAO.GetCodes("091")
    End Function
    Public Overridable Function GetDisputeTypes() As Generic.List(Of CE.CECenacodeDTO) Implements IFinanceBrowseAPI.GetDisputeTypes
        Return CECenacodeDAO.GetCodes("008")
    End Function

    ''' <summary>
    ''' Unlike the customer version, the enum is handed to PLAnalysisCodeDAO unchanged, and that DAO
    ''' turns it into a group.
    ''' </summary>
    Public Overridable Function GetSupplierAnalysisCodes(ByVal analysisCode As analysisCodeType) As Generic.List(Of CE.CECenacodeDTO) Implements IFinanceBrowseAPI.GetSupplierAnalysisCodes
        Return PLAnalysisCodeDAO.GetAnalysisCodes(analysisCode)
    End Function

    ''' <summary>
    ''' This method is not Overridable, so a derived class cannot replace it the way it can replace
    ''' the others.
    ''' </summary>
    Public Function GetRetentionCodes() As Generic.List(Of CE.CeracodeDTO) Implements IFinanceBrowseAPI.GetRetentionCodes
        Return CERacodeDAO.GetData
    End Function

End Class
