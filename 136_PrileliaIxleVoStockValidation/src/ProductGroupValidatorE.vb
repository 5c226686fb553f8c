''' <summary>
''' Reads its code from Stockxpg.AnalysisE rather than the DTO itself. It therefore overrides
''' PropertiesValidated to report the nested path "Stockxpg.AnalysisE" while reusing the base
''' product-group lookup with postfix "E".
''' </summary>
Public Class ProductGroupValidatorE
    Inherits ProductGroupValidatorBase

    Private _Postfix As String = "E"

    Protected Overrides Function GetCode(stockDTO As Distribution.Types.ST.StockDTO) As String
        Return stockDTO.Stockxpg.AnalysisE
    End Function

    Protected Overrides ReadOnly Property Postfix() As String
        Get
            Return _Postfix
        End Get
    End Property

    Protected Overrides ReadOnly Property PropertiesValidated() As List(Of String)
        Get
            Return New List(Of String) From {"Stockxpg.Analysis" & Postfix}
        End Get
    End Property
End Class
