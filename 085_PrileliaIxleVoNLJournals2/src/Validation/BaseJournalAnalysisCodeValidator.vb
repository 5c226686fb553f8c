' Abstract validator base for one business DTO type. It holds settable NLTranCo and analysis code
' DAOs, and makes each subclass supply an analysis code type and how to read its code from an
' AnalysisCodesDTO.
Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.IxleVo.Finance.Types.Financial
Imports Prilelia.IxleVo.Finance.Types.GL
Imports Prilelia.IxleVo.NLJournals2.DAO
Imports Prilelia.IxleVo.Finance.Common.Data.GL
Imports Prilelia.API.Common.Validation
Imports Prilelia.DTO.Base

Namespace Validation

    Public MustInherit Class BaseJournalAnalysisCodeValidator(Of T As BusinessDTO)
        Inherits DTOValidatorBase(Of T)

        Property NLTranCoDAO As INLTranCoDAO

        Property NLAnalysisCodeDAO As INLAnalysisCodeDAO

        Protected MustOverride ReadOnly Property CodeType As analysisCodeType

        Protected MustOverride Function GetAnalysisCode(codes As AnalysisCodesDTO) As String

    End Class

End Namespace
