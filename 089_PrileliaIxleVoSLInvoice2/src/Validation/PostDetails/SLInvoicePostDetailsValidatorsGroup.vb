Imports System.Collections.Generic
Imports Prilelia.API.Common.Validation

Namespace Validation.PostDetails

    ''' <summary>
    ''' Groups the checks that run once all detail lines have been processed.
    ''' </summary>
    Public Class SLInvoicePostDetailsValidatorsGroup
        Inherits DTOValidatorGroup


        ''' <summary>
        ''' SLINV064 VAT Calculations.
        ''' </summary>
        ''' <remarks></remarks>
        Public Property CalculateTotalsAndVATNew() As IDTOValidator

        ''' <summary>
        ''' SLINV063 - Invoice Total Validations.
        ''' </summary>
        ''' <remarks></remarks>
        Public Property TotalLinesValidatorNew() As IDTOValidator

        ''' <summary>
        ''' SLINV063 - fired in a soft warning scenario of not having the invoice totals.
        ''' </summary>
        ''' <remarks></remarks>
        Public Property UserTotalsNew() As IDTOValidator

        ''' <summary>
        ''' SLINV065 - Check settlement discount given based on discount value.
        ''' </summary>
        ''' <remarks></remarks>
        Public Property SettlementDiscountValueCalculateNew() As IDTOValidator

        Protected Overrides ReadOnly Property Validators() As List(Of IDTOValidator)
            Get
                ' VAT and totals are calculated first, then the totals are checked, then the
                ' settlement discount. The soft warning about user totals comes last.
                Return New List(Of IDTOValidator)(New IDTOValidator() {CalculateTotalsAndVATNew, TotalLinesValidatorNew, SettlementDiscountValueCalculateNew, UserTotalsNew})
            End Get
        End Property
    End Class

End Namespace
