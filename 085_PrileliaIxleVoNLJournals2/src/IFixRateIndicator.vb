' Declares three fixed-rate indicator properties: BaseReptFixRateInd and TransBaseFixRateInd as
' Booleans, and FixRateInd as a string.
Imports Prilelia.IxleVo.Common
Imports Prilelia.IxleVo.Common.Types
Imports Prilelia.IxleVo.Common.Validation
Imports Prilelia.IxleVo.Finance.Common
Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.IxleVo.Finance.Types.GL

Public Interface IFixRateIndicator
    Property BaseReptFixRateInd() As Boolean
    Property TransBaseFixRateInd() As Boolean
    Property FixRateInd() As String
End Interface
