Imports Prilelia.DTO.Base
Imports Prilelia.Sage200.Finance.Server.Types
Imports Prilelia.DTO.Base.Interfaces
Imports Prilelia.Sage200.Finance.Server.Types.SalesOrder
Imports Prilelia.Sage200.Finance.Server.Types.SalesOrder.Header
Imports System.ServiceModel
Imports Prilelia.Sage200.Finance.Server.Types.OrderProcessing
