Imports Prilelia.API.Common.Validation
Imports Prilelia.IxleVo.Finance.Common.Validation.FinancialTransactionItem

Namespace Validation.PostDetails
    ''' <summary>
    ''' Supplies the post-details validators as one group by overriding Validators with a fixed
    ''' order of steps.
    ''' </summary>
    Public Class PLInvoicePostDetailsValidatorsGroup
        Inherits DTOValidatorGroup

        ' default rules

        Public Property CalculateTotalsAndRetentionsNew As IDTOValidator
        Public Property AuthoriserValidator As IDTOValidator

        Public Property SettlementDiscountValueCalculateNew As IDTOValidator

        ''' <summary>
        ''' Runs second, after retentions and before the first user totals check.
        ''' </summary>
        Public Property CalculateTotalsAndVATNew As IDTOValidator
        Public Property UserTotalsNew As IDTOValidator

		''' <summary>
		''' Runs right after the first user totals check and before the authoriser step.
		''' </summary>
		Public Property TotalLinesValidatorNew As IDTOValidator


        ''' <summary>
        ''' The array is rebuilt on every Get from the current property values, so a property
        ''' assigned later still takes effect in its fixed slot.
        ''' </summary>
        Protected Overrides ReadOnly Property Validators As System.Collections.Generic.List(Of IDTOValidator)
            Get
                ' UserTotalsNew appears twice, so user totals are checked both before and after
                ' the authoriser and settlement discount steps.
                Return (
                    {CalculateTotalsAndRetentionsNew, CalculateTotalsAndVATNew, UserTotalsNew, TotalLinesValidatorNew,
                     AuthoriserValidator, SettlementDiscountValueCalculateNew, UserTotalsNew}).ToList()
            End Get
        End Property
    End Class
End Namespace
