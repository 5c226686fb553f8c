' Lists confirmation types from the order API. When one is chosen, only its code is written to the
' selected line, in the cell for the current range's property.
Imports Prilelia.DTO.Base
Imports Prilelia.Excelerator.Sage200.Browses
Imports Prilelia.Sage200.Finance.Types

Namespace Prilelia.Excelerator.Sage200.Finance.Browses.Order
Public Class ConfirmationsBrowse
    Inherits CodeAndNameItemsBrowse

    Private _orderAPI As IOrderAPI

    Public Sub New(ordAPI As IOrderAPI)

        MyBase.New(New CodeAndNameBrowseDTO(True, True, "Confirmation Type", "", "Confirmation Types"))
        _orderAPI = ordAPI

    End Sub

    Protected Overrides Function GetData() As Collections.Generic.IList(Of DTO.Base.CodeAndNameDTO)
        Return _orderAPI.GetConfirmations()
    End Function

    Protected Overrides Sub CopyResults(lineIndex As Integer, resultSet As CodeAndNameDTO)
        ' The name part of the choice is not written.
        SpreadsheetIOAPI.PutValue(lineIndex, CurrentRange.PropertyName.FullName(), resultSet.Code)

    End Sub

End Class
End Namespace
