' Holds the injected header-level validators for a journal and lists, in run order, the ones this
' group applies. Each property is one validator. Only the validators placed in the Validators list
' are run.
Imports Prilelia.API.Common.Validation
Imports Prilelia.IxleVo.NLJournals2.Validation.Journal

Namespace Validation.Journal
    Public Class NLJournalValidatorGroup
        Inherits DTOValidatorGroup

        Public Property BaseJournalHeaderAnalysisCodeValidator As IDTOValidator
        Public Property CompanyChanger As IDTOValidator
        Public Property EffectiveDateValidator As IDTOValidator
        Public Property GroupIndicator As IDTOValidator
        Public Property JournalHeaderAAnalysisCodeValidator As IDTOValidator
        Public Property JournalHeaderBAnalysisCodeValidator As IDTOValidator
        Public Property JournalHeaderCAnalysisCodeValidator As IDTOValidator
        Public Property JournalNumberOnRegistry As IDTOValidator
        Public Property JournalNumberUsed As IDTOValidator
        Public Property NLStripZeroLinesValidator As IDTOValidator
        Public Property JournalDateValidator As IDTOValidator
        Public Property JournalType As IDTOValidator
        Public Property SequentialNumbering As IDTOValidator
        Public Property YearIndicator As IDTOValidator

        'New For NL
        Public Property ItemPropertyValidatorNew As IDTOValidator
        Public Property YearIndicatorValidator As IDTOValidator
        Public Property LinesMandatoryValidatorNew As IDTOValidator
        Public Property AccountBaseCurrencyNew As IDTOValidator

        Protected Overrides ReadOnly Property Validators As List(Of IDTOValidator)
            Get
                ' A new list is built on every read, so a property set after construction is still
                ' picked up. An unset property becomes a Nothing entry. The order matters because
                ' earlier validators change the journal: zero lines are stripped first,
                ' GroupIndicator fills in a default, and JournalNumberUsed sets IsNew before
                ' SequentialNumbering reads it. JournalDateValidator also fills in Dated ahead of
                ' EffectiveDateValidator.
                Return New IDTOValidator() {NLStripZeroLinesValidator,
                                            GroupIndicator,
                                            JournalType,
                                            YearIndicatorValidator,
                                            JournalNumberUsed,
                                            JournalNumberOnRegistry,
                                            ItemPropertyValidatorNew,
                                            SequentialNumbering,
                                            LinesMandatoryValidatorNew,
                                            JournalDateValidator,
                                            EffectiveDateValidator,
                                            AccountBaseCurrencyNew,
                                            JournalHeaderAAnalysisCodeValidator,
                                            JournalHeaderBAnalysisCodeValidator,
                                            JournalHeaderCAnalysisCodeValidator}.ToList()
            End Get
        End Property
    End Class
End Namespace
