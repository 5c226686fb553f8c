' Holds one purchase-order line as a data-contract object: its product and description text,
' analysis codes, tolerances, prices and quantities, plus a reference to the parent POOrderDTO,
' from which OrderNumber is read. In this class, only members marked DataMember (many properties
' and four private Quantity fields) take part in DataContract serialization; the other properties
' exist in memory only. The Quantity, CostsDTO, UnitConvDTO and distribution-list properties
' create their object on first read, so those getters never return Nothing, and because their
' setters discard the argument, callers change the returned object in place. Some setters enforce
' limits, such as length caps on codes and descriptions and a 1 to 9999 range on the line number,
' and raise errors instead of truncating. The Price setter also pushes its value into ActualPrice.
' CopyFrom duplicates another line through these same setters, so the source must already meet
' their limits.
Imports Prilelia.IxleVo.Inventory.Types
Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.DTO.Base
Imports Prilelia.DTO.Base.Attributes
Imports System.Runtime.Serialization
Imports System.Xml.Serialization

Namespace PurchaseOrders

  <DataContract(), DTOType("Purchase Order detail")> Public Class PODetailDTO

    Inherits Prilelia.DTO.Base.BusinessDTO
    ''' <summary>
    ''' Private and read only by IsStockService; it is a different field from _OrderLineType, which
    ''' is the field the OrderLineType property reads and writes.
    ''' </summary>
    Private m_eOrderLineType As eOrderLineType

    ''' <summary>
    ''' The primary names number 0, 1 and 2 from ePOProduct, and every alias shares one of those
    ''' values: Product and Stock equal ePOProduct, Service equals ePOService, and Part and
    ''' OrderLineTypeItem equal ePOComment, so comparisons treat them as the same case.
    ''' </summary>
    Public Enum eOrderLineType
      ePOProduct = 0
      ePOService
      ePOComment
      ' The same line types under the names the order and receipt code uses.
      Product = ePOProduct
      Stock = ePOProduct
      Service = ePOService
      Part = ePOComment
      OrderLineTypeItem = ePOComment
    End Enum

    ''' <summary>
    ''' ReplaceLine is 0, and the constructor never sets _LineAction, so a newly built line reports
    ''' ReplaceLine.
    ''' </summary>
    Public Enum enmLineAction
      ReplaceLine = 0
      DeleteLine
      InsertLine
    End Enum

    Private _warehouse As String
    Private _product As String
    Private _description As String
    Private _longDescription As String
    Private _analysis1 As String
    Private _analysis2 As String
    Private _analysis3 As String
    Private _price As Double?
    Private _requiredDate As Date?
    Private _orderLineNo As Integer
    Private _discount As String

    Private _percentageDiscount As Double

    ''' <summary>
    ''' Left Nothing until the PONLDistributions getter first runs and creates an empty list.
    ''' </summary>
    Private _PONLDistributionsList As List(Of NLDistributionDTO) = Nothing
    Private _StockDecPlaces As Integer
    Private _SuppliersShippingDate As Date?
    Private _MRPIncluded As String
    Private _ContractRate As Double?
    Private _Supplier As String
    Private _PartNo As String
    Private _VATState As String
    Private _NominalCode As String
    Private _ProjectCode As String

    Private _ExpenseCode As String

    ''' <summary>
    ''' DataMember sits on this field, not on QtyReceived, so DataContract serialization reads and
    ''' writes the object directly; the property has no DataMember and ignores assignments.
    ''' </summary>
    <DataMember> Private _objQtyReceived As Quantity = Nothing

    ''' <summary>
    ''' Backs DQtyOrdered and is independent of _objQtyOrdered; setting one never changes the other.
    ''' </summary>
    Private _qtyOrdered As Double
    <DataMember> Private _objQtyOrdered As Quantity = Nothing
    <DataMember> Private _objQtyInvoiced As Quantity = Nothing
    <DataMember> Private _objQtyUnallocatedBreakdown As Quantity = Nothing
    Private _objStandardCost As CostsDTO = Nothing
    Private _actualPrice As Double

    Private _objActualPrice As CostsDTO = Nothing
    Private _listPrice As Double

    Private _objListPrice As CostsDTO = Nothing
    Private _objTransStockConv As UnitConvDTO = Nothing

    ''' <summary>
    ''' Parent order; OrderNumber reads through this reference, so it must be set before OrderNumber
    ''' is read.
    ''' </summary>
    Private _poOrderDTO As POOrderDTO

    ''' <summary>
    ''' No DataMember on the field; serialization goes through the QtyOriginalOrdered property
    ''' instead.
    ''' </summary>
    Private _objQtyOriginalOrdered As Quantity = Nothing

    Private _Status As String

    Public Property StockDecPlaces As Integer
      Get
        Return _StockDecPlaces
      End Get
      Set(value As Integer)
        _StockDecPlaces = value
      End Set
    End Property

    Public Property SuppliersShippingDate As Date?
      Get
        Return _SuppliersShippingDate
      End Get
      Set(value As Date?)
        _SuppliersShippingDate = value
      End Set
    End Property

    Public Property MRPIncluded As String
      Get
        Return _MRPIncluded
      End Get
      Set(value As String)
        _MRPIncluded = value
      End Set
    End Property

    Public Property ContractRate As Double?
      Get
        Return _ContractRate
      End Get
      Set(value As Double?)
        _ContractRate = value
      End Set
    End Property

    Public Property Supplier As String
      Get
        Return _Supplier
      End Get
      Set(value As String)
        _Supplier = value
      End Set
    End Property

    <DataMember(), DTOField("Part Number")> Public Property PartNo As String
      Get
        Return _PartNo
      End Get
      Set(value As String)
        _PartNo = value
      End Set
    End Property

    Public Property VATState As String
      Get
        Return _VATState
      End Get
      Set(value As String)
        _VATState = value
      End Set
    End Property

    <DataMember(), DTOField("Nominal Code")> Public Property NominalCode As String
      Get
        Return _NominalCode
      End Get
      Set(value As String)
        _NominalCode = value
      End Set
    End Property

    <DataMember(), DTOField("Project Code")> Public Property ProjectCode As String
      Get
        Return _ProjectCode
      End Get
      Set(value As String)
        _ProjectCode = value
      End Set
    End Property

    Public Property ExpenseCode As String
      Get
        Return _ExpenseCode
      End Get
      Set(value As String)
        _ExpenseCode = value
      End Set
    End Property

    ''' <summary>
    ''' Created on first read, so callers never receive Nothing; the setter discards its argument,
    ''' so received amounts must be written onto the returned Quantity. CopyFrom does not copy this
    ''' quantity.
    ''' </summary>
    Public Property QtyReceived() As Quantity
      Get
        If _objQtyReceived Is Nothing Then
          _objQtyReceived = New Quantity
        End If
        Return _objQtyReceived
      End Get
      Set(ByVal Value As Quantity)
      End Set
    End Property

    ''' <summary>
    ''' A plain Double serialized as the ordered quantity and kept apart from the QtyOrdered object;
    ''' CopyFrom copies QtyOrdered but not this value.
    ''' </summary>
    <DataMember(), DTOField("Quantity Ordered", SpecialProperties.LineData)> Public Property DQtyOrdered() As Double
      Get
        Return _qtyOrdered
      End Get
      Set(ByVal Value As Double)
        _qtyOrdered = Value
      End Set
    End Property

    ''' <summary>
    ''' Same lazy creation as QtyReceived; when DataContract deserialization has already filled
    ''' _objQtyOrdered, that object is returned and no new one is made.
    ''' </summary>
    Public Property QtyOrdered() As Quantity
      Get
        If _objQtyOrdered Is Nothing Then
          _objQtyOrdered = New Quantity
        End If
        Return _objQtyOrdered
      End Get
      Set(ByVal Value As Quantity)
      End Set
    End Property

    Public Property QtyInvoiced() As Quantity
      Get
        If _objQtyInvoiced Is Nothing Then
          _objQtyInvoiced = New Quantity
        End If
        Return _objQtyInvoiced
      End Get
      Set(ByVal Value As Quantity)
      End Set
    End Property

    ''' <summary>
    ''' A nullable view over QtyUnallocatedBreakdown.Transaction. Both the getter and the setter go
    ''' through the lazy breakdown getter, so even a read creates the breakdown object. IsNullable
    ''' makes XmlSerializer write a nil element for Nothing instead of leaving the element out.
    ''' </summary>
    <DataMember(), DTOField("Unallocated quantity"), XmlElement(IsNullable:=True)>
    Public Property QtyUnallocated() As Double?
      Get
        Return QtyUnallocatedBreakdown.Transaction
      End Get
      Set(ByVal Value As Double?)
        QtyUnallocatedBreakdown.Transaction = Value
      End Set
    End Property

    Public Property QtyUnallocatedBreakdown() As Quantity
      Get
        If _objQtyUnallocatedBreakdown Is Nothing Then
          _objQtyUnallocatedBreakdown = New Quantity
        End If
        Return _objQtyUnallocatedBreakdown
      End Get
      Set(ByVal Value As Quantity)
      End Set
    End Property

    ''' <summary>
    ''' Lazily created like the quantities; CopyFrom fills it from the source through
    ''' CostsDTO.CopyFrom rather than by assignment.
    ''' </summary>
    Public Property StandardCost() As CostsDTO
      Get
        If _objStandardCost Is Nothing Then
          _objStandardCost = New CostsDTO
        End If
        Return _objStandardCost
      End Get
      Set(ByVal Value As CostsDTO)
      End Set
    End Property

    ''' <summary>
    ''' Independent of both the ActualPrice object and Price: the Price setter updates ActualPrice
    ''' but leaves this value untouched, and CopyFrom does not copy it.
    ''' </summary>
    <DataMember(), DTOField("Actual Price")> Public Property CActualPrice() As Double
      Get
        Return _actualPrice
      End Get
      Set(ByVal Value As Double)
        _actualPrice = Value
      End Set
    End Property

    ''' <summary>
    ''' CopyFrom later writes to the _objActualPrice field directly, which works only because the
    ''' Price setter has already called this getter and created the object.
    ''' </summary>
    Public Property ActualPrice() As CostsDTO
      Get
        If _objActualPrice Is Nothing Then
          _objActualPrice = New CostsDTO
        End If
        Return _objActualPrice
      End Get
      Set(ByVal Value As CostsDTO)
      End Set
    End Property

    ''' <summary>
    ''' Independent of the ListPrice object; neither setter updates the other, and CopyFrom copies
    ''' ListPrice but not this value.
    ''' </summary>
    <DataMember(), DTOField("List Price")> Public Property CListPrice() As Double
      Get
        Return _listPrice
      End Get
      Set(ByVal Value As Double)
        _listPrice = Value
      End Set
    End Property

    Public Property ListPrice() As CostsDTO
      Get
        If _objListPrice Is Nothing Then
          _objListPrice = New CostsDTO
        End If
        Return _objListPrice
      End Get
      Set(ByVal Value As CostsDTO)
      End Set
    End Property

    ''' <summary>
    ''' Lazily created; CopyFrom copies into the existing instance through UnitConvDTO.CopyFrom.
    ''' </summary>
    Public Property TransStockConv() As UnitConvDTO
      Get
        If _objTransStockConv Is Nothing Then
          _objTransStockConv = New UnitConvDTO
        End If
        Return _objTransStockConv
      End Get
      Set(ByVal Value As UnitConvDTO)
      End Set
    End Property

    ''' <summary>
    ''' Unlike the other quantity getters, a newly created instance is also passed through Reset
    ''' before it is returned. DataMember is on this property, not on the field, and CopyFrom does
    ''' not copy it.
    ''' </summary>
    <DataMember()> Public Property QtyOriginalOrdered() As Quantity
      Get
        If _objQtyOriginalOrdered Is Nothing Then
          _objQtyOriginalOrdered = New Quantity
          _objQtyOriginalOrdered.Reset()
        End If
        Return _objQtyOriginalOrdered
      End Get
      Set(ByVal Value As Quantity)
      End Set
    End Property

    ''' <summary>
    ''' Parent order, serialized together with the line; OrderNumber depends on it being non-null.
    ''' CopyFrom does not copy it, so a copied line keeps its own parent.
    ''' </summary>
    <DataMember()> Public Property POOrderDTO() As POOrderDTO
      Get
        Return _poOrderDTO
      End Get
      Set(ByVal Value As POOrderDTO)
        _poOrderDTO = Value
      End Set
    End Property


    ''' <summary>
    ''' The list is created empty on first read; add or remove items on the returned list, because
    ''' assignment is ignored. It has no DataMember and is not copied by CopyFrom.
    ''' </summary>
    Public Property PONLDistributions() As List(Of NLDistributionDTO)
      Get
        If _PONLDistributionsList Is Nothing Then
          _PONLDistributionsList = New List(Of NLDistributionDTO)
        End If
        Return _PONLDistributionsList
      End Get
      Set(ByVal Value As List(Of NLDistributionDTO))
      End Set
    End Property


    <DataMember()> Public Property Status() As String
      Get
        Return _Status
      End Get
      Set(ByVal Value As String)
        _Status = Value
      End Set
    End Property

    Private _DeliveryNo3 As String
    Public Property DeliveryNo3() As String
      Get
        Return _DeliveryNo3
      End Get
      Set(ByVal Value As String)
        _DeliveryNo3 = Value
      End Set
    End Property

    Private _DeliveryNo2 As String
    Public Property DeliveryNo2() As String
      Get
        Return _DeliveryNo2
      End Get
      Set(ByVal Value As String)
        _DeliveryNo2 = Value
      End Set
    End Property

    Private _DeliveryNo1 As String
    Public Property DeliveryNo1() As String
      Get
        Return _DeliveryNo1
      End Get
      Set(ByVal Value As String)
        _DeliveryNo1 = Value
      End Set
    End Property
    Private _BundleLineRef As String
    Public Property BundleLineRef() As String
      Get
        Return _BundleLineRef
      End Get
      Set(ByVal Value As String)
        _BundleLineRef = Value
      End Set
    End Property

    Private _DateCompleted As Date?
    Public Property DateCompleted() As Date?
      Get
        Return _DateCompleted
      End Get
      Set(ByVal Value As Date?)
        _DateCompleted = Value
      End Set
    End Property

    Private _LineAction As enmLineAction
    Public Property LineAction() As enmLineAction
      Get
        Return _LineAction
      End Get
      Set(ByVal Value As enmLineAction)
        _LineAction = Value
      End Set
    End Property

    Private _InvoiceQtyToDate As Double
    Public Property InvoiceQtyToDate() As Double
      Get
        Return _InvoiceQtyToDate
      End Get
      Set(ByVal Value As Double)
        _InvoiceQtyToDate = Value
      End Set
    End Property

    Private _OrderLineType As eOrderLineType 'vbInteger 0=prod, 1=serv, 2=comments
    Public Property OrderLineType() As eOrderLineType
      Get
        Return _OrderLineType
      End Get
      Set(ByVal Value As eOrderLineType)
        _OrderLineType = Value
      End Set
    End Property

    Private _valueDiscountFlag As Boolean

    Public Property valueDiscountFlag() As Boolean
      Get
        Return _valueDiscountFlag
      End Get
      Set(ByVal Value As Boolean)
        _valueDiscountFlag = Value
      End Set
    End Property
    Private _ProductDiscountCategory As String
    Public Property ProductDiscountCategory() As String
      Get
        Return _ProductDiscountCategory
      End Get
      Set(ByVal Value As String)
        _ProductDiscountCategory = Value
      End Set
    End Property
    Private _BuyerID As String
    Public Property BuyerID() As String
      Get
        Return _BuyerID
      End Get
      Set(ByVal Value As String)
        _BuyerID = Value
      End Set
    End Property

    <DataMember, DTOField("Suppliers Part Number")>
    Public Property SuppliersPartNumber() As String
      Get
        Return _SuppliersPartNumber
      End Get
      Set(ByVal Value As String)
        _SuppliersPartNumber = Value
      End Set
    End Property

    <DataMember(), DTOField("Invoice Price Tolerance")> Public Property InvoicePriceTolerance() As String
      Get
        Return _InvoicePriceTolerance
      End Get
      Set(ByVal Value As String)
        _InvoicePriceTolerance = Value
      End Set
    End Property

    <DataMember(), DTOField("Invoice Line Value Tolerance")> Public Property InvoiceLineValueTolerance() As String
      Get
        Return _InvoiceLineValueTolerance
      End Get
      Set(ByVal Value As String)
        _InvoiceLineValueTolerance = Value
      End Set
    End Property

    <DataMember(), DTOField("Invoice Quantity Tolerance")> Public Property InvoiceQtyTolerance() As String
      Get
        Return _InvoiceQtyTolerance
      End Get
      Set(ByVal Value As String)
        _InvoiceQtyTolerance = Value
      End Set
    End Property

    <DataMember(), DTOField("Receipt Quantity Tolerance")> Public Property ReceiptQtyTolerance() As String
      Get
        Return _ReceiptQtyTolerance
      End Get
      Set(ByVal Value As String)
        _ReceiptQtyTolerance = Value
      End Set
    End Property

    Private _LocalLinevalue As Double
    Public Property LocalLinevalue() As Double
      Get
        Return _LocalLinevalue
      End Get
      Set(ByVal Value As Double)
        _LocalLinevalue = Value
      End Set
    End Property


    Private _NLCategory As String
    Public Property NLCategory() As String
      Get
        Return _NLCategory
      End Get
      Set(ByVal Value As String)
        _NLCategory = Value
      End Set
    End Property

    Private _GoodsVATIndicator As String
    Public Property GoodsVATIndicator() As String
      Get
        Return _GoodsVATIndicator
      End Get
      Set(ByVal Value As String)
        _GoodsVATIndicator = Value
      End Set
    End Property
    Private _VATCode As String
    Public Property VATCode() As String
      Get
        Return _VATCode
      End Get
      Set(ByVal Value As String)
        _VATCode = Value
      End Set
    End Property
    Private _GRNRequired As String
    Public Property GRNRequired() As String
      Get
        Return _GRNRequired
      End Get
      Set(ByVal Value As String)
        _GRNRequired = Value
      End Set
    End Property
    Private _LogInvByQty As String
    Public Property LogInvByQty() As String
      Get
        Return _LogInvByQty
      End Get
      Set(ByVal Value As String)
        _LogInvByQty = Value
      End Set
    End Property

    ''' <summary>
    ''' No length check runs here, unlike Analysis1 to Analysis3, whatever limit is passed to
    ''' DTOField; the constructor starts it as an empty string.
    ''' </summary>
    <DataMember(), DTOField("Serial codes used indicator", 1)>
    Public Property SerialInd() As String
      Get
        Return _SerialInd
      End Get
      Set(ByVal Value As String)
        _SerialInd = Value
      End Set
    End Property
    Private _Weight As Double
    <DataMember(), DTOField("Weight")>
    Public Property Weight() As Double
      Get
        Return _Weight
      End Get
      Set(ByVal Value As Double)
        _Weight = Value
      End Set
    End Property

    ''' <summary>
    ''' Setting Price also writes the same value into ActualPrice.SupplierCurrencyCosts.Transaction
    ''' and creates ActualPrice if needed, so Price = 12.5 leaves both _price and that Transaction
    ''' at 12.5. Reading Price returns only _price, so a later change made directly on ActualPrice
    ''' does not show here.
    ''' </summary>
    <DataMember(), DTOField("Price")>
    Public Property Price() As Double?
      Get
        Return _price
      End Get
      Set
        _price = Value
        Me.ActualPrice.SupplierCurrencyCosts.Transaction = Value
      End Set
    End Property

    Private _UnitCode As String
    <DataMember, DTOField("Unit Code", 10)>
    Public Property UnitCode() As String
      Get
        Return _UnitCode
      End Get
      Set(ByVal Value As String)
        _UnitCode = Value
      End Set
    End Property


    Private _SerialInd As String
    ''' <summary>
    ''' Nothing is accepted. A non-null value longer than 10 characters raises an error through
    ''' Err.Raise before the assignment, so an 11-character code fails and the previous code stays
    ''' stored.
    ''' </summary>
    <DataMember(), DTOField("Analysis Code 1", 10)>
    Public Property Analysis1() As String
      Get
        Return _analysis1
      End Get
      Set(ByVal Value As String)
        If Value IsNot Nothing AndAlso Value.Length > 10 Then
          Err.Raise(vbObjectError, "PODetailDTO.Analysis1",
                    "Analysis1: " & Value & " has invalid length " & Value.Length)
        End If
        _analysis1 = Value
      End Set
    End Property
    ''' <summary>
    ''' Same rule as Analysis1: Nothing is allowed, more than 10 characters raises, and nothing is
    ''' stored on failure.
    ''' </summary>
    <DataMember(), DTOField("Analysis Code 2", 10)>
    Public Property Analysis2() As String
      Get
        Return _analysis2
      End Get
      Set(ByVal Value As String)
        If Value IsNot Nothing AndAlso Value.Length > 10 Then
          Err.Raise(vbObjectError, "PODetailDTO.Analysis2",
                    "Analysis2: " & Value & " has invalid length " & Value.Length)
        End If
        _analysis2 = Value
      End Set
    End Property
    ''' <summary>
    ''' Same 10-character rule as Analysis1 and Analysis2.
    ''' </summary>
    <DataMember(), DTOField("Analysis Code 3", 10)>
    Public Property Analysis3() As String
      Get
        Return _analysis3
      End Get
      Set(ByVal Value As String)
        If Value IsNot Nothing AndAlso Value.Length > 10 Then
          Err.Raise(vbObjectError, "PODetailDTO.Analysis3",
                    "Analysis3: " & Value & " has invalid length " & Value.Length)
        End If
        _analysis3 = Value
      End Set
    End Property
    ''' <summary>
    ''' The length test runs on the untrimmed value, before TrimEnd. For example, "BOLT" followed by
    ''' 17 spaces (21 characters) is rejected even though it would trim to 4 characters. Nothing is
    ''' not accepted, because Value.Length is read without a null check.
    ''' </summary>
    <DataMember(), DTOField("Short Description", 20)>
    Public Property Description() As String
      Get
        Return _description
      End Get
      Set(ByVal Value As String)
        If Value.Length > 20 Then
          Err.Raise(vbObjectError, "PODetailDTO.Description",
                    "Description: " & Value & " has invalid length " & Value.Length)
        End If
        _description = Value.TrimEnd
      End Set
    End Property
    ''' <summary>
    ''' Up to 40 characters, stored as given without trimming; Nothing fails at Value.Length.
    ''' </summary>
    <DataMember(), DTOField("Long Description", 40)>
    Public Property LongDescription() As String
      Get
        Return _longDescription
      End Get
      Set(ByVal Value As String)
        If Value.Length > 40 Then
          Err.Raise(vbObjectError, "PODetailDTO.LongDescription",
                    "Long Description: " & Value & " has invalid length " & Value.Length)
        End If
        _longDescription = Value
      End Set
    End Property
    ''' <summary>
    ''' At most 2 characters: "01" is stored and "001" raises. There is no null check, so Nothing
    ''' fails at Value.Length.
    ''' </summary>
    <DataMember(), DTOField("Warehouse", 2)>
    Public Property Warehouse() As String
      Get
        Return _warehouse
      End Get
      Set(ByVal Value As String)
        If Value.Length > 2 Then
          Err.Raise(vbObjectError, "PODetailDTO.Warehouse",
                    "Warehouse number: " & Value & " has invalid length " & Value.Length)
        End If
        _warehouse = Value
      End Set
    End Property
    ''' <summary>
    ''' Up to 20 characters, stored untrimmed; the same null rule as Warehouse applies.
    ''' </summary>
    <DataMember(), DTOField("Product", 20)>
    Public Property Product() As String
      Get
        Return _product
      End Get
      Set(ByVal Value As String)
        If Value.Length > 20 Then
          Err.Raise(vbObjectError, "PODetailDTO.Product",
                    "Product: " & Value & " has invalid length " & Value.Length)
        End If
        _product = Value
      End Set
    End Property
    ''' <summary>
    ''' The constructor gives this a fixed date rather than Nothing, so HasValue is already true on
    ''' a new line.
    ''' </summary>
    <DataMember(), DTOField("Required Date")>
    Public Property RequiredDate() As Date?
      Get
        Return _requiredDate
      End Get
      Set(ByVal Value As Date?)
        _requiredDate = Value
      End Set
    End Property
    <DataMember(), DTOField("Discount")>
    Public Property Discount() As String
      Get
        Return _discount
      End Get
      Set(ByVal Value As String)
        _discount = Value
      End Set
    End Property
    Public Property PercentageDiscount() As Double
      Get
        Return _percentageDiscount
      End Get
      Set(ByVal Value As Double)
        _percentageDiscount = Value
      End Set
    End Property
    ''' <summary>
    ''' EmitDefaultValue False omits the member when the value is 0, so an unnumbered line
    ''' serializes without it and deserialization does not pass 0 back through the setter. Only 1 to
    ''' 9999 pass the setter; the constructor writes 0 straight to the field to get around the
    ''' check.
    ''' </summary>
    <DataMember(EmitDefaultValue:=False), DTOField("Order Line No")>
    Public Property OrderLineNo() As Integer
      Get
        Return _orderLineNo
      End Get
      Set(ByVal Value As Integer)
        If Value <= 0 Or Value > 9999 Then
          Throw New Exception("Invalid order line no: " & Value)
        End If
        _orderLineNo = Value
      End Set
    End Property
    ''' <summary>
    ''' Right-aligns the number in a 4-character field: 7 gives "   7", 42 gives "  42", 9999 fills
    ''' the field, and an unset line gives "   0".
    ''' </summary>
    Public ReadOnly Property OrderLineNoData() As String
      Get
        Return String.Format("{0, 4}", OrderLineNo)
      End Get
    End Property
    ''' <summary>
    ''' AnalysisA to AnalysisF have no length or null checks, unlike Analysis1 to Analysis3; the
    ''' constructor sets all six to an empty string.
    ''' </summary>
    Public Property AnalysisA() As String
      Get
        Return _AnalysisA
      End Get
      Set(ByVal Value As String)
        _AnalysisA = Value
      End Set
    End Property
    Public Property AnalysisB() As String
      Get
        Return _AnalysisB
      End Get
      Set(ByVal Value As String)
        _AnalysisB = Value
      End Set
    End Property
    Public Property AnalysisC() As String
      Get
        Return _AnalysisC
      End Get
      Set(ByVal Value As String)
        _AnalysisC = Value
      End Set
    End Property
    Public Property AnalysisD() As String
      Get
        Return _AnalysisD
      End Get
      Set(ByVal Value As String)
        _AnalysisD = Value
      End Set
    End Property
    Public Property AnalysisE() As String
      Get
        Return _AnalysisE
      End Get
      Set(ByVal Value As String)
        _AnalysisE = Value
      End Set
    End Property
    Public Property AnalysisF() As String
      Get
        Return _AnalysisF
      End Get
      Set(ByVal Value As String)
        _AnalysisF = Value
      End Set
    End Property
    ''' <summary>
    ''' True when m_eOrderLineType equals ePOProduct (also Product and Stock) or ePOService (also
    ''' Service); ePOComment and its aliases give False. Or evaluates both comparisons, which is
    ''' harmless here.
    ''' </summary>
    Public Function IsStockService() As Boolean
      Return m_eOrderLineType = eOrderLineType.ePOProduct Or m_eOrderLineType = eOrderLineType.ePOService
    End Function
    Private _SuppliersPartNumber As String
    ''' <summary>
    ''' Copies through the public setters, so the source must meet their rules: an OrderLineNo of 0
    ''' throws, and a Nothing Description, LongDescription, Warehouse or Product fails at
    ''' Value.Length. QtyReceived, QtyOriginalOrdered, PONLDistributions, POOrderDTO, RowStamp,
    ''' OrderLineType, DQtyOrdered, CActualPrice, CListPrice, PrExpenseCode and the supplier, VAT,
    ''' nominal, project and expense properties are not copied, so they keep the target's values.
    ''' </summary>
    Public Sub CopyFrom(ByRef oFromPODetDTO As PODetailDTO)

      With oFromPODetDTO
        Analysis3 = .Analysis3
        Analysis2 = .Analysis2
        Analysis1 = .Analysis1
        AnalysisA = .AnalysisA
        AnalysisB = .AnalysisB
        AnalysisC = .AnalysisC
        AnalysisD = .AnalysisD
        AnalysisE = .AnalysisE
        AnalysisF = .AnalysisF

        BundleLineRef = .BundleLineRef
        BuyerID = .BuyerID
        DateCompleted = .DateCompleted
        DeliveryNo1 = .DeliveryNo1
        DeliveryNo2 = .DeliveryNo2
        DeliveryNo3 = .DeliveryNo3
        Description = .Description
        Discount = .Discount
        GoodsVATIndicator = .GoodsVATIndicator
        GRNRequired = .GRNRequired
        InvoiceLineValueTolerance = .InvoiceLineValueTolerance
        InvoicePriceTolerance = .InvoicePriceTolerance
        InvoiceQtyToDate = .InvoiceQtyToDate
        InvoiceQtyTolerance = .InvoiceQtyTolerance
        LineAction = .LineAction
        ' Reading ListPrice here creates _objListPrice if needed; the direct field use of
        ' _objListPrice at the end of this method relies on that.
        Me.ListPrice.CopyFrom(.ListPrice)
        LocalLinevalue = .LocalLinevalue
        LogInvByQty = .LogInvByQty
        LongDescription = .LongDescription
        NLCategory = .NLCategory
        ' Throws when the source line still has the default 0.
        OrderLineNo = .OrderLineNo
        PercentageDiscount = .PercentageDiscount
        ' Besides _price, this writes ActualPrice.SupplierCurrencyCosts.Transaction and, in doing
        ' so, creates _objActualPrice; the direct field use of _objActualPrice further down needs
        ' this step to come first.
        Price = .Price
        Product = .Product
        ProductDiscountCategory = .ProductDiscountCategory
        ReceiptQtyTolerance = .ReceiptQtyTolerance
        RequiredDate = .RequiredDate
        SerialInd = .SerialInd
        ' SourceID belongs to the base class.
        SourceID = .SourceID
        Status = .Status
        SuppliersPartNumber = .SuppliersPartNumber
        UnitCode = .UnitCode
        valueDiscountFlag = .valueDiscountFlag
        VATCode = .VATCode
        Warehouse = .Warehouse
        Weight = .Weight

        Me.QtyOrdered.CopyFrom(.QtyOrdered)

        Me.QtyInvoiced.CopyFrom(.QtyInvoiced)
        Me.QtyUnallocatedBreakdown.CopyFrom(.QtyUnallocatedBreakdown)

        Me.StandardCost.CopyFrom(.StandardCost)
        ' Runs after Price = .Price, so whatever CostsDTO.CopyFrom takes from the source
        ' ActualPrice is applied on top of what the Price setter wrote.
        Me._objActualPrice.CopyFrom(.ActualPrice)
        ' _objListPrice is non-null here only because ListPrice was read earlier in this method;
        ' this copies the source ListPrice into it a second time.
        Me._objListPrice.CopyFrom(.ListPrice)

        Me.TransStockConv.CopyFrom(.TransStockConv)
      End With

    End Sub

    ''' <summary>
    ''' Read through the parent order; while POOrderDTO is Nothing, the getter throws a
    ''' NullReferenceException. Assignments are discarded.
    ''' </summary>
    Public Property OrderNumber() As String
      Get
        Return Me.POOrderDTO.OrderNumber
      End Get
      Set(ByVal Value As String)
      End Set
    End Property
    Private _rowStamp As Byte()

    ''' <summary>
    ''' Strings that the setters measure with Value.Length start as empty strings, and the object
    ''' fields stay Nothing for the lazy getters to fill. DataContractSerializer does not run
    ''' constructors, so these defaults apply only to lines built in code.
    ''' </summary>
    Public Sub New()
      _warehouse = ""
      _product = ""
      _description = ""
      _longDescription = ""
      _discount = ""

      _PONLDistributionsList = Nothing
      _objQtyReceived = Nothing
      _objQtyOrdered = Nothing
      _objQtyInvoiced = Nothing
      _objQtyUnallocatedBreakdown = Nothing

      _objStandardCost = Nothing
      _objActualPrice = Nothing
      _objListPrice = Nothing
      _objTransStockConv = Nothing

      _objQtyOriginalOrdered = Nothing

      LogInvByQty = ""
      SerialInd = ""
      AnalysisA = ""
      AnalysisB = ""
      AnalysisC = ""
      AnalysisD = ""
      AnalysisE = ""
      AnalysisF = ""
      ' ReDim with an upper bound of 8 creates a 9-byte array, indices 0 to 8.
      ReDim _rowStamp(8)
      _requiredDate = #1/1/1900#
      _NLCategory = String.Empty
      _orderLineNo = 0
      Weight = 0
      _percentageDiscount = 0
      _LocalLinevalue = 0
      _SuppliersPartNumber = String.Empty
    End Sub


    ''' <summary>
    ''' Serialized as the expense/revenue code and distinct from ExpenseCode, which has no
    ''' DataMember; CopyFrom copies neither.
    ''' </summary>
    <DataMember(), DTOField("Expense/Revenue Code")>
    Public Property PrExpenseCode As String
      Get
        Return _PrExpenseCode
      End Get
      Set(value As String)
        _PrExpenseCode = value
      End Set
    End Property
    ''' <summary>
    ''' The getter and setter pass the array reference itself, so changing the bytes of the returned
    ''' array changes this line's stamp. It has no DataMember.
    ''' </summary>
    Public Property RowStamp() As Byte()
      Get
        Return _rowStamp
      End Get
      Set(ByVal value As Byte())
        _rowStamp = value
      End Set
    End Property
    Private _InvoicePriceTolerance As String
    Private _InvoiceLineValueTolerance As String
    Private _InvoiceQtyTolerance As String
    Private _ReceiptQtyTolerance As String
    Private _AnalysisA As String
    Private _AnalysisB As String
    Private _AnalysisC As String
    Private _AnalysisD As String
    Private _AnalysisE As String
    Private _AnalysisF As String

    Private _PrExpenseCode As String
  End Class
End Namespace
