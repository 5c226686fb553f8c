' Distinguishes cash-book receipt batches from payment batches.
Namespace CB.DTO
<Serializable()>
Public Enum enmCashBatchType
    ''' <summary>
    ''' Has the implicit value 0, so it is the enum's default; eCashPayment is 1.
    ''' </summary>
    eCashReceipt
    eCashPayment
End Enum
End Namespace
