' Holds the single batch-level check, BatchTotals, which CashBookValidatorsList runs after a
' batch's items.
Imports Prilelia.API.Common.Validation
Namespace Validation.Group

    Public Class CBPostItemsValidator
        Inherits DTOValidatorGroup

        Public Property BatchTotals As IDTOValidator
      
        Protected Overrides ReadOnly Property Validators As List(Of IDTOValidator)
            Get
                Return New IDTOValidator() {
                    BatchTotals
                }.ToList
            End Get
        End Property

    End Class

End Namespace
