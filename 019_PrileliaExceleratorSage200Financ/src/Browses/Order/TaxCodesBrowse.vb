' Lets the user pick a tax code for an order and writes the choice into the spreadsheet. GetData
' fetches the list from the order API given to the constructor. CopyResults writes the entry's
' Name into the TaxCode column and its Code into TaxRate at the given row index.
Imports Prilelia.Excelerator.Sage200.Browses
Imports Prilelia.Sage200.Finance.Types
Imports Prilelia.Sage200.Server.Types
Imports Prilelia.Sage200.Finance.Server.Types
Imports Prilelia.DTO.Base
Imports System.Linq.Expressions

Namespace Prilelia.Excelerator.Sage200.Finance.Browses.Order

    Public Class TaxCodesBrowse(Of T As Global.Prilelia.Sage200.Finance.Server.Types.ITaxCode)
        Inherits Global.Prilelia.Excelerator.Sage200.Browses.TaxCodes

        Private Property _orderAPI As IOrderAPI

        Sub New(orderAPI As IOrderAPI)
            Me._orderAPI = orderAPI

        End Sub

        Protected Overrides Sub CopyResults(useIndex As Integer, resultSet As CodeAndNameDTO)
            SpreadsheetIOAPI.PutValue(useIndex, Function(x As T) x.TaxCode, resultSet.Name)

            ' TaxRate is written only when Code is set; an entry whose Code is Nothing leaves that
            ' cell unwritten by this method.
            If resultSet.Code IsNot Nothing Then
                SpreadsheetIOAPI.PutValue(useIndex, Function(x As T) x.TaxRate, resultSet.Code)
            End If
        End Sub

        Protected Overrides Function GetData() As System.Collections.Generic.IList(Of CodeAndNameDTO)
            Return _orderAPI.GetTaxCodes()
        End Function


    End Class
End Namespace
