' Groups the validators run on each invoice detail line. Each one is supplied through a settable
' property, and the Validators property hands them to the base group in a fixed order that differs
' from the order of declaration.
Imports Prilelia.IxleVo.Finance.Common.Validation.FinancialTransaction.Detail
Imports Prilelia.IxleVo.Finance.Common.Validation.PL
Imports Prilelia.API.Common.Validation

Namespace Validation.Detail
    Public Class PLInvoiceDetailValidatorsGroup
        Inherits DTOValidatorGroup
        Public Property DetailAnalysisCodeAValidator As IDTOValidator
        Public Property DetailAnalysisCodeBValidator As IDTOValidator
        Public Property DetailAnalysisCodeCValidator As IDTOValidator
        Public Property NominalCodeValidator As IDTOValidator
        Public Property DetailBasicValidator As IDTOValidator
        Public Property ValueDecimalPlacesNew As IDTOValidator
        Public Property DetailRetentionCodeValidator As IDTOValidator
        Public Property DetailPropertyValidatorNew As IDTOValidator
        Public Property CodeMissingValidatorNew As IDTOValidator
        Public Property ValueValidatorNew As IDTOValidator
        Public Property ValidateNonRecoverableVATNew As IDTOValidator
        Public Property ForceAccountToTransactionNew As IDTOValidator
        Public Property GoodsVATValidatorNew As IDTOValidator
        Public Property CodesValidatorNew As IDTOValidator
        Public Property VatCodeMandatoryNew As IDTOValidator
        Public Property PLVatCodeValidator As IDTOValidator
        Public Property ProjectDetailsValidatorGroupNew As IDTOValidatorGroup
        Protected Overrides ReadOnly Property Validators As System.Collections.Generic.List(Of API.Common.Validation.IDTOValidator)
            Get
                ' Rebuilt on each read from the current properties, so an unset one appears as
                ' Nothing. GoodsVATValidatorNew runs before VatCodeMandatoryNew and
                ' PLVatCodeValidator, which read the indicator. NominalCodeValidator rewrites the
                ' nominal code before later validators. DetailBasicValidator derives local value
                ' and VAT amount before ValueDecimalPlacesNew and DetailRetentionCodeValidator.
                Return New IDTOValidator() {DetailPropertyValidatorNew, CodeMissingValidatorNew, ValueValidatorNew, ValidateNonRecoverableVATNew, ForceAccountToTransactionNew, GoodsVATValidatorNew, CodesValidatorNew, VatCodeMandatoryNew, PLVatCodeValidator, DetailAnalysisCodeAValidator, DetailAnalysisCodeBValidator, DetailAnalysisCodeCValidator, NominalCodeValidator, DetailBasicValidator, ValueDecimalPlacesNew, DetailRetentionCodeValidator}.ToList()
            End Get
        End Property
    End Class
End Namespace
