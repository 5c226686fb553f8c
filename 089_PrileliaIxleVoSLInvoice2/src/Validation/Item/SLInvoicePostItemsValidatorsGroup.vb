' Exposes one settable validator, BatchTotals, as the list its group base class runs.
Imports System.Collections.Generic
Imports Prilelia.API.Common.Validation

Namespace Validation.Item

    Public Class SLInvoicePostItemsValidatorsGroup
        Inherits DTOValidatorGroup

        ''' <summary>
        ''' SLINV5070 - Batch Totals and Control Accounts Updated.
        ''' </summary>
        ''' <remarks></remarks>
        Public Property BatchTotals() As IDTOValidator

        Protected Overrides ReadOnly Property Validators() As System.Collections.Generic.List(Of IDTOValidator)
            Get
                ' Built again on each read, so the list holds the current BatchTotals, even when
                ' it is still Nothing.
                Return New List(Of IDTOValidator)(New IDTOValidator() {BatchTotals})
            End Get
        End Property
    End Class

End Namespace
