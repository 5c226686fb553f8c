' Wraps the autowired BatchTotals validator as the only member of a DTOValidatorGroup and builds a
' new list on each read of Validators; an unset BatchTotals leaves Nothing in that list.
Imports Spring.Context
Imports Prilelia.API.Common.Validation

Namespace Validation.Item
    Public Class PLInvoicePostItemsValidatorsGroup
        Inherits DTOValidatorGroup

        <Spring.Objects.Factory.Attributes.Autowired>
        Public Property BatchTotals As IDTOValidator

        Protected Overrides ReadOnly Property Validators As System.Collections.Generic.List(Of IDTOValidator)
            Get
                Return New IDTOValidator() _
                    {BatchTotals}.ToList
            End Get
        End Property

    End Class

End Namespace
