' Fills purchase ledger invoice browse lists by passing each request to the DAO held in a
' property, which must be set before any call. Supplier analysis codes are gated by a
' configuration flag.
Imports Prilelia.IxleVo.Finance.Types.PL
Imports Prilelia.IxleVo.Finance.Types.PO
Imports Prilelia.IxleVo.Finance.Common
Imports Prilelia.IxleVo.Finance.Types.GL
Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.IxleVo.Common.Types
Imports Prilelia.IxleVo.Finance.Types.CE
Imports Prilelia.IxleVo.Finance.Common.Data.GL

Public Class PLInvoiceBrowseAPI
    Inherits FinanceBrowseAPI

    Implements IPLInvoiceBrowseAPI


    Public Property PLInvoiceBatchDAO() As IPLInvoiceBatchDAO
    Public Property POUserDAO() As IPOUserDAO

    Public Function GetAuthorisers() As System.Collections.Generic.List(Of POUserBaseDTO) Implements IPLInvoiceBrowseAPI.GetAuthorisers
        ' DirectCast makes no copy and succeeds only if the DAO's result really is a List(Of
        ' POUserBaseDTO).
        Return DirectCast(POUserDAO.GetAllInvoiceAuthorisers(), System.Collections.Generic.List(Of POUserBaseDTO))
    End Function

    Public Function GetBatchNumbers() As System.Collections.Generic.List(Of String) Implements IPLInvoiceBrowseAPI.GetBatchNumbers
        Return Me.PLInvoiceBatchDAO.GetBatchNumbers()
    End Function

    Public Function GetOurReferenceNumbers() As System.Collections.Generic.List(Of String) Implements IPLInvoiceBrowseAPI.GetOurReferenceNumbers
        Return Me.PLInvoiceBatchDAO.GetOurReferenceNumbers()
    End Function

    ''' <summary>
    ''' Shadows hides any base member of this name, so a call through a FinanceBrowseAPI reference
    ''' does not reach this version.
    ''' </summary>
    Public Shadows Function GetSupplierInvoices() As System.Collections.Generic.List(Of String) Implements IPLInvoiceBrowseAPI.GetSupplierInvoices
        Return Me.PLInvoiceBatchDAO.GetSupplierInvoices()
    End Function

    Public Overrides Function GetSupplierAnalysisCodes(ByVal analysisCode As analysisCodeType) As System.Collections.Generic.List(Of CECenacodeDTO)

        ' With PLABCANAL unset the flag defaults to False, and the method throws instead of
        ' returning an empty list.
        If SageConfig.GetBool("PLABCANAL", False) Then
            Return PLAnalysisCodeDAO.GetAnalysisCodes(analysisCode)
        End If

        Throw New Exception("No Browse available")

    End Function

End Class
