' Template for analysis-code checks on detail lines. When PLABCANAL is on, the subclass supplies
' the code through GetCode, and the injected PLAnalysisCodeDAO checks it against the subclass's
' CodeType. A failure adds the subclass's MessageId with the code as a literal parameter. When
' PLABCANAL is off, every line passes without a lookup.
Imports Prilelia.IxleVo.Finance.Common.Data.GL
Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.IxleVo.Common
Imports Prilelia.API.Common
Imports Prilelia.API.Framework
Imports Prilelia.IxleVo.Finance.Types.PL
Imports Prilelia.IxleVo.Finance.Types.Financial
Namespace Validation.Detail
Public MustInherit Class AnalysisCodeBaseValidatorDetail
    Inherits SEDTOValidatorNew(Of Prilelia.IxleVo.Finance.Types.PL.PLInvoiceDetailDTO)


    Protected MustOverride ReadOnly Property CodeType As analysisCodeType
    Protected MustOverride ReadOnly Property MessageId As String
    Protected MustOverride Function GetCode(plInvoiceDetail As AnalysisCodesDTO) As Object

    Public Property PLAnalysisCodeDAO As IPLAnalysisCodeDAO

    Protected Overrides Function InternalValidate(plInvoiceDetail As Prilelia.IxleVo.Finance.Types.PL.PLInvoiceDetailDTO) As Boolean
        If Not SageConfig.GetBool("PLABCANAL", False) Then Return True
        ' GetCode returns Object, which is converted implicitly to String here before the lookup.
        Dim analysisCode As String = GetCode(plInvoiceDetail.AnalysisCodes)
        If Not PLAnalysisCodeDAO.Validate(CodeType, analysisCode) Then
            AddMessage(MessageId, APIUtils.Literal(analysisCode))
            Return False
        End If

        Return True
    End Function

End Class
End Namespace
