' Record-exists validator for cost of sale codes: a blank Key fails early with the same
' missing-code message BlankCOSCode uses, otherwise the base MasterRecordExistsValidator check
' runs.
Imports Prilelia.IxleVo.Common.Validation.Master
Imports Prilelia.IxleVo.Distribution.Types.CostOfSales

Namespace Validation
Public Class CostOfSalesCodeValidator
    Inherits MasterRecordExistsValidator(Of CostOfSaleCodesDTO)

    Protected Overrides Sub SetMessageParameters(masterTableDTO As CostOfSaleCodesDTO)
        ' Message parameters are the sales and stock GL categories, in that order.
        MessageParameters = {masterTableDTO.SalesGLCategory, masterTableDTO.StockGLCategory}.ToList()
    End Sub

    Protected Overrides Function InternalValidate(masterTableDTO As CostOfSaleCodesDTO) As Boolean
        If String.IsNullOrWhiteSpace(masterTableDTO.Key) Then
            AddMessage("CostOfSalesCodeAPI.CostOfSalesCodeMissing")
            Return False
        End If
        Return MyBase.InternalValidate(masterTableDTO)
    End Function

    ''' <summary>
    ''' Message ID handed to the base class for an existing code.
    ''' </summary>
    Protected Overrides ReadOnly Property RecordExistsID As String
        Get
            Return "CostOfSalesCodeAPI.CostOfSalesCodeAlreadyExist"
        End Get
    End Property

End Class
End Namespace
