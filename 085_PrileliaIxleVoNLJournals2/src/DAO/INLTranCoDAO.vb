' Declares a data access contract, also an ICacheDataAccessed, that returns analysis validation
' settings for one analysis code type.
Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.IxleVo.NLJournals2.DTO
Imports Prilelia.API.Types.Interfaces

Namespace DAO
Public Interface INLTranCoDAO
    Inherits ICacheDataAccessed

    Function GetSettings(analysisType As analysisCodeType) As NLAnalysisValidationSettingsDTO
End Interface
End Namespace
