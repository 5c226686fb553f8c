Namespace SL.DTO

    ''' <summary>
    ''' This enumuration is used to set bank lines while processing of cash batches.
    ''' </summary>
    ''' <remarks></remarks>
    <Serializable()>
    Public Enum enmCashBatchType

        ''' <summary>
        ''' This enum represents that the current sales cash batch is of type Receipt
        ''' </summary>
        ''' <remarks></remarks>
        eCashReceipt = 0

        ''' <summary>
        ''' This enum represents that the current sales cash batch is of type Payment
        ''' </summary>
        ''' <remarks></remarks>
        eCashPayment
    End Enum

End Namespace
