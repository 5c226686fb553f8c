Imports Prilelia.Excelerator.Sage200.Browses
Imports Prilelia.Sage200.Finance.Types.NominalLedger
Imports Prilelia.DTO.Base
Imports Prilelia.Sage200.Finance.Types

Namespace Prilelia.Excelerator.Sage200.NLJournals.Browses
    ''' <summary>
    ''' Supplies a code-and-description browse of nominal transaction analyses: the constructor
    ''' gives the base browse its fixed columns and title, and rows come from the assigned
    ''' NLJournalAPI.
    ''' </summary>
    Public Class TransactionAnalysises
        Inherits CodeAndNameItemsBrowse
        Property NLJournalAPI As INLJournalAPI

        Public Sub New()
            ' Labels the columns Code and Description under the title "Transaction Analysises".
            MyBase.New(New CodeAndNameBrowseDTO(True, True, "Code", "Description", "Transaction Analysises"))
        End Sub

        ''' <summary>
        ''' NLJournalAPI must be assigned before data is requested, or this call throws
        ''' NullReferenceException.
        ''' </summary>
        Protected Overrides Function GetData() As IList(Of CodeAndNameDTO)
            ' The API's list is returned as is, so the browse shows exactly what that call
            ' returns.
            Return NLJournalAPI.GetNominalTransactionAnalysises()
        End Function
    End Class
End Namespace
