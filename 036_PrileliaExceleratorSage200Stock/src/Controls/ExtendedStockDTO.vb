' Wraps a stock browse record as one row of the deletion grid. Code, Name and Description are read
' from the wrapped record on every get, and the record is left unchanged by their setters.
' IsSelected is a per-row flag that the deletion control counts and filters on.
Imports Prilelia.Sage200.Finance.Server.Types.Stock

Namespace Prilelia.Excelerator.Sage200.Stock.Controls
Public Class ExtendedStockDTO

  Private _stockDTO As StockBrowseDTO
  Private _isSelected As Boolean

  Public Property Code As String
    Get
      Return _stockDTO.Code
    End Get
    Set(value As String)

    End Set
  End Property

  Public Property Name As String
    Get
      Return _stockDTO.Name
    End Get
    Set(value As String)

    End Set
  End Property

  Public Property Description As String
    Get
      ' Description reads the record's StockItemDescription, so a grid column bound to
      ' "Description" shows that field.
      Return _stockDTO.StockItemDescription
    End Get
    Set(value As String)

    End Set
  End Property

  Public Property IsSelected As Boolean
    Get
      Return _isSelected
    End Get
    Set
      _isSelected = Value
    End Set
  End Property

  Sub New(ByVal stockDTO As StockBrowseDTO)
    Me._stockDTO = stockDTO
  End Sub


End Class
End Namespace
