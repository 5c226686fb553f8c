' Browse service contract that returns the analysis code lists for nominal ledger journals, one at
' header level and one at detail level, each chosen by an analysisCodeType value. It registers the
' same known types as the journals contract.
Imports Prilelia.IxleVo.Finance.Types.SL
Imports System.ServiceModel
Imports Prilelia.IxleVo.Finance.Types.SL.DTO
Imports Prilelia.DTO.Base
Imports Prilelia.IxleVo.Finance.Types.CE
Imports Prilelia.DTO.Base.Attributes


Namespace GL
    <ServiceContract(Namespace:="http://www.vendor.example/IxleVo")>
    <ServiceKnownType(GetType(NLJournalBaseDTO))>
    <ServiceKnownType(GetType(WarningMessageDTO))>
    Public Interface INLJournalsBrowseAPI
        Inherits IFinanceBrowseAPI

        <OperationContract> <CompanyPermissionRequired()>
        Function GetNLHeaderAnalysisCodes(analysisCode As analysisCodeType) As List(Of CECenacodeDTO)

        <OperationContract> <CompanyPermissionRequired()>
        Function GetNLDetailAnalysisCodes(analysisCode As analysisCodeType) As List(Of CECenacodeDTO)
    End Interface

End Namespace
