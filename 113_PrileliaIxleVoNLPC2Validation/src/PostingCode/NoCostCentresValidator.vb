' A warning-level check that fails with the SplitPostCode.NO_COST_CENTRE message whenever the
' NLCCSTR setting is blank; the posting code itself is never inspected.
Imports Prilelia.IxleVo.Common.Validation
Imports Prilelia.IxleVo.Common.Validation.Interfaces

Namespace PostingCode
Public Class NoCostCentresValidator
    Inherits MasterDTOWarningValidatorBase(Of Finance.Types.GL.PostingCodeDTO)

    Protected Overrides Function InternalValidate(postingCodeDTO As Finance.Types.GL.PostingCodeDTO) As Boolean
        If String.IsNullOrWhiteSpace(Me.SageConfig.GetString("NLCCSTR")) Then
            Me.AddMessage("SplitPostCode.NO_COST_CENTRE")
            Return False
        Else
            Return True
        End If
    End Function
End Class
End Namespace
