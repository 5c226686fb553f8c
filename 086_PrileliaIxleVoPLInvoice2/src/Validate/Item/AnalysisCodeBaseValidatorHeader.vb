' Checks one analysis code on a purchase invoice against the analysis code store. Subclasses
' supply the code type, the message id and how the code is read from the invoice's analysis codes.
' The check runs only when the PLABCANAL policy is on.
Imports Prilelia.IxleVo.Common
Imports Prilelia.IxleVo.Finance.Common.Data.GL
Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.IxleVo.Finance.Types.GL
Imports Prilelia.IxleVo.Finance.Types.PL
Imports Prilelia.IxleVo.Common.Types.Interfaces
Imports Prilelia.IxleVo.Finance.Types.Financial

Namespace Validate.Item
    Public MustInherit Class AnalysisCodeBaseValidatorHeader
        Inherits SEDTOValidatorNew(Of PLInvoiceDTO)

        Public Property PLAnalysisCodeDAO As IPLAnalysisCodeDAO

        Protected MustOverride ReadOnly Property CodeType As analysisCodeType
        Protected MustOverride ReadOnly Property MessageId As String

        Protected MustOverride Function GetCode(ByVal plInvoiceDto As AnalysisCodesDTO)

        Protected Overrides Function InternalValidate(ByVal plInvoiceDto As PLInvoiceDTO) As Boolean

            'Can't run this validation in gateway applications due to the remote dependancies.
            If Not CType(SageConfig, IPolicy).GetBool("PLABCANAL", False) Then
                ' With the policy off, or unset since the default is False, every invoice passes
                ' this check.
                Return True
            End If
            'Get the required analysis code
            Dim code As String = GetCode(plInvoiceDto.AnalysisCodes)

            ' The lookup is keyed by both the subclass's code type and the code taken from the
            ' invoice.
            If Not PLAnalysisCodeDAO.Validate(CodeType, code) Then
                ' The failing code is passed as the message argument, so the error names the
                ' rejected value.
                AddMessage(MessageId, code)
                Return False
            End If

            Return True


        End Function

    End Class
End Namespace
