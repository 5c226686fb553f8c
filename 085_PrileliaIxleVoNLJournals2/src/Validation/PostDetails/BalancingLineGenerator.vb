' Turns a journal's rounding difference into a rounding detail and then recounts the journal
' totals. JournalBalanceValidator sets RoundingDifference when the user picks a rounding line, and
' while it is zero this step does nothing.
Imports Prilelia.IxleVo.NLJournals2.Validation.Journal
Imports Prilelia.IxleVo.Common.Types.Interfaces
Imports Prilelia.IxleVo.Finance.Types.GL
Imports Prilelia.API.Common.Validation
Imports Prilelia.DTO.Base
Imports Prilelia.IxleVo.Finance.Types.Financial

Namespace Validation.PostDetails
    Public Class BalancingLineGenerator
        Inherits JournalValidator

        Public Property NLJournalDetailValidatorGroup As IDTOValidatorGroup

        Public Property JournalTotals As JournalTotals

        Public Property SageConfig As ISageConfiguration

        Protected Overrides Function InternalValidate(validationContext As NLJournalDTO) As Boolean
            With validationContext
                If .RoundingDifference = 0 Then
                    Return True
                End If

                Dim roundingDTO As NLJournalDetailDTO = CType(.CreateDetail, NLJournalDetailDTO)
                roundingDTO.NominalCode = Me.SageConfig.GetString("NLROUNDACC")
                ' Negated so the line offsets the imbalance: a difference of 0.02 gives a line
                ' value of -0.02, posted to the NLROUNDACC account.
                roundingDTO.TransactionValue = -(validationContext.RoundingDifference)
                roundingDTO.Description = "Rounding exchange di"

                If Not Me.NLJournalDetailValidatorGroup.Validate(roundingDTO) Then
                    Return False
                End If

                ' Totals are recounted from the journal's children only once the rounding detail
                ' has passed the detail validators.
                Me.JournalTotals.Validate(validationContext)
                Return True
            End With
        End Function
    End Class
End Namespace
