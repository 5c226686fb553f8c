Imports System.ServiceModel
Imports Prilelia.IxleVo.Common.Types

Namespace CostOfSales
  ''' <summary>
  ''' ServiceKnownType lets CostOfSaleCodesBaseDTO travel through this contract; every operation
  ''' comes from IMasterRecordAPI.
  ''' </summary>
  <ServiceContract([Namespace]:="http://www.contracts.example/IxleVo")>
  <ServiceKnownType(GetType(CostOfSaleCodesBaseDTO))>
  Public Interface ICostOfSaleCodesAPI
    Inherits IMasterRecordAPI(Of CostOfSaleCodesDTO)
  End Interface
End Namespace
