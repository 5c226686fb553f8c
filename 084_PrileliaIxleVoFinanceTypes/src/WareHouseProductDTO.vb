''' <summary>
''' Plain holder pairing a warehouse and product with a description.
''' </summary>
Public Class WareHouseProductDTO
    Public Property Warehouse As String
    Public Property Product As String
    Public Property Description As String
End Class
