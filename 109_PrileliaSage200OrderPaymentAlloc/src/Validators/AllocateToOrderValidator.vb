' For allocations routed to order payment, validates the payment against the Sage order in
' SalesOrderDto, which RequiredValidator loads, and records the payment on both the DTO and the
' Sage order when it fits. The checks run in turn: the method must exist, the payment alone must
' not exceed the gross total, and the payment plus the amounts already paid must not exceed it
' either. Each failure adds a message and marks the DTO invalid.
Imports Prilelia.Sage200.Server.Validation
Imports Prilelia.Sage200.Finance.Server.Types.OrderPaymentAllocation
Imports Prilelia.Sage200.Finance.Server.SOP
Imports Sage.Accounting.SOP

Namespace Validators
  Public Class AllocateToOrderValidator
    Inherits OrderPaymentBaseValidator

    Private _salesOrderSDAO As ISOPDAOBase

    Public Sub New(salesOrderSDAO As ISOPDAOBase)
      If salesOrderSDAO Is Nothing Then
        Throw New ArgumentNullException("salesOrderSDAO")
      End If

      _salesOrderSDAO = salesOrderSDAO
    End Sub

    'We are validating these checks from Sage code ValidatePaymentReceivedLessThanOrderTotal
    Protected Overrides Function InternalValidate(objectToValidate As OrderPaymentAllocationDTO) As Boolean
      ' Starts False, so an input already marked invalid returns False with no message and no
      ' changes.
      Dim valid As Boolean

      If Not objectToValidate.IsValid Then
        valid = False
      Else
        ' Any other allocation method, such as Invoice, passes here untouched.
        If objectToValidate.AllocationMethod <> EnumAllocationMethodToUse.OrderPayment Then
          Return True
        End If

        Dim paymentAllocationDto = objectToValidate
        Dim salesOrderHeaderDTO As Prilelia.Sage200.Finance.Server.Types.SalesOrder.Header.SalesOrderDTO = paymentAllocationDto.SalesOrderDto
        Dim paymentMethod = _salesOrderSDAO.FindPaymentMethod(paymentAllocationDto.PaymentMethod)
        Dim paymentMethodExists = (paymentMethod IsNot Nothing)


        If paymentMethodExists = False Then
          AddMessage("InvalidPaymentMethod", paymentAllocationDto.PaymentMethod)
          objectToValidate.IsValid = False
          valid = False
        Else
          Dim SageOrder = CType(salesOrderHeaderDTO.SageObject, Sage.Accounting.SOP.SOPOrderReturn)
          Dim orderNetValue As Double = Convert.ToDouble(SageOrder.TotalGrossValueIncSett)
          ' Both sides are rounded to two places first, so a payment of 100.004 against a 100.00
          ' total passes this check.
          If NewRound(Convert.ToDouble(paymentAllocationDto.PaymentReceived.Value), 2) > NewRound(orderNetValue, 2) Then
            AddMessage("PaymentGreaterThanOrder", New String() {paymentAllocationDto.PaymentReceived.ToString, paymentAllocationDto.DocumentNo, orderNetValue.ToString})
            objectToValidate.IsValid = False
            valid = False
          Else
            Dim totalPaymentReceived As Decimal = SageOrder.PaymentValue
            ' This comparison is done in Decimal without rounding. With 40.00 already paid on a
            ' 100.00 order, a new payment of 70.00 gives 110.00 and fails, while 60.00 passes.
            If SageOrder.TotalGrossValueIncSett < totalPaymentReceived + objectToValidate.PaymentReceived.Value Then
              AddMessage("PaymentReceivedHigherThanGrossPayment", New String() {SageOrder.TotalGrossValueIncSett.ToString(), (SageOrder.PaymentValue + objectToValidate.PaymentReceived.Value).ToString(), SageOrder.DocumentNo})
              objectToValidate.IsValid = False
              valid = False
            Else
              ' "Y" when this payment plus those already on the order equals the total, otherwise
              ' "N".
              If NewRound(Convert.ToDouble(totalPaymentReceived + paymentAllocationDto.PaymentReceived.Value), 2) = NewRound(orderNetValue, 2) Then
                ' Equality is tested after two-place rounding, so 40.00 already paid plus 60.00 on
                ' a 100.00 total gives Y, and 30.00 would give N.
                salesOrderHeaderDTO.FullPayment = "Y"
              Else
                salesOrderHeaderDTO.FullPayment = "N"
              End If

              salesOrderHeaderDTO.PaymentWithOrder = "Y"
              salesOrderHeaderDTO.PaymentMethod = paymentAllocationDto.PaymentMethod
              salesOrderHeaderDTO.Payment = paymentAllocationDto.PaymentReceived
              salesOrderHeaderDTO.RecordPaymentWithOrder = "Y"
              salesOrderHeaderDTO.PaymentReference = paymentAllocationDto.PaymentReference

              ' The full-payment exception type is registered as an allowable warning for this
              ' order before its payment fields are changed.
              Sage.Accounting.Application.AllowableWarnings.Add(SageOrder, GetType(Sage.Accounting.Exceptions.OrderHasAssociatedFullPaymentException))

              ' PaymentType follows FullPayment: 0 for Y, 1 for N. PaymentValue below becomes the
              ' running total, not just this payment.
              SageOrder.PaymentType = If(salesOrderHeaderDTO.FullPayment = "Y", 0, 1)
              SageOrder.PaymentWithOrder = True
              SageOrder.PaymentValue = totalPaymentReceived + objectToValidate.PaymentReceived.Value

              If Not String.IsNullOrWhiteSpace(salesOrderHeaderDTO.PaymentReference) Then
                SageOrder.PaymentReference = salesOrderHeaderDTO.PaymentReference
              End If

              If Not String.IsNullOrWhiteSpace(salesOrderHeaderDTO.PaymentMethod) Then
                SageOrder.PaymentMethod = paymentMethod
                SageOrder.PaymentBankAccount = paymentMethod.PaymentBankAccount
              End If

              valid = True
            End If
          End If
          ' The payment method stays undisposed only when the Sage order now references it. On
          ' failure, or when it was not assigned to the order, it is disposed here.
          If Not valid OrElse String.IsNullOrWhiteSpace(salesOrderHeaderDTO.PaymentMethod) Then
            paymentMethod.Dispose()
          End If
        End If
      End If

      Return valid

    End Function

    ''' <summary>
    ''' Rounds half away from zero, so 0.125 becomes 0.13, whereas Math.Round's default to-even mode
    ''' would give 0.12.
    ''' </summary>
    Private Function NewRound(value As Double, decimalPlaces As Integer) As Double
      Return Math.Round(value, decimalPlaces, MidpointRounding.AwayFromZero)
    End Function

    Private Function PopulatePaymentDetails(order As Prilelia.Sage200.Finance.Server.Types.SalesOrder.Header.SalesOrderDTO, copyFrom As Prilelia.Sage200.Finance.Server.Types.OrderPaymentAllocation.OrderPaymentAllocationDTO) As Boolean
      Return True
    End Function

  End Class

End Namespace
