' Delivery terms browse built on the code/description browse. The abstract base turns record
' filtering off by returning Nothing, and the concrete class sets the window caption and fetches
' the rows. Because the caption is set inside GetData, it is reassigned every time data is loaded.
Imports Prilelia.Excelerator.Shared.Forms
Imports Prilelia.Excelerator.Shared.Types
Imports Prilelia.Excelerator.Shared.BrowseCore
Imports Prilelia.IxleVo.Common.Types.Contact
Imports Prilelia.IxleVo.Common.Types.Finance
Imports Prilelia.IxleVo.Common.Types.Resources
Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.IxleVo.Finance.Types.CE
Namespace Browse
Public MustInherit Class DeliveryTermsBrowseBase
    Inherits SimpleCodeDescBrowsesBase

    Protected Sub New(browseParams As IBrowseExceleratorBaseParams)
        MyBase.New(browseParams)
    End Sub

    ''' <summary>
    ''' Returns Nothing rather than a list, so no typed value ever produces a filtered result.
    ''' </summary>
    Protected Overrides Function FilterRecord(ByVal value As String, ByVal checkValueInItems As System.Collections.Generic.IList(Of CECenacodeDTO)) As System.Collections.IList
        Return Nothing
    End Function
End Class 'DeliveryTermsBrowseBase

Public Class DeliveryTermsBrowse
    Inherits DeliveryTermsBrowseBase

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
        ' The caption is assigned before the API call, so it has already changed even if the fetch
        ' then fails; its text reads "Delivery Reason Browse".
        ItemSource.Caption = "Delivery Reason Browse"
        Return FinanceBrowseAPI.GetDeliveryTerms
    End Function

End Class ' DeliveryTermsBrowse
End Namespace
