' Supplies the tax code browse for journal detail rows. GetData reads the tax code list through
' NLJournalAPI. CopyResults writes the chosen code's name, short code and rate into that row's
' detail columns.
Imports Prilelia.Excelerator.Sage200.Finance
Imports Prilelia.Sage200.Finance.Types.NominalLedger
Imports Prilelia.Sage200.Finance.Types
Imports Prilelia.Excelerator.Sage200
Imports Prilelia.Sage200.Finance.Server.Types.NominalLedger
Imports Prilelia.Sage200.Finance.Server.Types

Namespace Prilelia.Excelerator.Sage200.NLJournals.Browses
    Public Class TaxCodes
        Inherits TaxCodesBrowseBaseGeneric(Of NLJournalDetailDTO)

        ''' <summary>
        ''' GetData dereferences this without a check, so it must be set before data is fetched.
        ''' </summary>
        Property NLJournalAPI As INLJournalAPI

        Protected Overrides Function GetData() As IList(Of TaxCodeDTO)
            Return NLJournalAPI.GetTaxCodes()
        End Function

        Protected Overrides Sub CopyResults(useIndex As Integer, resultSet As TaxCodeDTO)
            SpreadsheetIOAPI.PutValue(Of NLJournalDetailDTO)(useIndex, Function(x) x.TaxCodeDescription, resultSet.Name)
            SpreadsheetIOAPI.PutValue(Of NLJournalDetailDTO)(useIndex, Function(x) x.TaxCodeShort, resultSet.Code)
            ' The rate is converted to Double, so the cell gets a numeric value.
            SpreadsheetIOAPI.PutValue(Of NLJournalDetailDTO)(useIndex, Function(x) x.TaxRate, Convert.ToDouble(resultSet.Rate))
        End Sub
    End Class
End Namespace
