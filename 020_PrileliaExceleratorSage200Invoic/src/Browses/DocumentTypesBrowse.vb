' Offers a fixed pick list of two document types, Invoice and CreditNote, for a spreadsheet
' browse, and writes the chosen entry into the DocumentType property of the invoice row at the
' given index. GetData builds the list and also stores it as the browse's items, and FilterRecord
' narrows it as the user types.
Imports Prilelia.DTO.Base
Imports Prilelia.Excelerator.SpreadsheetInterface
Imports Prilelia.Excelerator.Sage200.Browses
Imports Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Header
Imports Prilelia.Sage200.Finance.Server.Types.SalesOrder.Header

Namespace Prilelia.Excelerator.Sage200.Invoicing.Browses
    Public Class DocumentTypesBrowse
        Inherits CodeAndNameItemsBrowse

        Public Sub New()
            MyBase.New(New CodeAndNameBrowseDTO(False, True, "", "Document Type", "Document Types"))
        End Sub

        Protected Overrides Sub CopyResults(useIndex As Integer, resultSet As CodeAndNameDTO)
            ' The Name is written, not the Code, though both are the same for these two entries.
            SpreadsheetIOAPI.PutValue(Of InvoiceDTO)(useIndex, Function(x) CType(x.DocumentType, Object), resultSet.Name)
        End Sub

        Protected Overrides Function FilterRecord(value As String, checkValueInItems As IList(Of CodeAndNameDTO)) As System.Collections.IList
            ' Case-sensitive substring match on Code against the trimmed input, so "Credit" keeps
            ' only CreditNote and blank input keeps both.
            Return checkValueInItems.Where(Function(i) i.Code.Contains(value.Trim)).ToList
        End Function

        Protected Overrides Function GetData() As System.Collections.Generic.IList(Of CodeAndNameDTO)
            Dim documentTypes As New List(Of CodeAndNameDTO)
            documentTypes.Add(New CodeAndNameDTO() With {.Code = "Invoice", .Name = "Invoice"})
            documentTypes.Add(New CodeAndNameDTO() With {.Code = "CreditNote", .Name = "CreditNote"})
            ' The same list is both shown by the browse and returned to the caller.
            ItemSource.Items = CType(documentTypes, IList)
            Return documentTypes
        End Function


    End Class

End Namespace
