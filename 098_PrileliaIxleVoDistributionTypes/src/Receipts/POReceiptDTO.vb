' Models purchase order receipts. Each receipt carries its PO number and line key, delivery
' quantity, price and cost breakdowns, and a child list of detail rows. The detail rows record
' bin, lot, inspection and date information for the received goods. Receipts sit in a
' POReceiptDTOList whose parent is a receipt batch, and details sit in a POReceiptDetailList whose
' parent is a receipt, so each object finds its owner by asking its containing list for that
' list's parent. Breakdown and child objects are mostly created lazily on first read, and the copy
' methods move selected values from another instance into this one.
Imports Prilelia.DTO.Base
Imports Prilelia.DTO.Base.Core
Imports Prilelia.DTO.Base.Attributes
Imports System.Runtime.Serialization
Imports Prilelia.IxleVo.Common.Types
Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.IxleVo.Distribution.Types.PurchaseOrders

Namespace Receipts
    ''' <summary>
    ''' DTO object for Purchase Order Receipt Detail
    ''' </summary>
    <DataContract()> _
    <DTOType("Receipt detail")> _
    Public Class POReceiptDetailDTO
        Inherits BusinessDTO
#Region " sage-generated "
        ''' <summary>
        ''' The constructor clears this so each new detail starts without a breakdown, and
        ''' ReceivedQtyBreakdown creates it on first read.
        ''' </summary>
        Private _receivedQtyBreakdown As Quantity
        Private _OutStandingQty As Double
        Private _ReceivedQty As Nullable(Of Double)
        Private _BinNo As String
        Private _LotNo As String
        Private _InspectedDate As Nullable(Of System.DateTime)
        Private _Inspector As String
        Private _Passed As Boolean
        Private _SellByDate As Nullable(Of System.DateTime)
        Private _BestBeforeDate As Nullable(Of System.DateTime)
        Private _ExpiryDate As Nullable(Of System.DateTime)

        Public Sub New()
            MyBase.New()
            _receivedQtyBreakdown = Nothing
        End Sub
        ''' <summary>
        ''' This property has no DataMember, so it is left out of the data contract even though the
        ''' class is marked DataContract.
        ''' </summary>
        <DTOField("Outstanding Quantity")> _
        Public Property OutStandingQty() As Double
            Get
                Return _OutStandingQty
            End Get
            Set(ByVal value As Double)
                'No need to set property changed flag since this property is not bound to UI
                _OutStandingQty = value
            End Set
        End Property
        ''' <summary>
        ''' The parent is stored on the containing list, not on this row. Every detail in one list
        ''' reports the same receipt, and setting this reparents the whole list rather than just
        ''' this detail.
        ''' </summary>
        <DTOField("Receipt", SpecialProperties.ParentDTOProperty)> _
        Public Property POReceiptDTO() As POReceiptDTO
            Get
                Return Me.ParentList.Parent
            End Get
            Set(ByVal Value As POReceiptDTO)
                Me.ParentList.SetParent(Value)
            End Set
        End Property
        ''' <summary>
        ''' Being nullable, Nothing here means no quantity has been set, which stays distinct from a
        ''' received quantity of zero.
        ''' </summary>
        <DataMember(), _
        DTOField("Receipt Quantity")> _
        Public Property ReceivedQty() As Nullable(Of Double)
            Get
                Return _ReceivedQty
            End Get
            Set(ByVal value As Nullable(Of Double))
                _ReceivedQty = value
            End Set
        End Property
        ''' <summary>
        ''' Property used to break down the received quantity into parts
        ''' </summary>
        Public ReadOnly Property ReceivedQtyBreakdown() As Quantity
            Get
                ' Lazy creation lets CopyFrom write into the breakdown without a null check. It
                ' carries no DataMember, so it is not serialized with the detail.
                If (_receivedQtyBreakdown Is Nothing) Then
                    _receivedQtyBreakdown = New Quantity()
                End If
                Return _receivedQtyBreakdown
            End Get
        End Property
        <DataMember(), _
        DTOField("Bin Number", 10)> _
        Public Property BinNo() As String
            Get
                Return _BinNo
            End Get
            Set(ByVal value As String)
                _BinNo = value
            End Set
        End Property
        <DataMember(), _
        DTOField("Lot Number", 10)> _
        Public Property LotNo() As String
            Get
                Return _LotNo
            End Get
            Set(ByVal value As String)
                _LotNo = value
            End Set
        End Property
        <DataMember(), _
        DTOField("Inspected date")> _
        Public Property InspectedDate() As Nullable(Of System.DateTime)
            Get
                Return _InspectedDate
            End Get
            Set(ByVal value As Nullable(Of System.DateTime))
                _InspectedDate = value
            End Set
        End Property
        <DataMember(), _
        DTOField("Inspector", 4)> _
        Public Property Inspector() As String
            Get
                Return _Inspector
            End Get
            Set(ByVal value As String)
                _Inspector = value
            End Set
        End Property
        <DataMember(), _
        DTOField("Passed Indicator")> _
        Public Property Passed() As Boolean
            Get
                Return _Passed
            End Get
            Set(ByVal value As Boolean)
                _Passed = value
            End Set
        End Property
        <DataMember(), _
        DTOField("Sell by date")> _
        Public Property SellByDate() As Nullable(Of System.DateTime)
            Get
                Return _SellByDate
            End Get
            Set(ByVal value As Nullable(Of System.DateTime))
                _SellByDate = value
            End Set
        End Property
        <DataMember(), _
        DTOField("Best before date")> _
        Public Property BestBeforeDate() As Nullable(Of System.DateTime)
            Get
                Return _BestBeforeDate
            End Get
            Set(ByVal value As Nullable(Of System.DateTime))
                _BestBeforeDate = value
            End Set
        End Property
        <DataMember(), _
        DTOField("Expiry date")> _
        Public Property ExpiryDate() As Nullable(Of System.DateTime)
            Get
                Return _ExpiryDate
            End Get
            Set(ByVal value As Nullable(Of System.DateTime))
                _ExpiryDate = value
            End Set
        End Property
#End Region
#Region " Rest of properties go here "
        ''' <summary>
        ''' Copies the three dates, bin, inspector, inspected date, passed flag and received
        ''' quantity breakdown from oSource into this detail. LotNo, ReceivedQty and OutStandingQty
        ''' are not copied.
        ''' </summary>
        Public Sub CopyFrom(ByRef oSource As POReceiptDetailDTO)
            With oSource
                BestBeforeDate = .BestBeforeDate
                BinNo = .BinNo
                ExpiryDate = .ExpiryDate
                Inspector = .Inspector
                InspectedDate = .InspectedDate
                SellByDate = .SellByDate
                ' Calls CopyFrom on this detail's own breakdown, which the getter creates if
                ' missing, passing the source's breakdown, which is likewise created on demand.
                ReceivedQtyBreakdown.CopyFrom(.ReceivedQtyBreakdown)
                Passed = .Passed
                .Passed = .Passed
                ReceivedQtyBreakdown.CopyFrom(.ReceivedQtyBreakdown)
            End With
        End Sub
#End Region

    End Class

    ''' <summary>
    ''' DTO object for Purchase Order Receipt detail List
    ''' </summary>
    Public Class POReceiptDetailList
        Inherits BusinessListBase(Of POReceiptDetailDTO)
#Region " Sage-generated "
        ''' <summary>
        ''' The receipt given here is what every contained detail returns from its POReceiptDTO
        ''' property.
        ''' </summary>
        Public Sub New(ByVal parent As POReceiptDTO)
            MyBase.SetParent(parent)
        End Sub
        ''' <summary>
        ''' Leaves the parent unset; being protected, only derived types can call it.
        ''' </summary>
        Protected Sub New()
            MyBase.New()
        End Sub

#End Region
#Region " Rest of properties go here "
#End Region
    End Class
    ''' <summary>
    ''' DTO object for Purchase Order Receipt
    ''' </summary>
    <DataContract()> _
    <DTOType("Receipt")> _
    Public Class POReceiptDTO
        Inherits BusinessDTO
#Region " Rest of properties go here "
#Region " properties "
        ''' <summary>
        ''' Created on first read of TotalQtyReceived and not assigned anywhere else in this class;
        ''' it has no DataMember, so it is not serialized.
        ''' </summary>
        Private _totalQtyReceived As Quantity
        Public ReadOnly Property TotalQtyReceived() As Quantity
            Get
                If (_totalQtyReceived Is Nothing) Then
                    _totalQtyReceived = New Quantity()
                End If
                Return _totalQtyReceived
            End Get
        End Property
        ''' <summary>
        ''' The batch is taken from the parent of the POReceiptDTOList holding this receipt, and
        ''' ErrorBaseDescription reads its TransactionNo through this property.
        ''' </summary>
        Public ReadOnly Property POReceiptBatchDTO() As POReceiptBatchDTO
            Get
                Return Me.ParentList.Parent
            End Get
        End Property

        Private _poReceiptDetailList As POReceiptDetailList
        <DataMember(), DTOField("Receipt Details", SpecialProperties.ChildDTOProperty)> _
        Public Property POReceiptDetailList() As POReceiptDetailList
            Get
                ' Creating the list with Me as parent lets each detail added to it find this
                ' receipt.
                If (_poReceiptDetailList Is Nothing) Then
                    _poReceiptDetailList = New POReceiptDetailList(Me)
                End If
                Return _poReceiptDetailList
            End Get
            Set(ByVal value As POReceiptDetailList)
                ' An assigned list is reparented to this receipt, so details in a list built
                ' elsewhere then report this receipt as their parent.
                _poReceiptDetailList = value
                _poReceiptDetailList.SetParent(Me)
            End Set
        End Property

        ''' <summary>
        ''' sets the base part of an error message which is created with information identifying this receipt
        ''' </summary>
        Protected Function ErrorBaseDescription() As String

            Dim errorText As New System.Text.StringBuilder()

            ' The prefix is added only when TransactionNo has content left after trimming trailing
            ' spaces, but the untrimmed value is what gets appended. For example, TransactionNo
            ' "R1  ", PONumber "P9" and POLineNumber 3 give "Receipt no:R1   PO Number/line:P9/3",
            ' while a blank TransactionNo gives "PO Number/line:P9/3".
            If (Me.POReceiptBatchDTO.TransactionNo.TrimEnd <> String.Empty) Then
                errorText.Append("Receipt no:" & Me.POReceiptBatchDTO.TransactionNo & " ")
            End If

            errorText.Append("PO Number/line:" & PONumber & "/" & POLineNumber.ToString())

            Return errorText.ToString()

        End Function
        ''' <summary>
        ''' adds a text representing a partial description of the error
        ''' at the end of the base part of the error message
        ''' </summary>
        Private Function ExtendedErrorDescription(ByVal partialDesc As String) As String
            ' Builds on the base text with one space and the caller's text. For example, base "PO
            ' Number/line:P9/3" with "bad qty" yields "PO Number/line:P9/3 bad qty".
            Dim errorText As New System.Text.StringBuilder(ErrorBaseDescription())
            errorText.Append(" ")
            errorText.Append(partialDesc)
            Return errorText.ToString()
        End Function

        ''' <summary>
        ''' No code in this class keeps DeliveryQty and QtyBreakdown in step; each is set on its
        ''' own.
        ''' </summary>
        Private _deliveryQty As Nullable(Of Double)
        <DataMember(), DTOField("Delivery Quantity")> _
        Public Property DeliveryQty() As Nullable(Of Double)
            Get
                Return _deliveryQty
            End Get
            Set(ByVal Value As Nullable(Of Double))
                _deliveryQty = Value

            End Set
        End Property


        Private _deliveryQtyBreakdown As Quantity
        ''' <summary>
        ''' Property used to break down the delivery quantity into parts
        ''' </summary>
        Friend ReadOnly Property QtyBreakdown() As Quantity
            Get
                If (_deliveryQtyBreakdown Is Nothing) Then
                    _deliveryQtyBreakdown = New Quantity()
                End If
                Return _deliveryQtyBreakdown
            End Get
        End Property

        Private _price As Nullable(Of Double)
        <DataMember(), DTOField("Receipt Price")> _
        Public Property Price() As Nullable(Of Double)
            Get
                Return _price
            End Get
            Set(ByVal Value As Nullable(Of Double))
                _price = Value
            End Set
        End Property

#Region "Purchase Order "

        Private _poDetail As PODetailDTO
        <DataMember(), DTOField("Purchase Order Lines", SpecialProperties.LookupDTOProperty Or SpecialProperties.ComplexType)> _
        Public Property PODetail() As PODetailDTO
            Get
                ' The getter never returns Nothing, because an empty PODetailDTO is made on first
                ' read. The setter can still store Nothing, which the next read then replaces with
                ' a fresh empty object.
                If (_poDetail Is Nothing) Then
                    _poDetail = New PODetailDTO()
                End If
                Return _poDetail
            End Get
            Set(ByVal Value As PODetailDTO)
                _poDetail = Value
            End Set
        End Property

        Private _POLineNumber As Integer
        ''' <summary>
        ''' POLineNumber and PONumber both carry SpecialProperties.Key; ErrorBaseDescription prints
        ''' them together as "number/line".
        ''' </summary>
        <DataMember(), DTOField("Purchase Order Line Number", SpecialProperties.Key)> _
        Public Property POLineNumber() As Integer
            Get
                Return _POLineNumber
            End Get
            Set(ByVal Value As Integer)
                _POLineNumber = Value
            End Set
        End Property

#End Region
        Private _receiptvalue As CostsDTO
        Public ReadOnly Property Receiptvalue() As CostsDTO
            Get
                If (_receiptvalue Is Nothing) Then
                    _receiptvalue = New CostsDTO()
                End If
                Return _receiptvalue
            End Get
        End Property
        ''' <summary>
        ''' Maps the base class's children to the detail list, so reading Children also creates that
        ''' list if needed. Assignments to Children are ignored; the list is replaced only through
        ''' POReceiptDetailList.
        ''' </summary>
        Public Overrides Property Children() As IChildrenList
            Get
                Return Me.POReceiptDetailList
            End Get
            Set(ByVal value As IChildrenList)
            End Set
        End Property

        Private _PONumber As String
        <DataMember(), DTOField("Purchase Order Number", 10, SpecialProperties.Key)> _
        Public Property PONumber() As String
            Get
                Return _PONumber
            End Get
            Set(ByVal value As String)
                _PONumber = value
            End Set
        End Property

        ''' <summary>
        ''' Unlike the breakdowns, this is not created on read and can be Nothing. It has no
        ''' DataMember, so it is not serialized.
        ''' </summary>
        Private _BoughtItem As BoughtItem

        ''' <summary>
        ''' holds info for this Receipt about which stock was received
        ''' </summary>
        Public Property BoughtItem() As BoughtItem
            Get
                Return _BoughtItem
            End Get
            Set(ByVal value As BoughtItem)
                _BoughtItem = value
            End Set
        End Property

        ''' <summary>
        ''' Holds whatever CurrencyConvDTO is assigned, with no lazy creation and no DataMember, so
        ''' it can be Nothing and is not serialized.
        ''' </summary>
        Private _SupplierCurrencyConv As CurrencyConvDTO
        Public Property SupplierCurrencyConv() As CurrencyConvDTO
            Get
                Return _SupplierCurrencyConv
            End Get
            Set(ByVal value As CurrencyConvDTO)
                _SupplierCurrencyConv = value
            End Set
        End Property
#Region "Is This a final receipt for that line"
        ''' <summary>
        ''' Nullable, so it has three states; Nothing means the question has not been answered.
        ''' </summary>
        Private _MoreToCome As Nullable(Of Boolean)
        <DataMember(), DTOField("More receipts to come?")> _
        Public Property MoreToCome() As Nullable(Of Boolean)
            Get
                Return _MoreToCome
            End Get
            Set(ByVal Value As Nullable(Of Boolean))
                _MoreToCome = Value
            End Set
        End Property
#End Region

#End Region
#End Region

#Region " sage-generated "
        ''' <summary>
        ''' Copies the flag, both key fields, both breakdowns and SourceID. DeliveryQty, Price,
        ''' PODetail, BoughtItem, SupplierCurrencyConv and the detail list are left as they are.
        ''' </summary>
        Public Overloads Sub CopyFrom(ByRef oSource As POReceiptDTO)
            MoreToCome = oSource.MoreToCome

            POLineNumber = oSource.POLineNumber

            PONumber = oSource.PONumber

            PriceBreakdown.CopyFrom(oSource.PriceBreakdown)

            QtyBreakdown.CopyFrom(oSource.QtyBreakdown)

            SourceID = oSource.SourceID

        End Sub

        Public Sub New(ByVal createCopyOf As POReceiptDTO)
            ' MyClass.New runs this class's parameterless constructor first, so both breakdown
            ' fields start as Nothing before CopyFrom fills them through their lazy getters.
            MyClass.New()
            CopyFrom(createCopyOf)
        End Sub

        Public Sub New()
            MyBase.New()
            ' Clearing these fields means PriceBreakdown and QtyBreakdown create their objects on
            ' first use.
            _deliveryQtyBreakdown = Nothing
            _priceBreakdown = Nothing
        End Sub
#End Region

#Region "price breakdown"
        Private _priceBreakdown As CostsDTO
        Public ReadOnly Property PriceBreakdown() As CostsDTO
            Get
                ' Created on first read, so CopyFrom can write into it directly; it has no
                ' DataMember, so it is not serialized.
                If (_priceBreakdown Is Nothing) Then
                    _priceBreakdown = New CostsDTO()
                End If
                Return _priceBreakdown
            End Get
        End Property

#End Region

    End Class

    ''' <summary>
    ''' Holds the receipts of one batch. The batch passed to the public constructor is what each
    ''' receipt's POReceiptBatchDTO property returns.
    ''' </summary>
    Public Class POReceiptDTOList
        Inherits BusinessListBase(Of POReceiptDTO)

#Region " Rest of properties go here "

#End Region

#Region " sage-generated "
        Protected Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' The protected constructor leaves the parent unset, so only this one ties the list to a
        ''' batch.
        ''' </summary>
        Public Sub New(ByVal parent As POReceiptBatchDTO)

            MyBase.SetParent(parent)

        End Sub
#End Region
    End Class
End Namespace
