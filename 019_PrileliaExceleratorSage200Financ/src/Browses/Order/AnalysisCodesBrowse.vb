' Supplies the analysis-code list for an order browse by taking the number found in the current
' range's property name and asking the order API for that analysis group's values. GetData
' prepares ItemSource first, then sets its caption once the items are known.
Imports System.Collections.Generic
Imports System.Text.RegularExpressions
Imports Prilelia.DTO.Base
Imports Prilelia.Sage200.Finance.Server.Types
Imports Prilelia.Sage200.Finance.Types
Imports Prilelia.Excelerator.Sage200.Finance.BaseBrowses

Namespace Prilelia.Excelerator.Sage200.Finance.Browses.Order
Public Class AnalysisCodesBrowse
    Inherits AnalysisCodesBaseBrowse

    Private WithEvents _orderAPI As IOrderAPI

    Public Sub New(orderAPI As IOrderAPI)
        Me._orderAPI = orderAPI
    End Sub

    Protected Overrides Function GetData() As IList(Of CodeAndNameDTO)
        SetItemSource()

        ' The pattern matches the first run of digits, so a property name such as "AnalysisCode12"
        ' selects group 12.
        Dim r As Regex = New Regex("\d+")
        Dim analysisGroup As AnalysisCodeDto = _orderAPI.GetAnalysisCodes(CType(r.Match(
                                                    CurrentRange.PropertyName.Name).Value, Integer))

        Dim items As IList(Of CodeAndNameDTO)
        ' A missing group becomes an empty list, so the browse shows no rows.
        If analysisGroup IsNot Nothing Then
            items = analysisGroup.Values
        Else
            items = New List(Of CodeAndNameDTO)
        End If

        ItemSource.Caption = "Analysis Codes"
        Return items
    End Function

End Class
End Namespace
