' Fills a code-and-name browse with fulfilment options taken from the order API passed to the
' constructor.
Option Explicit On
Option Strict On

Imports Prilelia.DTO.Base
Imports Prilelia.Excelerator.Sage200.Browses
Imports Prilelia.Excelerator.Shared.BrowseCore
Imports Prilelia.Sage200.Finance.Types

Namespace Prilelia.Excelerator.Sage200.Finance.Browses

    Public Class FullFilmentsBrowse

        Inherits CodeAndNameItemsBrowse
        Dim _orderAPI As IOrderAPI

        Public Sub New(ordAPI As IOrderAPI)

            MyBase.New(New CodeAndNameBrowseDTO(False, True, String.Empty, "Fulfilment", "Fulfilments"))
            ' GetData only reads this, so the caller's API instance decides where the fulfilments
            ' come from.
            _orderAPI = ordAPI
        End Sub

        Protected Overrides Function GetData() As IList(Of CodeAndNameDTO)

            Return _orderAPI.GetFulfilments()

        End Function

    End Class

End Namespace
