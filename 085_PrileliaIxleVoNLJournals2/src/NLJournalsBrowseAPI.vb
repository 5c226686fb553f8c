' Serves browse lists of nominal ledger analysis codes for either journal header or journal detail
' entry. Each call reads the code type's settings through NLTranCoDAO and returns codes from
' NLAnalysisCodeDAO only when that level is validated, so both DAO properties must be set before
' either method is used.
Imports Prilelia.IxleVo.NLJournals2.DTO.v1000
Imports Prilelia.IxleVo.NLJournals2.DAO
Imports Prilelia.IxleVo.NLJournals2.Mappers

Imports System.Collections.Generic
Imports Prilelia.IxleVo.Finance.Common.Data.GL
Imports Prilelia.IxleVo.Finance.Common
Imports Prilelia.IxleVo.Finance.Types.avSys
Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.IxleVo.Finance.Types.CE
Imports Prilelia.IxleVo.Finance.Types.GL

Public Class NLJournalsBrowseAPI
    Inherits Finance.Common.FinanceBrowseAPI

    Implements INLJournalsBrowseAPI


    Public Property NLAnalysisCodeDAO As INLAnalysisCodeDAO

    Public Property NLTranCoDAO As INLTranCoDAO

    ''' <summary>
    ''' Returns the same list the header method would; only the ValidateDetail flag gates it, and
    ''' when that flag is off the call throws instead of returning an empty list.
    ''' </summary>
    Public Function GetNLDetailAnalysisCodes(analysisCode As analysisCodeType) As List(Of CECenacodeDTO) Implements INLJournalsBrowseAPI.GetNLDetailAnalysisCodes
        If NLTranCoDAO.GetSettings(analysisCode).ValidateDetail Then
            Return NLAnalysisCodeDAO.GetAnalysisCodes(analysisCode)
        End If
        Throw New Exception("No Browse specified in system key NLANALCOx")
    End Function

    Public Function GetNLHeaderAnalysisCodes(analysisCode As analysisCodeType) As List(Of CECenacodeDTO) Implements INLJournalsBrowseAPI.GetNLHeaderAnalysisCodes
        If NLTranCoDAO.GetSettings(analysisCode).ValidateHeader Then
            Return NLAnalysisCodeDAO.GetAnalysisCodes(analysisCode)
        End If
        ' The header case throws the same generic message as the detail case, so callers cannot
        ' tell the two failures apart by message.
        Throw New Exception("No Browse specified in system key NLANALCOx")

    End Function

End Class
