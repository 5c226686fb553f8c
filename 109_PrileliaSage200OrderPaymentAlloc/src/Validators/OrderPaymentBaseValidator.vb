' Abstract base fixing DTOValidatorBase to OrderPaymentAllocationDTO; three validators here derive
' from it.
Imports Prilelia.Sage200.Server.Validation
Imports Prilelia.Sage200.Finance.Server.Types.OrderPaymentAllocation

Namespace Validators
  Public MustInherit Class OrderPaymentBaseValidator
    Inherits DTOValidatorBase(Of OrderPaymentAllocationDTO)
  End Class

End Namespace
