Imports Prilelia.IxleVo.Distribution.Types

Namespace Stock
    ''' <summary>
    ''' Stock item details for a receipt line. DetailBin and PassedValidator cast the receipt's
    ''' BoughtItem to this type, so at that point the item must be an STStockPODTO. BinNumber
    ''' supplies the default bin for a blank receipt bin. BatchTraceability drives both validators:
    ''' "N" skips bin checks, and "F" leaves Passed to the STINSPECT setting.
    ''' </summary>
    Public Class STStockPODTO
        Inherits BoughtItem

#Region "Properties"

        ''' <summary>
        ''' Bin no.
        ''' </summary>
        Public Property BinNumber As String

        ''' <summary>
        ''' Drawing no.
        ''' </summary>
        Public Property DrawingNumber As String

        ''' <summary>
        ''' Alpha search code.
        ''' </summary>
        Public Property Alpha As String

        ''' <summary>
        ''' Units of purchase.
        ''' </summary>
        Public Property PurchaseUnit As String

        ''' <summary>
        ''' Serial nos available.
        ''' </summary>
        Public Property SerialNumbers As String

        ''' <summary>
        ''' No. of decimal places allowed in any quantity entries.
        ''' </summary>
        Public Property QtyDecimalPlaces As Integer

        ''' <summary>
        ''' Pricing in the form of a Discount percent from Sales Price.
        ''' </summary>
        Public Property PricingDiscount As String

        ''' <summary>
        ''' Item weight.
        ''' </summary>
        Public Property Weight As Double

        ''' <summary>
        ''' Batch traceability required?
        ''' </summary>
        Public Property BatchTraceability As String

        ''' <summary>
        ''' Purchase key parts.
        ''' </summary>
        Public Property PurchaseKey As String

        ''' <summary>
        ''' Last supplier.
        ''' </summary>
        Public Property LastSupplier As String

        ''' <summary>
        ''' Physical qty.
        ''' </summary>
        Public Property PhysicalQty As Double

        ''' <summary>
        ''' On order qty.
        ''' </summary>
        Public Property OnOrderQty As Double

#End Region

    End Class

End Namespace
