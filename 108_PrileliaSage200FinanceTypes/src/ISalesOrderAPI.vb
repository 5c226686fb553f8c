Imports Prilelia.DTO.Base
Imports Prilelia.DTO.Base.Interfaces
Imports Prilelia.Sage200.Finance.Server.Types
Imports Prilelia.Sage200.Types.Browse
Imports Prilelia.Sage200.Finance.Server.Types.SalesOrder.Header
Imports Prilelia.DTO.Base.Attributes

Imports Prilelia.Sage200.Finance.Server.Types.SalesLedger
