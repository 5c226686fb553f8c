' Normalises the journal's group indicator in place and rejects any value other than Y, N or B.
Imports Prilelia.IxleVo.Finance.Types.GL
Imports Prilelia.IxleVo.Finance.Common.Validation.FinancialTransaction

Namespace Validation.Journal
    Public Class GroupIndicator : Inherits JournalValidator

        Protected Overrides Function InternalValidate(ByVal nlJournalDTO As NLJournalDTO) As Boolean
            Dim result As Boolean = True
            With nlJournalDTO
                ' A missing or blank indicator becomes N, so an empty indicator never fails the
                ' journal.
                If .GroupIndicator Is Nothing OrElse String.IsNullOrWhiteSpace(.GroupIndicator) Then
                    .GroupIndicator = "N"
                Else
                    ' Upper-casing before the comparison accepts lower-case input: for example,
                    ' 'b' is stored as 'B' and passes.
                    .GroupIndicator = .GroupIndicator.ToUpper
                    If .GroupIndicator <> "Y" And .GroupIndicator <> "N" And .GroupIndicator <> "B" Then
                        AddMessage("InvalidGroupIndicator", .GroupIndicator)
                        result = False
                    End If
                End If
            End With
            Return result
        End Function

    End Class
End Namespace
