Imports System.ServiceModel
Imports Prilelia.IxleVo.Common.Types

Namespace Account
''' <summary>
''' Master record contract shared by the customer and supplier APIs.
''' </summary>
<ServiceContract([Namespace]:="http://www.prilelia.example/IxleVo")>
Public Interface IAccountAPI(Of TDTO)
    Inherits IMasterRecordAPI(Of TDTO)
End Interface
End Namespace
