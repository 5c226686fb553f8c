''' <summary>
''' Plugs AnalysisC into ProductGroupValidatorBase's product-group lookup and tags messages and the
''' validated property name with postfix "C".
''' </summary>
Public Class ProductGroupValidatorC
    Inherits ProductGroupValidatorBase

    Private _Postfix As String = "C"

    Protected Overrides Function GetCode(stockDTO As Distribution.Types.ST.StockDTO) As String
        Return stockDTO.AnalysisC
    End Function

    Protected Overrides ReadOnly Property Postfix() As String
        Get
            Return _Postfix
        End Get
    End Property
End Class
