' Groups the PL invoice header validators. Spring autowires each one as an IDTOValidator, and the
' Validators property hands all of them to the DTOValidatorGroup base as one ordered list. The
' list order, not the order of declaration, sets the sequence: supplier and item-number checks
' come first, then line stripping and VAT setup, then defaults, dates, accounts, currency and
' analysis codes, with PreDetailValidation last. Both SwitchItemNos and
' PLItemExistsInOtherPostedBatch report IsCritical as True.
Imports Spring.Context
Imports Prilelia.API.Common.Validation

Namespace Validation.Item
    Public Class PLInvoiceHeadersValidatorGroup
        Inherits DTOValidatorGroup

        ''' <summary>
        ''' Spring autowiring sets every property below; one left unset would put Nothing into the
        ''' Validators list.
        ''' </summary>
        <Spring.Objects.Factory.Attributes.Autowired>
        Public Property ValidSupplierNew As IDTOValidator

        <Spring.Objects.Factory.Attributes.Autowired>
        Public Property PLItemExistsInOtherPostedBatch As IDTOValidator

        ''' <summary>
        ''' SwitchItemNos comes just before UniquePaymentRefernce in the list, so any
        ''' PaymentReference it copies from ItemNo is already in place when uniqueness is checked.
        ''' </summary>
        <Spring.Objects.Factory.Attributes.Autowired>
        Public Property SwitchItemNos As IDTOValidator

        <Spring.Objects.Factory.Attributes.Autowired>
        Public Property UniquePaymentRefernce As IDTOValidator

        <Spring.Objects.Factory.Attributes.Autowired>
        Public Property ItemNoMissingValidatorNew As IDTOValidator

        <Spring.Objects.Factory.Attributes.Autowired>
        Public Property FinanceVATRegisterValidatorNew As IDTOValidator

        <Spring.Objects.Factory.Attributes.Autowired>
        Public Property SetDefaultValues As IDTOValidator

        <Spring.Objects.Factory.Attributes.Autowired>
        Public Property DueDateValidator As IDTOValidator

        <Spring.Objects.Factory.Attributes.Autowired>
        Public Property ControlAccountValidator As IDTOValidator

        <Spring.Objects.Factory.Attributes.Autowired>
        Public Property AccountBaseCurrencyNew As IDTOValidator

        ''' <summary>
        ''' The header analysis-code validators A, B and C run one after another, straight after
        ''' AccountBaseCurrencyNew.
        ''' </summary>
        <Spring.Objects.Factory.Attributes.Autowired>
        Public Property AnalysisCodeAValidatorHeader As IDTOValidator

        <Spring.Objects.Factory.Attributes.Autowired>
        Public Property AnalysisCodeBValidatorHeader As IDTOValidator

        <Spring.Objects.Factory.Attributes.Autowired>
        Public Property AnalysisCodeCValidatorHeader As IDTOValidator

        <Spring.Objects.Factory.Attributes.Autowired>
        Public Property InvoiceHeaderDA0904ExtValidator As IDTOValidator

        <Spring.Objects.Factory.Attributes.Autowired>
        Public Property InvoiceHeaderDA1173Validator As IDTOValidator

        <Spring.Objects.Factory.Attributes.Autowired>
        Public Property OurReferenceValidator As IDTOValidator

        <Spring.Objects.Factory.Attributes.Autowired>
        Public Property SettlementDiscountDatesValidatorNew As IDTOValidator

        <Spring.Objects.Factory.Attributes.Autowired>
        Public Property RetentionCodeValidator As IDTOValidator

        <Spring.Objects.Factory.Attributes.Autowired>
        Public Property SupplierItemValidator As IDTOValidator

        <Spring.Objects.Factory.Attributes.Autowired>
        Public Property PreDetailValidation As IDTOValidator

        ''' <summary>
        ''' StripZeroLinesValidatorNew is declared late but runs sixth, before the item property,
        ''' batch, VAT and lines-mandatory checks.
        ''' </summary>
        <Spring.Objects.Factory.Attributes.Autowired>
        Public Property StripZeroLinesValidatorNew As IDTOValidator

        <Spring.Objects.Factory.Attributes.Autowired>
        Public Property ItemPropertyValidatorNew As IDTOValidator

        <Spring.Objects.Factory.Attributes.Autowired>
        Public Property ItemExistsInOtherBatchNew As IDTOValidator

        <Spring.Objects.Factory.Attributes.Autowired>
        Public Property ItemExistsOnAppendToBatchNew As IDTOValidator

        ''' <summary>
        ''' SetVATMethodNew, ClearVATLinesNew and ClearVATAmountsNew run in that order, before
        ''' LinesMandatoryValidatorNew.
        ''' </summary>
        <Spring.Objects.Factory.Attributes.Autowired>
        Public Property SetVATMethodNew As IDTOValidator

        <Spring.Objects.Factory.Attributes.Autowired>
        Public Property ClearVATLinesNew As IDTOValidator

        <Spring.Objects.Factory.Attributes.Autowired>
        Public Property ClearVATAmountsNew As IDTOValidator

        <Spring.Objects.Factory.Attributes.Autowired>
        Public Property LinesMandatoryValidatorNew As IDTOValidator

        <Spring.Objects.Factory.Attributes.Autowired>
        Public Property EffectiveDateValidatorNew As IDTOValidator

        ''' <summary>
        ''' All of the nested validators contained within this group.
        ''' </summary>
        ''' <value>The validators.</value>
        Protected Overrides ReadOnly Property Validators As System.Collections.Generic.List(Of IDTOValidator)
            Get
                ' Each read builds a new list from the current property values, and each of the 29
                ' autowired validators appears once. Reordering this list changes the order of the
                ' checks and which later validators see data written by earlier ones, such as the
                ' PaymentReference set by SwitchItemNos.
                Return New IDTOValidator() _
                    {ValidSupplierNew,
                        PLItemExistsInOtherPostedBatch,
                        SwitchItemNos,
                        UniquePaymentRefernce,
                        ItemNoMissingValidatorNew,
                        StripZeroLinesValidatorNew,
                        ItemPropertyValidatorNew,
                        ItemExistsInOtherBatchNew,
                        ItemExistsOnAppendToBatchNew,
                        SetVATMethodNew,
                        ClearVATLinesNew,
                        ClearVATAmountsNew,
                        LinesMandatoryValidatorNew,
                        EffectiveDateValidatorNew,
                        FinanceVATRegisterValidatorNew,
                        SetDefaultValues,
                        DueDateValidator,
                        ControlAccountValidator,
                        AccountBaseCurrencyNew,
                        AnalysisCodeAValidatorHeader,
                        AnalysisCodeBValidatorHeader,
                        AnalysisCodeCValidatorHeader,
                        InvoiceHeaderDA0904ExtValidator,
                        InvoiceHeaderDA1173Validator,
                        OurReferenceValidator,
                        SettlementDiscountDatesValidatorNew,
                        RetentionCodeValidator,
                        SupplierItemValidator,
                        PreDetailValidation}.ToList
            End Get
        End Property
    End Class
End Namespace
