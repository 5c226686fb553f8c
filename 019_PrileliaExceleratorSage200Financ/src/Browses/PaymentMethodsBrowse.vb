' Fills a code-and-name browse with payment methods from the order API given at construction.
Option Explicit On
Option Strict On

Imports Prilelia.DTO.Base
Imports Prilelia.Excelerator.Sage200.Browses
Imports Prilelia.Excelerator.Shared.BrowseCore
Imports Prilelia.Sage200.Finance.Types

Namespace Prilelia.Excelerator.Sage200.Finance.Browses

    Public Class PaymentMethodsBrowse

        Inherits CodeAndNameItemsBrowse
        ''' <summary>
        ''' Holds the constructor's API. GetData returns its payment methods list unchanged, without
        ''' filtering or sorting.
        ''' </summary>
        Private Property _orderAPI As IOrderAPI

        Public Sub New(orderAPI As IOrderAPI)

            MyBase.New(New CodeAndNameBrowseDTO(False, True, String.Empty, "Payment Method", "Payment Methods"))
            _orderAPI = orderAPI
        End Sub

        Protected Overrides Function GetData() As IList(Of CodeAndNameDTO)

            Return _orderAPI.GetPaymentMethods()

        End Function

    End Class

End Namespace
