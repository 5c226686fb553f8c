' Offers nominal transaction analysis codes for ledger entry rows. GetData pulls them from the
' ledger API held in LedgerInvoiceAPI, and CopyResults writes the chosen code into the
' TransactionAnalysis field of the detail row at the given index. The property is typed
' ILedgerAPI, so unlike the other ledger browses no header type parameter is needed.
Imports Prilelia.Excelerator.Sage200.Browses
Imports Prilelia.Sage200.Finance.Types
Imports Prilelia.Sage200.Finance.Server.Types
Imports Prilelia.DTO.Base


Namespace Prilelia.Excelerator.Sage200.Finance.Browses.Ledger
    ''' <summary>
    ''' Returns the transaction analysises to be used for a nominal entry
    ''' </summary>
    Public Class TransactionAnalysises(Of TDetail As LedgerDetailDTO)
        Inherits CodeAndNameItemsBrowse

#Region "Properties"
        Public Property LedgerInvoiceAPI As ILedgerAPI

#End Region

        Public Sub New()
            MyBase.New(New CodeAndNameBrowseDTO(True, True, "Code", "Description", "Transaction Analysises"))
        End Sub


        ''' <summary>
        ''' Only the Code of the chosen item is stored, not its description.
        ''' </summary>
        Protected Overrides Sub CopyResults(useIndex As Integer, resultSet As CodeAndNameDTO)
            SpreadsheetIOAPI.PutValue(useIndex, Function(x As TDetail) x.TransactionAnalysis, resultSet.Code)
        End Sub

        Protected Overloads Overrides Function GetData() As System.Collections.Generic.IList(Of Prilelia.DTO.Base.CodeAndNameDTO)
            Return LedgerInvoiceAPI.GetNominalTransactionAnalysises
        End Function
    End Class
End Namespace
