' Reuses the base country code browse, but fills it from the order API's country list. It adds
' nothing else, so captions and result copying stay as the base defines them.
Imports System.Collections.Generic
Imports Prilelia.DTO.Base
Imports Prilelia.Sage200.Finance.Server.Types
Imports Prilelia.Sage200.Finance.Types
Imports Prilelia.Excelerator.Sage200.Finance.BaseBrowses

Namespace Prilelia.Excelerator.Sage200.Finance.Browses.Order
Public Class CountryCodesBrowse
    Inherits CountryCodesBaseBrowse

    Private WithEvents _orderAPI As IOrderAPI

    Public Sub New(orderAPI As IOrderAPI)
        Me._orderAPI = orderAPI
    End Sub

    Protected Overrides Function GetData() As IList(Of CodeAndNameDTO)
        Return _orderAPI.GetCountries()
    End Function

End Class
End Namespace
