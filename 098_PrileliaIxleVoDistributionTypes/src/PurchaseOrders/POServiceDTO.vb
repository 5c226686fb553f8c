' Describes a purchased service item as a BoughtItem extended with three product-group codes, a
' goods VAT indicator, two Boolean processing flags and a cost. The constructor only runs the
' BoughtItem constructor, and each added property is a direct get/set over its own field. The
' flags therefore start as False, Cost at 0 and the strings as Nothing.
Imports Prilelia.DTO.Base
Imports System.Xml.Serialization
Imports Prilelia.DTO.Base.Core
Imports Prilelia.DTO.Base.Attributes

Namespace PurchaseOrders


    Public Class POServiceDTO
        Inherits BoughtItem

        Private _productGroupC As String
        Private _productGroupB As String
        Private _productGroupA As String
        Private _goodsVatIndicator As String
        ''' <summary>
        ''' GRNRequired and LogInvoiceByQty are independent of each other and of Cost; nothing here
        ''' enforces any combination of them.
        ''' </summary>
        Private _grnRequired As Boolean
        Private _logInvoiceByQty As Boolean
        ''' <summary>
        ''' Cost is a single figure; unlike POOStockDTO there is no current or standard breakdown.
        ''' </summary>
        Private _cost As Double

        Public Sub New()
            MyBase.New()
        End Sub

        Public Property ProductGroupC As String
            Get
                Return _productGroupC
            End Get
            Set(value As String)
                _productGroupC = value
            End Set
        End Property

        Public Property ProductGroupB As String
            Get
                Return _productGroupB
            End Get
            Set(value As String)
                _productGroupB = value
            End Set
        End Property

        Public Property ProductGroupA As String
            Get
                Return _productGroupA
            End Get
            Set(value As String)
                _productGroupA = value
            End Set
        End Property

        Public Property GoodsVatIndicator As String
            Get
                Return _goodsVatIndicator
            End Get
            Set(value As String)
                _goodsVatIndicator = value
            End Set
        End Property

        Public Property GRNRequired() As Boolean
            Get
                Return _grnRequired
            End Get
            Set(ByVal value As Boolean)
                _grnRequired = value
            End Set
        End Property

        Public Property LogInvoiceByQty() As Boolean
            Get
                Return _logInvoiceByQty
            End Get
            Set(ByVal value As Boolean)
                _logInvoiceByQty = value
            End Set
        End Property


        Public Property Cost() As Double
            Get
                Return _cost
            End Get
            Set(ByVal value As Double)
                _cost = value
            End Set
        End Property


    End Class

End Namespace
