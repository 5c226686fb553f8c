' Records what a supplier offers for a product at a warehouse: the supplier's own item code and
' part number, descriptions, costs, a unit code and a reorder period. The class does not inherit
' from any base DTO, and its constructor sets nothing. Every property reads and writes its own
' field directly, so strings start as Nothing and numbers at 0 until a caller fills them.
Imports Prilelia.DTO.Base
Imports System.Xml.Serialization
Imports Prilelia.DTO.Base.Core
Imports Prilelia.DTO.Base.Attributes

Namespace PurchaseOrders

    Public Class POSuppInfDTO

        Private _supplier As String
        Private _warehouse As String
        Private _product As String
        ''' <summary>
        ''' _unitQtyCost and _UnitQuantityCost are two separate fields, behind UnitQtyCost and
        ''' UnitQuantityCost respectively. Writing one leaves the other untouched, so code that
        ''' fills one and reads the other sees 0.
        ''' </summary>
        Private _unitQtyCost As Double
        Private _itemCode As String
        Private _partNumber As String
        ''' <summary>
        ''' Description and LongDescription are independent; the long text is not filled from the
        ''' short one when it is missing.
        ''' </summary>
        Private _Description As String
        Private _LongDescription As String
        ''' <summary>
        ''' Cost is a third, separate figure and is not derived from either unit-quantity cost or
        ''' from UnitCode.
        ''' </summary>
        Private _Cost As Double
        Private _UnitCode As String
        Private _UnitQuantityCost As Double
        ''' <summary>
        ''' ReorderDays is a Double, so fractional day counts are kept exactly as set.
        ''' </summary>
        Private _ReorderDays As Double

        Public Sub New()

        End Sub

        Public Property Supplier As String
            Get
                Return _supplier
            End Get
            Set(ByVal value As String)
                _supplier = value
            End Set
        End Property

        Public Property Warehouse As String
            Get
                Return _warehouse
            End Get
            Set(ByVal value As String)
                _warehouse = value
            End Set
        End Property

        Public Property Product As String
            Get
                Return _product
            End Get
            Set(ByVal value As String)
                _product = value
            End Set
        End Property

        Public Property UnitQtyCost As Double
            Get
                Return _unitQtyCost
            End Get
            Set(ByVal value As Double)
                _unitQtyCost = value
            End Set
        End Property

        Public Property ItemCode As String
            Get
                Return _itemCode
            End Get
            Set(ByVal value As String)
                _itemCode = value
            End Set
        End Property

        Public Property PartNumber As String
            Get
                Return _partNumber
            End Get
            Set(ByVal value As String)
                _partNumber = value
            End Set
        End Property

        Public Property Description As String
            Get
                Return _Description
            End Get
            Set(ByVal value As String)
                _Description = value
            End Set
        End Property

        Public Property LongDescription As String
            Get
                Return _LongDescription
            End Get
            Set(ByVal value As String)
                _LongDescription = value
            End Set
        End Property

        Public Property Cost As Double
            Get
                Return _Cost
            End Get
            Set(ByVal value As Double)
                _Cost = value
            End Set
        End Property

        Public Property UnitCode As String
            Get
                Return _UnitCode
            End Get
            Set(ByVal value As String)
                _UnitCode = value
            End Set
        End Property

        Public Property UnitQuantityCost As Double
            Get
                Return _UnitQuantityCost
            End Get
            Set(value As Double)
                _UnitQuantityCost = value
            End Set
        End Property

        Public Property ReorderDays As Double
            Get
                Return _ReorderDays
            End Get
            Set(ByVal value As Double)
                _ReorderDays = value
            End Set
        End Property

    End Class

End Namespace
