' Lists document statuses from the order API in a code-and-name browse. Unlike the confirmation
' browse, it passes False as the second flag and keeps the base class's handling of the chosen
' result.
Imports Prilelia.DTO.Base
Imports Prilelia.Excelerator.Sage200.Browses
Imports Prilelia.Sage200.Finance.Types

Namespace Prilelia.Excelerator.Sage200.Finance.Browses.Order
Public Class DocumentStatusBrowse
    Inherits CodeAndNameItemsBrowse

    Private _orderAPI As IOrderAPI

    Public Sub New(ordAPI As IOrderAPI)

        MyBase.New(New CodeAndNameBrowseDTO(True, False, "Document Status", "", "Document Status"))
        _orderAPI = ordAPI

    End Sub

    Protected Overrides Function GetData() As Collections.Generic.IList(Of DTO.Base.CodeAndNameDTO)
        Return _orderAPI.GetDocumentStatus()
    End Function

End Class
End Namespace
