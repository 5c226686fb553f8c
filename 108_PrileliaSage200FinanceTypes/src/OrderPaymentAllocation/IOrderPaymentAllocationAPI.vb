Imports System.ServiceModel

Namespace OrderPaymentAllocation

    ''' <summary>
    ''' Allocation of customer payments to sales orders: saved and validated as a Sage 200 module.
    ''' </summary>
    <ServiceContract([Namespace]:="http://www.vendor.example/IxleVo")>
    Public Interface IOrderPaymentAllocationAPI
        Inherits Prilelia.Sage200.Types.Interfaces.IS200BusinessAPI
    End Interface

End Namespace
