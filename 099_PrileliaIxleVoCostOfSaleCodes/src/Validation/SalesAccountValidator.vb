' Checks the SalesAccount field through AccountValidator; failure message IDs start with
' "SalesAccountValidator." and carry the account code as first parameter.
Imports Prilelia.IxleVo.Distribution.Types.CostOfSales

Namespace Validation
Public Class SalesAccountValidator
    Inherits AccountValidator

    Public Overrides ReadOnly Property MessageIDPrefix As String
        Get
            Return "SalesAccountValidator."
        End Get
    End Property

    Default Public Overrides ReadOnly Property GetCode(costOfSaleCodesDTO As CostOfSaleCodesDTO) As String
        Get
            Return costOfSaleCodesDTO.SalesAccount
        End Get
    End Property

    ''' <summary>
    ''' Must name the same field as GetCode so the message shows the code checked.
    ''' </summary>
    Protected Overrides Sub SetMessageParameters(masterTableDTO As CostOfSaleCodesDTO)
        MessageParameters = {masterTableDTO.SalesAccount}.ToList()
    End Sub
End Class
End Namespace
