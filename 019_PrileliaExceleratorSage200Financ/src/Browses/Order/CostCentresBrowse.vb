' Reuses the nominal-ledger cost centre browse, but its rows come from the order API instead of
' the base class's own source.
Imports Prilelia.DTO.Base
Imports Prilelia.Excelerator.Sage200.Browses.NL
Imports Prilelia.Sage200.Finance.Types

Namespace Prilelia.Excelerator.Sage200.Finance.Browses.Order
Public Class CostCentresBrowse
    Inherits CostCentres

    Private _orderAPI As IOrderAPI

    Public Sub New(ordAPI As IOrderAPI)
        _orderAPI = ordAPI
    End Sub

    Protected Overrides Function GetData() As Collections.Generic.IList(Of DTO.Base.CodeAndNameDTO)
        Return _orderAPI.GetCostCentres()
    End Function


End Class
End Namespace
