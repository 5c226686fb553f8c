Imports Prilelia.DTO.Base
Imports Prilelia.Sage200.Finance.Server.Types
Imports Prilelia.Sage200.Finance.Server.Types.SalesLedger
Imports Prilelia.Sage200.Finance.Server.Types.SalesCredit
