' Supplies the analysis codes for the current spreadsheet cell by asking the sales order API for
' the code set whose number appears in the current column's property name. SOPInvoiceAPI must be
' set before the browse loads its data.
Imports Prilelia.DTO.Base
Imports Prilelia.Excelerator.Sage200.Finance.BaseBrowses
Imports Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Header
Imports Prilelia.Sage200.Finance.Types.SalesOrder

Namespace Prilelia.Excelerator.Sage200.Invoicing.Browses.Invoicing

    Public Class AnalysisCodesBrowse(Of T As OrderDTO)
        Inherits AnalysisCodesBaseBrowse

        Public Sub New()
            MyBase.New()
        End Sub

        Public Property SOPInvoiceAPI As ISalesOrderAPI

        Protected Overrides Function GetData() As IList(Of CodeAndNameDTO)
            SetItemSource()
            Dim r As New System.Text.RegularExpressions.Regex("\d+")
            ' The first run of digits in the property name selects the set, so a property named
            ' "AnalysisCode3" requests set 3.
            Dim data = SOPInvoiceAPI.GetAnalysisCodes(CInt(r.Match(CurrentRange.PropertyName.Name).Value))
            Dim result As IList(Of CodeAndNameDTO)
            ' A missing response becomes an empty list, so callers never receive Nothing.
            If data IsNot Nothing Then
                result = data.Values
            Else
                result = New List(Of CodeAndNameDTO)
            End If
            ItemSource.Caption = "Analysis Codes"
            Return result
        End Function

    End Class

End Namespace
