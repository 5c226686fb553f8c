' Groups the injected cashbook validators into one set for batches and one for detail lines. Each
' group exposes them through Validators, which builds a new list from the current property values
' every time it is read. The list order is the only ordering these groups supply. Any property
' left unassigned adds Nothing to the list.
Imports Prilelia.API.Common.Validation

Namespace Validation.Group

    Public Class CBBatchValidatorsGroup
        Inherits DTOValidatorGroup

        Public Property BankValidator As IDTOValidator

        Public Property BatchTypeValidator As IDTOValidator

        Public Property BatchExistsNew() As IDTOValidator

        Public Property ItemRepeatedWithinDTONew() As IDTOValidator

        ''' <summary>
        ''' Four entries: the bank check first, then the batch type, then batch existence, then
        ''' repeated items.
        ''' </summary>
        Protected Overrides ReadOnly Property Validators() As List(Of IDTOValidator)
            Get
                Return New List(Of IDTOValidator) From {BankValidator, BatchTypeValidator, BatchExistsNew, ItemRepeatedWithinDTONew}
            End Get
        End Property

    End Class

    Public Class CBDetailValidatorsGroup
        Inherits DTOValidatorGroup

        Public Property DetailPropertyValidatorNew() As IDTOValidator

        Public Property CodeMissingValidatorNew() As IDTOValidator

        Public Property ValueValidatorNew() As IDTOValidator

        Public Property ValidateNonRecoverableVATNew() As IDTOValidator

        Public Property ForceAccountToTransactionNew() As IDTOValidator

        Public Property GoodsVATValidatorNew() As IDTOValidator

        Public Property CodesValidatorNew() As IDTOValidator

        Public Property VatCodeMandatoryNew() As IDTOValidator

        Public Property VatCodeValidatorNew() As IDTOValidator

        Public Property CBValueDecimalPlaces() As IDTOValidator

        Public Property ExpRevCodeValidatorNew() As IDTOValidator

        Public Property ProjectCodeValidatorNew() As IDTOValidator

        Public Property ProjectPartialValidatorNew() As IDTOValidator

        Public Property PRGLIntegrationValidatorNew() As IDTOValidator

        Public Property NoProjectOnVATLineNew() As IDTOValidator

        ''' <summary>
        ''' Fifteen entries. CBValueDecimalPlaces is placed last even though it is declared among
        ''' the others, and the value check comes before the VAT and code checks.
        ''' </summary>
        Protected Overrides ReadOnly Property Validators() As List(Of IDTOValidator)
            Get
                Return New List(Of IDTOValidator) From {DetailPropertyValidatorNew, CodeMissingValidatorNew,
                                                       ValueValidatorNew, ValidateNonRecoverableVATNew, ForceAccountToTransactionNew,
                                                       GoodsVATValidatorNew, CodesValidatorNew, VatCodeMandatoryNew, VatCodeValidatorNew, ExpRevCodeValidatorNew, ProjectCodeValidatorNew,
                                                       ProjectPartialValidatorNew, PRGLIntegrationValidatorNew, NoProjectOnVATLineNew, CBValueDecimalPlaces}
            End Get
        End Property

    End Class

End Namespace
