' Groups the customer-level validators for a sales invoice: customer validity, default values and
' settlement discount dates, handed to DTOValidatorGroup in that order.
Imports Prilelia.API.Common
Imports Prilelia.API.Common.Validation
Imports System.Collections.Generic
Imports System.Linq

Namespace Validation

    Public Class AccountDefaultGroup
        Inherits DTOValidatorGroup

        Property ValidCustomer As IDTOValidator
        Property SetDefaultValues As IDTOValidator
        Property SettlementDiscountDatesValidatorNew As IDTOValidator

        Protected Overrides ReadOnly Property Validators As System.Collections.Generic.List(Of IDTOValidator)
            Get
                ' A property left unset puts Nothing into the list at its position.
                Return New IDTOValidator() {ValidCustomer, SetDefaultValues, SettlementDiscountDatesValidatorNew}.ToList()
            End Get
        End Property

    End Class

End Namespace
