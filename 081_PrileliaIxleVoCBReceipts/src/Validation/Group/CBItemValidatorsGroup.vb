' Holds the ordered chain of item-level checks and setters for a cash book item, run before its
' details. The chain strips zero lines, checks item properties and duplicates in other batches,
' and sets and clears VAT data. It then checks lines, dates, payer, customer or supplier, and item
' number, fills defaults and bank currency, and ends with VAT register, base currency and cheque
' checks.
Imports Prilelia.API.Common.Validation
Namespace Validation.Group

    Public Class CBItemValidatorsGroup
        Inherits DTOValidatorGroup

        ''' <summary>
        ''' The declaration order of these properties has no effect; only the array in Validators
        ''' sets the sequence.
        ''' </summary>
        Public Property StripZeroLinesValidatorNew As IDTOValidator
        Public Property ItemPropertyValidatorNew As IDTOValidator
        Public Property ItemExistsInOtherBatchNew As IDTOValidator
        Public Property AccountBaseCurrencyNew As IDTOValidator
        Public Property SetVATMethodNew As IDTOValidator
        Public Property ClearVATLinesNew As IDTOValidator
        Public Property ClearVATAmountsNew As IDTOValidator
        Public Property ItemExistsOnAppendToBatchNew As IDTOValidator
        Public Property LinesMandatoryValidatorNew As IDTOValidator
        Public Property EffectiveDateValidatorNew As IDTOValidator
        Public Property PayerNoNotBlank As IDTOValidator
        Public Property ValidCustomer As IDTOValidator
        Public Property ValidSupplier As IDTOValidator
        Public Property ItemNoMissingValidatorNew As IDTOValidator
        Public Property SetDefaultValues As IDTOValidator
        Public Property SetBankCurrency As IDTOValidator
        Public Property VATRegisterValidatorNew As IDTOValidator
        Public Property CheckChequeNo As IDTOValidator
        Public Property PreDetailValidation As IDTOValidator

        Protected Overrides ReadOnly Property Validators As List(Of IDTOValidator)
            Get
                ' A new list is built on each read, in this order. PreDetailValidation runs first,
                ' and zero lines are stripped before any line checks. SetVATMethodNew comes before
                ' the VAT clearing steps. Defaults and bank currency are set before the VAT
                ' register and base currency checks that may depend on them.
                ' ItemExistsOnAppendToBatchNew sits after the item number check, not where its
                ' property is declared.
                Return New IDTOValidator() {
                    PreDetailValidation,
                    StripZeroLinesValidatorNew,
                    ItemPropertyValidatorNew,
                    ItemExistsInOtherBatchNew,
                    SetVATMethodNew,
                    ClearVATLinesNew,
                    ClearVATAmountsNew,
                    LinesMandatoryValidatorNew,
                    EffectiveDateValidatorNew,
                    PayerNoNotBlank,
                    ValidCustomer,
                    ValidSupplier,
                    ItemNoMissingValidatorNew,
                    ItemExistsOnAppendToBatchNew,
                    SetDefaultValues,
                    SetBankCurrency,
                    VATRegisterValidatorNew,
                    AccountBaseCurrencyNew,
                    CheckChequeNo
                }.ToList()
            End Get
        End Property

    End Class

End Namespace
