' WCF master-record contract for StockDTO that adds one lookup returning CECenacodeDTO statistics
' indicators; StockBaseDTO is registered as a known type.
Imports System.ServiceModel
Imports Prilelia.IxleVo.Common.Types
Imports Prilelia.IxleVo.Distribution.Types.ST
Imports Prilelia.IxleVo.Finance.Types.CE

<ServiceContract([Namespace]:="http://www.contracts.example/IxleVo")>
<ServiceKnownType(GetType(StockBaseDTO))>
Public Interface IStockAPI
  Inherits IMasterRecordAPI(Of StockDTO)

  Function GetStatisticsIndicators() As List(Of CECenacodeDTO)

End Interface
