' Checks the CostOfSalesAccount field through AccountValidator; failure message IDs start with
' "COSAccountValidator." and carry the account code as their first parameter.
Imports Prilelia.IxleVo.Distribution.Types.CostOfSales

Namespace Validation
Public Class COSAccountValidator
    Inherits AccountValidator

    Public Overrides ReadOnly Property MessageIDPrefix As String
        Get
            Return "COSAccountValidator."
        End Get
    End Property

    Default Public Overrides ReadOnly Property GetCode(costOfSaleCodesDTO As CostOfSaleCodesDTO) As String
        Get
            Return costOfSaleCodesDTO.CostOfSalesAccount
        End Get
    End Property

    ''' <summary>
    ''' Feeds AccountValidator's field list, ahead of any names the GL check adds.
    ''' </summary>
    Protected Overrides Sub SetMessageParameters(masterTableDTO As CostOfSaleCodesDTO)
        MessageParameters = {masterTableDTO.CostOfSalesAccount}.ToList()
    End Sub
End Class
End Namespace
