''' <summary>
''' Plugs AnalysisB into ProductGroupValidatorBase's product-group lookup and tags messages and the
''' validated property name with postfix "B".
''' </summary>
Public Class ProductGroupValidatorB
    Inherits ProductGroupValidatorBase

    Private _Postfix As String = "B"

    Protected Overrides Function GetCode(stockDTO As Distribution.Types.ST.StockDTO) As String
        Return stockDTO.AnalysisB
    End Function

    Protected Overrides ReadOnly Property Postfix() As String
        Get
            Return _Postfix
        End Get
    End Property
End Class
