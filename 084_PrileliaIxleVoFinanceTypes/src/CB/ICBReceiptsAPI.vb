Imports System.ServiceModel

Namespace CB
''' <summary>
''' Cash book receipts and payments: saved, validated and downloaded as finance batches.
''' </summary>
<ServiceContract([Namespace]:="http://www.prilelia.example/IxleVo")>
Public Interface ICBReceiptsAPI
    Inherits IFinanceAPI
End Interface
End Namespace
