' Builds a fresh dictionary on each call that maps the full property path of four nominal account
' fields on a journal detail to a fixed view field name. The path strings come from
' Utils.GetFullPropertyName, and the view names are literals.
Imports Prilelia.Sage200.Finance.Server.Types.NominalLedger
Imports Prilelia.Excelerator.MetaData

Namespace Prilelia.Excelerator.Sage200.NLJournals.Browses
    Public Class NominalCodeRangeToFieldMappings
        Public Function GetNominalCodeViewMappings(Of TTraders As NLJournalDetailDTO)() As Dictionary(Of String, String)
            Dim NominalCodeViewMappings As Dictionary(Of String, String) = New Dictionary(Of String, String)
            ' Dictionary.Add throws on a duplicate key, so each property expression here must
            ' yield a distinct path.
            NominalCodeViewMappings.Add(Utils.GetFullPropertyName(Of NLJournalDetailDTO)(Function(x) x.NominalAccountDTO.AccountReference), "AccountNumber")
            NominalCodeViewMappings.Add(Utils.GetFullPropertyName(Of NLJournalDetailDTO)(Function(x) x.NominalAccountDTO.Department), "AccountDepartment")
            NominalCodeViewMappings.Add(Utils.GetFullPropertyName(Of NLJournalDetailDTO)(Function(x) x.NominalAccountDTO.CostCentre), "AccountCostCentre")
            NominalCodeViewMappings.Add(Utils.GetFullPropertyName(Of NLJournalDetailDTO)(Function(x) x.NominalAccountDTO.Name), "AccountName")
            Return NominalCodeViewMappings
        End Function
    End Class
End Namespace
