' Gathers the validators applied to a nominal ledger journal detail line into one group. Each
' validator is injected through its own property, and the overridden Validators property assembles
' them into a fixed sequence for the DTOValidatorGroup base class to work from.
Imports System.Collections.Generic
Imports Prilelia.API.Common.Validation

Namespace Validation.Detail

    Public Class NLJournalDetailValidatorGroup
        Inherits DTOValidatorGroup

        ''' <summary>
        ''' Each property is typed only as IDTOValidator, so the concrete class that runs depends
        ''' entirely on what is assigned here.
        ''' </summary>
        Public Property ApportionForShortCodes As IDTOValidator
        Public Property BaseJournalDetailAnalysisCodeValidator As IDTOValidator
        Public Property CreditDebitValidator As IDTOValidator
        Public Property DirectPostingValidator As IDTOValidator
        Public Property ForceAccountCurrencyToBase As IDTOValidator
        Public Property GoodsVATIndicatorValidator As IDTOValidator
        Public Property JournalDetailAAnalysisCodeValidator As IDTOValidator
        Public Property JournalDetailBAnalysisCodeValidator As IDTOValidator
        Public Property JournalDetailCAnalysisCodeValidator As IDTOValidator
        Public Property NLVatCodeValidator As IDTOValidator
        Public Property SetFixedRateIndicators As IDTOValidator
        Public Property SetLineDescription As IDTOValidator

        Public Property CodeMissingValidatorNew As IDTOValidator
        Public Property CodesValidatorNew As IDTOValidator
        Public Property TransactionBaseValidatorNew As IDTOValidator
        Public Property BaseReportingValidatorNew As IDTOValidator
        Public Property ValueDecimalPlacesNew As IDTOValidator
        Public Property VatCodeValidator As IDTOValidator
        Public Property ExpRevCodeValidatorNew As IDTOValidator
        Public Property ProjectCodeValidatorNew As IDTOValidator
        Public Property ProjectPartialValidatorNew As IDTOValidator
        Public Property NoProjectOnVATLineNew As IDTOValidator
        Public Property PRGLIntegrationValidatorNew As IDTOValidator
        Public Property PostingCodeAndProjectExpenseCodeEnteredValidator As IDTOValidator

        ''' <summary>
        ''' The list is rebuilt on every read, so validators assigned after construction are picked
        ''' up; a property left unset is added to the list as Nothing rather than left out.
        ''' </summary>
        Protected Overrides ReadOnly Property Validators() As List(Of IDTOValidator)
            Get
                ' CodeMissingValidatorNew and the nominal/project clash check come first,
                ' CreditDebitValidator sets the signed TransactionValue ahead of the value and
                ' currency validators, the A, B and C analysis code checks follow the project and
                ' VAT checks, and SetFixedRateIndicators, ApportionForShortCodes and
                ' SetLineDescription close the sequence.
                Return New List(Of IDTOValidator) From {
                    CodeMissingValidatorNew,
                    PostingCodeAndProjectExpenseCodeEnteredValidator,
                    CreditDebitValidator,
                    GoodsVATIndicatorValidator,
                    CodesValidatorNew,
                    TransactionBaseValidatorNew,
                    BaseReportingValidatorNew,
                    ForceAccountCurrencyToBase,
                    ValueDecimalPlacesNew,
                    ExpRevCodeValidatorNew,
                    ProjectCodeValidatorNew,
                    ProjectPartialValidatorNew,
                    VatCodeValidator,
                    NoProjectOnVATLineNew,
                    JournalDetailAAnalysisCodeValidator,
                    JournalDetailBAnalysisCodeValidator,
                    JournalDetailCAnalysisCodeValidator,
                    SetFixedRateIndicators,
                    ApportionForShortCodes,
                    SetLineDescription
                    }
            End Get
        End Property
    End Class

End Namespace
