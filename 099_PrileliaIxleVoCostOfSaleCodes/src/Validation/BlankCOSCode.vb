' Rejects a record whose Key is Nothing, empty or whitespace, reporting
' CostOfSalesCodeAPI.CostOfSalesCodeMissing; it is first in COSMasterValidationGroup's Validators
' list.
Imports Prilelia.IxleVo.Common.Validation
Imports Prilelia.IxleVo.Distribution.Types.CostOfSales

Namespace Validation
Public Class BlankCOSCode
    Inherits MasterDTOValidatorBase(Of CostOfSaleCodesDTO)

    Protected Overrides Function InternalValidate(cosDTO As CostOfSaleCodesDTO) As Boolean
        If String.IsNullOrWhiteSpace(cosDTO.Key) Then
            AddMessage("CostOfSalesCodeAPI.CostOfSalesCodeMissing")
            Return False
        End If
        Return True
    End Function
End Class
End Namespace
