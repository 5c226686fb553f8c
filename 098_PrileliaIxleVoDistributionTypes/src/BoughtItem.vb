''' <summary>
''' An item bought on a purchase order line: a stock item (warehouse and product) or a service.
''' Holds what the receipt needs from it: descriptions, unit, supplier, VAT type, nominal
''' category, analysis codes and costs.
''' </summary>
Public MustInherit Class BoughtItem

    Public Property Warehouse As String
    Public Property ItemCode As String

    ''' <summary>
    ''' The product code; the same value as ItemCode.
    ''' </summary>
    Public Property Product As String
        Get
            Return ItemCode
        End Get
        Set(value As String)
            ItemCode = value
        End Set
    End Property

    Public Property Description As String
    Public Property LongDescription As String
    Public Property UnitCode As String
    Public Property Supplier As String
    Public Property VatType As String
    Public Property BuyerID As String
    Public Property NLCategory As String
    Public Property DeliveryQtyTolerance As String
    Public Property AnalysisA As String
    Public Property AnalysisB As String
    Public Property AnalysisC As String
    Public Property AnalysisD As String
    Public Property AnalysisE As String
    Public Property AnalysisF As String

    Private _itemCosts As ItemCosts

    Public ReadOnly Property ItemCosts As ItemCosts
        Get
            If _itemCosts Is Nothing Then _itemCosts = New ItemCosts
            Return _itemCosts
        End Get
    End Property

End Class
