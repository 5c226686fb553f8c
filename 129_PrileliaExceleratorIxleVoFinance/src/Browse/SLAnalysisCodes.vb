' Customer analysis code browse that calls SetAnalysisCode and then asks the finance browse API
' for codes of the current AnalysisCodeType.
Imports Prilelia.Excelerator.Shared.Forms
Imports Prilelia.Excelerator.Shared.Types
Imports Prilelia.IxleVo.Common.Types.Contact
Imports Prilelia.IxleVo.Common.Types.Finance
Imports Prilelia.IxleVo.Common.Types.Finance.Enums
Imports Prilelia.IxleVo.Common.Types.Resources
Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.IxleVo.Finance.Types.CE
Imports Prilelia.IxleVo.Common.Types.Contact.CustomerSupplier

Namespace Browse
Public Class SLAnalysisCodes
    Inherits AnalysisCodes

    Public Sub New(browseParams As IBrowseExceleratorBaseParams)
        MyBase.New(browseParams)
    End Sub

    ''' <summary>
    ''' SetAnalysisCode runs before AnalysisCodeType is read and passed to the API, so any state it
    ''' sets is in place for the query.
    ''' </summary>
    Protected Overrides Function GetData() As System.Collections.Generic.IList(Of CECenacodeDTO)
        SetAnalysisCode()
        Return FinanceBrowseAPI.GetCustomerAnalysisCodes(AnalysisCodeType)
    End Function

End Class 'SLAnalysisCodes
End Namespace
