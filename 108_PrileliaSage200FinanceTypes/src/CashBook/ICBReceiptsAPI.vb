Imports System.ServiceModel

Namespace CashBook

    ''' <summary>
    ''' The cash book receipts and payments modules: the cash book calls, one contract for both.
    ''' </summary>
    <ServiceContract([Namespace]:="http://www.vendor.example/IxleVo")>
    Public Interface ICBReceiptsAPI
        Inherits ICashBookAPI
    End Interface

End Namespace
