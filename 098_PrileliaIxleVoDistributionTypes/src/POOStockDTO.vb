' Holds a stock record's cost, quantity and descriptive fields as a flat data object built on
' BoughtItem. Every property is a plain get/set over its own private field. There is no
' validation, default or derived value, so whatever a caller assigns is exactly what is read back.
' No constructor is declared, so Double fields start at 0 and String fields start as Nothing until
' set. Nothing in the class ties one value to another, so keeping related figures consistent is
' left to the code that fills it.
Imports Prilelia.DTO.Base
Imports System.Xml.Serialization
Imports Prilelia.DTO.Base.Core
Imports Prilelia.DTO.Base.Attributes

''' <summary>
''' Adds stock fields to BoughtItem without overriding anything, so the inherited members behave as
''' they do for other BoughtItem types such as POServiceDTO.
''' </summary>
Public Class POOStockDTO
    Inherits BoughtItem

    ''' <summary>
    ''' CurrentCost is stored on its own and is not summed from CurrentLabour, CurrentMaterial,
    ''' CurrentOverhead and CurrentSubcontra. Changing a component leaves the total as it was:
    ''' setting labour 2 and material 3 still reads CurrentCost 0 until it is set itself.
    ''' </summary>
    Private _CurrentCost As Double
    Private _CurrentLabour As Double
    Private _CurrentMaterial As Double
    Private _CurrentOverhead As Double
    Private _CurrentSubcontra As Double
    ''' <summary>
    ''' ExpectedCost is independent of both the current and the standard cost groups.
    ''' </summary>
    Private _ExpectedCost As Double
    ''' <summary>
    ''' The standard group mirrors the current one and is just as unlinked: StandardCost is not
    ''' recomputed from StandardLabour, StandardMaterial, StandardOverhead or StandardSsubcontra.
    ''' </summary>
    Private _StandardCost As Double
    Private _StandardLabour As Double
    Private _StandardMaterial As Double
    Private _StandardOverhead As Double
    Private _StandardSsubcontra As Double
    ''' <summary>
    ''' Quantities are Double and are kept exactly as given; nothing here rounds them to
    ''' QtyDecimalPlaces.
    ''' </summary>
    Private _AdjustOnOrderQty As Double
    Private _PhysicalQty As Double
    ''' <summary>
    ''' String fields such as LastSupplier start as Nothing rather than an empty string, so readers
    ''' must allow for an unset value.
    ''' </summary>
    Private _LastSupplier As String
    Private _BatchTraceability As String
    Private _PurchaseKey As String
    ''' <summary>
    ''' Unit and PurchaseUnit are separate strings, and no conversion between them happens in this
    ''' class; UnitConvDTO holds a from/to unit pair with a factor for that kind of work.
    ''' </summary>
    Private _Unit As String
    ''' <summary>
    ''' SerialNumbers is a single string, not a list, so how several numbers are packed into it is
    ''' up to the caller.
    ''' </summary>
    Private _SerialNumbers As String
    Private _Weight As Double
    Private _PricingDiscount As String
    ''' <summary>
    ''' QtyDecimalPlaces is held as text, unlike the Integer decimal-place fields of UnitConvDTO, so
    ''' it must be parsed before being used as a rounding precision.
    ''' </summary>
    Private _QtyDecimalPlaces As String
    Private _StockVatType As String
    Private _PurchaseUnit As String
    Private _Alpha As String
    Private _DrawingNumber As String
    Private _analysisA As String


    ''' <summary>
    ''' A plain pass-through with no checks; every property below follows the same pattern.
    ''' </summary>
    Public Property CurrentCost As Double
        Get
            Return _CurrentCost
        End Get
        Set(value As Double)
            _CurrentCost = value
        End Set
    End Property

    Public Property CurrentLabour As Double
        Get
            Return _CurrentLabour
        End Get
        Set(value As Double)
            _CurrentLabour = value
        End Set
    End Property

    Public Property CurrentMaterial As Double
        Get
            Return _CurrentMaterial
        End Get
        Set(value As Double)
            _CurrentMaterial = value
        End Set
    End Property

    Public Property CurrentOverhead As Double
        Get
            Return _CurrentOverhead
        End Get
        Set(value As Double)
            _CurrentOverhead = value
        End Set
    End Property

    Public Property CurrentSubcontra As Double
        Get
            Return _CurrentSubcontra
        End Get
        Set(value As Double)
            _CurrentSubcontra = value
        End Set
    End Property

    Public Property ExpectedCost As Double
        Get
            Return _ExpectedCost
        End Get
        Set(value As Double)
            _ExpectedCost = value
        End Set
    End Property

    Public Property StandardCost As Double
        Get
            Return _StandardCost
        End Get
        Set(value As Double)
            _StandardCost = value
        End Set
    End Property

    Public Property StandardLabour As Double
        Get
            Return _StandardLabour
        End Get
        Set(value As Double)
            _StandardLabour = value
        End Set
    End Property

    Public Property StandardMaterial As Double
        Get
            Return _StandardMaterial
        End Get
        Set(value As Double)
            _StandardMaterial = value
        End Set
    End Property

    Public Property StandardOverhead As Double
        Get
            Return _StandardOverhead
        End Get
        Set(value As Double)
            _StandardOverhead = value
        End Set
    End Property

    ''' <summary>
    ''' The property keeps the spelling StandardSsubcontra, so any code that refers to it by name
    ''' must use that exact spelling.
    ''' </summary>
    Public Property StandardSsubcontra As Double
        Get
            Return _StandardSsubcontra
        End Get
        Set(value As Double)
            _StandardSsubcontra = value
        End Set
    End Property

    Public Property AdjustOnOrderQty As Double
        Get
            Return _AdjustOnOrderQty
        End Get
        Set(value As Double)
            _AdjustOnOrderQty = value
        End Set
    End Property

    Public Property PhysicalQty As Double
        Get
            Return _PhysicalQty
        End Get
        Set(value As Double)
            _PhysicalQty = value
        End Set
    End Property

    Public Property LastSupplier As String
        Get
            Return _LastSupplier
        End Get
        Set(value As String)
            _LastSupplier = value
        End Set
    End Property

    Public Property BatchTraceability As String
        Get
            Return _BatchTraceability
        End Get
        Set(value As String)
            _BatchTraceability = value
        End Set
    End Property

    Public Property PurchaseKey As String
        Get
            Return _PurchaseKey
        End Get
        Set(value As String)
            _PurchaseKey = value
        End Set
    End Property
    Public Property Unit As String
        Get
            Return _Unit
        End Get
        Set(value As String)
            _Unit = value
        End Set
    End Property

    Public Property SerialNumbers As String
        Get
            Return _SerialNumbers
        End Get
        Set(value As String)
            _SerialNumbers = value
        End Set
    End Property

    ''' <summary>
    ''' Weight is a bare Double with no unit stored alongside it.
    ''' </summary>
    Public Property Weight As Double
        Get
            Return _Weight
        End Get
        Set(value As Double)
            _Weight = value
        End Set
    End Property

    Public Property PricingDiscount As String
        Get
            Return _PricingDiscount
        End Get
        Set(value As String)
            _PricingDiscount = value
        End Set
    End Property

    Public Property QtyDecimalPlaces As String
        Get
            Return _QtyDecimalPlaces
        End Get
        Set(value As String)
            _QtyDecimalPlaces = value
        End Set
    End Property

    Public Property StockVatType As String
        Get
            Return _StockVatType
        End Get
        Set(value As String)
            _StockVatType = value
        End Set
    End Property

    Public Property PurchaseUnit As String
        Get
            Return _PurchaseUnit
        End Get
        Set(value As String)
            _PurchaseUnit = value
        End Set
    End Property

    Public Property Alpha As String
        Get
            Return _Alpha
        End Get
        Set(value As String)
            _Alpha = value
        End Set
    End Property

    Public Property DrawingNumber As String
        Get
            Return _DrawingNumber
        End Get
        Set(value As String)
            _DrawingNumber = value
        End Set
    End Property


End Class
