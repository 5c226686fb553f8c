' Base for analysis code browses that adds a settable finance browse API and filters rows by code.
' Subclasses supply GetData and fetch their rows through the API.
Imports Prilelia.Excelerator.Shared.Forms
Imports Prilelia.Excelerator.Shared.Types
Imports Prilelia.IxleVo.Common.Types.Resources
Imports Prilelia.IxleVo.Common.Types.Contact
Imports Prilelia.IxleVo.Common.Types.Finance
Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.IxleVo.Finance.Types.CE

Namespace Browse
Public MustInherit Class AnalysisCodes
    Inherits Prilelia.Excelerator.IxleVo.Browse.Finance.AnalysisCodesBase

    Protected Sub New(browseParams As IBrowseExceleratorBaseParams)
        MyBase.New(browseParams)
    End Sub

    Private _FinanceBrowseAPI As IFinanceBrowseAPI

#Region "Api to Client Methods"
    Public Property FinanceBrowseAPI As IFinanceBrowseAPI
        Get
            Return _FinanceBrowseAPI
        End Get
        Set(ByVal value As IFinanceBrowseAPI)
            _FinanceBrowseAPI = value
        End Set
    End Property
#End Region
    ''' <summary>
    ''' Keeps items whose Code contains the trimmed value as an ordinal, case-sensitive substring,
    ''' so " A1 " matches "XA12" but not "xa12". A value that is empty after trimming matches every
    ''' item.
    ''' </summary>
    Protected Overrides Function FilterRecord(ByVal value As String, ByVal checkValueInItems As System.Collections.Generic.IList(Of CECenacodeDTO)) As System.Collections.IList
        Return (From item In checkValueInItems
                Where item.Code.Contains(value.Trim)).ToList
    End Function

End Class 'AnalysisCodes
End Namespace
