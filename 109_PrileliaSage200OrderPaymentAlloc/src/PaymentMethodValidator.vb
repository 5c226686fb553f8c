' Checks that the payment method on an allocation that is still valid exists, and copies that
' method's bank account reference into PaymentMethodDefaultBankCode. An unknown method adds an
' InvalidPaymentMethod message and fails without changing IsValid. An input already marked invalid
' returns False with no message.
Imports Prilelia.Sage200.Finance.Server.Types.OrderPaymentAllocation
Imports Prilelia.Sage200.OrderPaymentAllocation.Server.Validators
Imports Prilelia.Sage200.Finance.Server.SOP

Public Class PaymentMethodValidator
  Inherits OrderPaymentBaseValidator

  Private _sopdaoBase As ISOPDAOBase

  Public Sub New(salesOrderSDAO As ISOPDAOBase)

    If salesOrderSDAO Is Nothing Then
      Throw New ArgumentNullException("salesOrderSDAO")
    End If

    _sopdaoBase = salesOrderSDAO
  End Sub

  Protected Overrides Function InternalValidate(objectToValidate As OrderPaymentAllocationDTO) As Boolean
    If Not objectToValidate.IsValid Then
      Return False
    End If

    Dim paymentMethod = _sopdaoBase.FindPaymentMethod(objectToValidate.PaymentMethod)
    If paymentMethod Is Nothing Then
      AddMessage("InvalidPaymentMethod", objectToValidate.PaymentMethod)
      Return False
    End If

    objectToValidate.PaymentMethodDefaultBankCode = paymentMethod.PaymentBankAccount.Reference
    ' The looked-up method is disposed once its bank reference has been read, because nothing here
    ' keeps it.
    paymentMethod.Dispose()
    Return True
  End Function

End Class
