' Nature of transaction browse in two levels: an abstract base that returns Nothing from
' FilterRecord, and a concrete class that sets the window caption and pulls rows from the finance
' browse API. The column layout and the copying of the chosen code come from
' SimpleCodeDescBrowsesBase.
Imports Prilelia.Excelerator.Shared.BrowseCore
Imports Prilelia.Excelerator.Shared.Forms
Imports Prilelia.Excelerator.Shared.Types
Imports Prilelia.IxleVo.Common.Types.Contact
Imports Prilelia.IxleVo.Common.Types.Finance
Imports Prilelia.IxleVo.Common.Types.Resources
Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.IxleVo.Finance.Types.CE

Namespace Browse
Public MustInherit Class NatureOfTransactionBrowseBase
    Inherits SimpleCodeDescBrowsesBase

    Protected Sub New(browseParams As IBrowseExceleratorBaseParams)
        MyBase.New(browseParams)
    End Sub

    ''' <summary>
    ''' Nothing is returned for every input, so typing a value never yields a filtered list.
    ''' </summary>
    Protected Overrides Function FilterRecord(ByVal value As String, ByVal checkValueInItems As System.Collections.Generic.IList(Of CECenacodeDTO)) As System.Collections.IList
        Return Nothing
    End Function

End Class 'NatureOfTransactionBrowseBase

Public Class NatureOfTransactionBrowse
    Inherits NatureOfTransactionBrowseBase

    Public Sub New(browseParams As IBrowseExceleratorBaseParams)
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
    Protected Overrides Function GetData() As System.Collections.Generic.IList(Of CECenacodeDTO)
        ' The caption is set on each load, before the API call; if FinanceBrowseAPI is unset, the
        ' call fails after the caption has already changed.
        ItemSource.Caption = "Nature of Transaction Browse"
        Return FinanceBrowseAPI.GetNatureOfTransactions
    End Function
End Class 'NatureOfTransactionBrowse
End Namespace
