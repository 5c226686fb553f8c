' Holds data for stock updates made on receipt. ReceiptStockAdjustDTO gathers the quantity
' adjustments, the cost figures and the last supplier for one warehouse and product. STBatchDTO
' holds the fields of one batch, lot or serial record, including its bin, dates, inspection
' details and cost components. The only logic here is the lazy creation of the cost breakdown.
Option Explicit On
Option Strict On

Imports Prilelia.IxleVo.Distribution.Types
Namespace Stock
    Public Class ReceiptStockAdjustDTO

        Public Property Warehouse As String
        Public Property Product As String
        Public Property AdjustUninspectedQty As Double
        Public Property AdjustYearToDateReceiptQty As Double
        Public Property AdjustMonthToDateReceiptQty As Double
        Public Property AdjustPhysicalQty As Double
        Public Property AdjustOnOrderQty As Double
        Private _costs As StockCostBreakdown
        ''' <summary>
        ''' Costs is created on first read, so callers can set its members without a null check.
        ''' Because there is no setter, the instance can be changed but never replaced.
        ''' </summary>
        Public ReadOnly Property Costs As StockCostBreakdown
            Get
                If _costs Is Nothing Then
                    _costs = New StockCostBreakdown
                End If
                Return _costs
            End Get
        End Property
        Public Property CurrentCost As Double
        Public Property MaterialCost As Double 'Available material cost before receiving new item(for calculating new cost)
        Public Property LastSupplier As String
    End Class

    ''' <summary>
    ''' STBatchDTO is a plain property bag. Numeric fields default to 0, Boolean to False and
    ''' strings to Nothing until they are set.
    ''' </summary>
    Public Class STBatchDTO

        Public Property BatchNumber As String
        ''' <summary>
        ''' The dates are nullable, so a missing date stays Nothing instead of defaulting to
        ''' Date.MinValue.
        ''' </summary>
        Public Property BestBeforeDate As Date?
        Public Property BinNumber As String
        Public Property Concentration As Double
        Public Property ConformityReference As String
        Public Property DateReceived As Date?
        Public Property ExpiryDate As Date?
        Public Property InspectionDate As Date?
        Public Property InspectorCode As String
        Public Property LabourCost As Double
        Public Property LotNumber As String
        Public Property OverheadCost As Double
        Public Property PassedInspection As Boolean
        Public Property Product As String
        Public Property Quantity As Double
        Public Property QuantityFree As Double
        Public Property SellByDate As Date?
        Public Property SequenceNumber As String
        Public Property SerialNumber As String
        Public Property SourceCode As String
        Public Property Spare As String
        Public Property Warehouse As String
        Public Property SubContractCost As Double
        Public Property UnitCost As Double
        Public Property UsersField1 As Double
        Public Property UsersField2 As Double
        Public Property UsersField3 As Double
        Public Property UsersTextField As String
    End Class

End Namespace
