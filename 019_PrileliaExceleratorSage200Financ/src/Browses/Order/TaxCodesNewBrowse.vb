' Supplies order tax codes as TaxCodeDTO items to the generic tax-code browse base, taking them
' from the order API given to the constructor. It has no CopyResults override of its own.
Imports Prilelia.Excelerator.Sage200.Browses
Imports Prilelia.Sage200.Types
Imports Prilelia.Sage200.Finance.Types
Imports Prilelia.Sage200.Finance.Server.Types

Namespace Prilelia.Excelerator.Sage200.Finance.Browses.Order

    Public Class TaxCodesNewBrowse(Of T As Global.Prilelia.Sage200.Finance.Server.Types.ITaxCode)
        Inherits TaxCodesBrowseBaseGeneric(Of T)

        Private Property _orderAPI As IOrderAPI

        Sub New(orderAPI As IOrderAPI)
            _orderAPI = orderAPI
        End Sub


        Protected Overrides Function GetData() As System.Collections.Generic.IList(Of Global.Prilelia.Sage200.Finance.Server.Types.TaxCodeDTO)
            Return _orderAPI.GetTaxCodes
        End Function
    End Class

End Namespace
