Imports Prilelia.IxleVo.Common.Data
Imports Prilelia.IxleVo.Finance.Types.GL

Namespace Data.GL
    ''' <summary>
    ''' A DAO of structured general ledger codes (account codes, cost centres, posting codes).
    ''' </summary>
    Public Interface IGLCodeDAO(Of T As BaseFinancialCodeDTO, TDownload)
        Inherits IMasterCodeDAO(Of T, TDownload)

        Property CodeStructureProvider As CodeStructureProvider
    End Interface

    Public Interface IAccountCodeDAO
        Inherits IGLCodeDAO(Of AccountCodeDTO, AccountCodeDownloadDTO)
    End Interface

    Public Interface ICostCentreDAO
        Inherits IGLCodeDAO(Of CostCentreDTO, CostCentreDownloadDTO)
    End Interface

    ''' <summary>
    ''' The analysis codes (A to C) of direct general ledger transactions.
    ''' </summary>
    Public Interface INLAnalysisCodeDAO
        Inherits IAnalysisCodeDAO
    End Interface
End Namespace
