Imports System.Collections.Generic
Imports Prilelia.API.Common.Validation

Namespace Validation.Detail

    ''' <summary>
    ''' Groups the checks run on each invoice detail line.
    ''' </summary>
    Public Class SLInvoiceDetailValidatorGroup
        Inherits DTOValidatorGroup


        ''' <summary>
        ''' Checks the properties of the detail are valid.
        ''' </summary>
        ''' <remarks></remarks>
        Public Property DetailPropertyValidatorNew() As IDTOValidator

        ''' <summary>
        ''' Checks if the code is missing.
        ''' </summary>
        ''' <remarks></remarks>
        Public Property CodeMissingValidatorNew() As IDTOValidator

        ''' <summary>
        ''' validates the value of the item.
        ''' </summary>
        ''' <remarks></remarks>
        Public Property ValueValidatorNew() As IDTOValidator

        ''' <summary>
        ''' Checks the NonRecoverableVat value is not populated (if inc vat) as it's not allowed on vat inclusive invoices.
        ''' </summary>
        ''' <remarks></remarks>
        Public Property ValidateNonRecoverableVATNew() As IDTOValidator

        ''' <summary>
        ''' Sets the accounts from to the transaction if they are empty and to be force to transaction layout.
        ''' </summary>
        ''' <remarks></remarks>
        Public Property ForceAccountToTransactionNew() As IDTOValidator

        ''' <summary>
        ''' Checks the goods vat indicator, if it is empty and gltype is equal to 0.
        ''' </summary>
        ''' <remarks></remarks>
        Public Property GoodsVATValidatorNew() As IDTOValidator

        ''' <summary>
        ''' Checks if the codes are missing and if they are valid.
        ''' </summary>
        ''' <remarks></remarks>
        Public Property CodesValidatorNew() As IDTOValidator

        ''' <summary>
        ''' Checks if VATCode is present when ControlVat=Y.
        ''' </summary>
        ''' <remarks></remarks>
        Public Property VatCodeMandatoryNew() As IDTOValidator

        ''' <summary>
        ''' Checks VatCode is Activated and is present in the VATCode table, if present. 
        ''' </summary>
        ''' <remarks></remarks>
        Public Property VatCodeValidatorNew() As IDTOValidator

        ''' <summary>
        ''' The basic validator.
        ''' </summary>
        ''' <remarks></remarks>
        Public Property DetailBasicValidator() As IDTOValidator

        ''' <summary>
        ''' Checks the LocalValue is not of value greater than 2 decimal places if VATMethod is 0 and ControlVat is Y.
        ''' </summary>
        ''' <remarks></remarks>
        Public Property ValueDecimalPlacesNew() As IDTOValidator

        ''' <summary>
        ''' Final Check of the Detail.
        ''' </summary>
        ''' <remarks></remarks>
        Public Property SalesInvoiceDetailLineValidator() As IDTOValidator


        ''' <summary>
        ''' The list is built again on every read, so injected validators are picked up whenever
        ''' they are set.
        ''' </summary>
        Protected Overrides ReadOnly Property Validators() As System.Collections.Generic.List(Of IDTOValidator)
            Get
                ' The validators are listed in this order. DetailBasicValidator comes after the
                ' VAT code checks and before the decimal places check. The final line check comes
                ' last. Keep that order when adding entries, so later checks see any values the
                ' earlier ones set.
                Return New List(Of IDTOValidator)(New IDTOValidator() {DetailPropertyValidatorNew, CodeMissingValidatorNew, ValueValidatorNew, ValidateNonRecoverableVATNew, ForceAccountToTransactionNew, _
                                                                       GoodsVATValidatorNew, CodesValidatorNew, VatCodeMandatoryNew, VatCodeValidatorNew, DetailBasicValidator, _
                                                                       ValueDecimalPlacesNew, SalesInvoiceDetailLineValidator})
            End Get
        End Property
    End Class

End Namespace
