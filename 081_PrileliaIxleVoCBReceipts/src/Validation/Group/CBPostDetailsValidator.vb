' Groups the item checks run after its details: compute totals and VAT, then check line totals,
' user totals, total sign, and bank-currency VAT amounts.
Imports Prilelia.API.Common.Validation
Namespace Validation.Group

    Public Class CBPostDetailsValidator
        Inherits DTOValidatorGroup

        Public Property CalculateTotalsAndVATNew As IDTOValidator
        Public Property TotalLinesValidatorNew As IDTOValidator
        Public Property UserTotalsNew As IDTOValidator
        Public Property CheckTotalSign As IDTOValidator
        Public Property VATAmountByBankCurrency As IDTOValidator

        Protected Overrides ReadOnly Property Validators As List(Of IDTOValidator)
            Get
                ' Totals are computed first so the later checks see current values. The
                ' bank-currency step comes last and may overwrite detail bank values.
                Return New IDTOValidator() {
                    CalculateTotalsAndVATNew,
                    TotalLinesValidatorNew,
                    UserTotalsNew,
                    CheckTotalSign,
                    VATAmountByBankCurrency
                }.ToList()
            End Get
        End Property

    End Class

End Namespace
