''' <summary>
''' Plugs AnalysisA into ProductGroupValidatorBase's product-group lookup and tags messages and the
''' validated property name with postfix "A".
''' </summary>
Public Class ProductGroupValidatorA
    Inherits ProductGroupValidatorBase

    Private _Postfix As String = "A"

    Protected Overrides Function GetCode(stockDTO As Distribution.Types.ST.StockDTO) As String
        Return stockDTO.AnalysisA
    End Function

    Protected Overrides ReadOnly Property Postfix() As String
        Get
            Return _Postfix
        End Get
    End Property
End Class
