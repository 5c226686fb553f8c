' Checks the StockAccount field through AccountValidator; failure message IDs start with
' "StockAccountValidator." and carry the account code as first parameter.
Imports Prilelia.IxleVo.Distribution.Types.CostOfSales

Namespace Validation
Public Class StockAccountValidator
    Inherits AccountValidator

    Public Overrides ReadOnly Property MessageIDPrefix As String
        Get
            Return "StockAccountValidator."
        End Get
    End Property

    Default Public Overrides ReadOnly Property GetCode(costOfSaleCodesDTO As CostOfSaleCodesDTO) As String
        Get
            Return costOfSaleCodesDTO.StockAccount
        End Get
    End Property

    ''' <summary>
    ''' Kept in step with GetCode so the message reports the stock account tested.
    ''' </summary>
    Protected Overrides Sub SetMessageParameters(masterTableDTO As CostOfSaleCodesDTO)
        MessageParameters = {masterTableDTO.StockAccount}.ToList()
    End Sub
End Class
End Namespace
