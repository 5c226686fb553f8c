Imports System.Xml.Serialization
Imports Prilelia.DTO.Base

Public Class ItemCosts

#Region "Public Members"

    ''' <summary>
    ''' The actual value used for the item when required against an order item
    ''' </summary>
    ''' <remarks>Standard unless expected or current has been set</remarks>
    Public ReadOnly Property Current() As StockCostBreakdown
        Get
            ' Created on first read so callers never get Nothing. The same instance is kept,
            ' so changes made through the returned object stay on this item.
            If _Current Is Nothing Then _Current = New StockCostBreakdown
            Return _Current
        End Get
    End Property
    Private _Current As StockCostBreakdown

    ''' <summary>
    ''' The items freeze cost (if present - otherwise the same as theitems entered cost)
    ''' </summary>
    Public ReadOnly Property Standard() As StockCostBreakdown
        Get
            If _Standard Is Nothing Then _Standard = New StockCostBreakdown
            Return _Standard
        End Get
    End Property
    Private _Standard As StockCostBreakdown

    ''' <summary>
    ''' The items most recent purchase/adjusted cost
    ''' </summary>
    Public ReadOnly Property Expected() As StockCostBreakdown
        Get
            If _Expected Is Nothing Then _Expected = New StockCostBreakdown
            Return _Expected
        End Get
    End Property
    Private _Expected As StockCostBreakdown

    Public Property CostMode() As CostModeEnum
        Get
            Return _CostMode
        End Get
        Set(ByVal value As CostModeEnum)
            _CostMode = value
        End Set
    End Property
    ''' <summary>
    ''' An unset field holds 0, which is Standard, so a new ItemCosts shows Standard costs.
    ''' </summary>
    Private _CostMode As ItemCosts.CostModeEnum


    ''' <summary>
    ''' Resolve the correct costs to be displayed to the user
    ''' </summary>
    ''' <remarks>(defaults to standard)</remarks>
    Public ReadOnly Property Costs() As StockCostBreakdown
        Get
            ' Any other value, such as a number cast to the enum with no matching member,
            ' falls back to Standard. A new mode needs its own case here.
            Select Case CostMode
                Case CostModeEnum.Standard : Return Standard
                Case CostModeEnum.Current : Return Current
                Case CostModeEnum.Expected : Return Expected
                Case Else : Return Standard
            End Select
        End Get
    End Property

#End Region

#Region "Modes"

    ''' <summary>
    ''' Standard must stay 0 because it is the default value of an unset CostMode.
    ''' </summary>
    Public Enum CostModeEnum

        ''' <summary>
        ''' Defined by items costing difned withahn the cost bands distribution setup
        ''' </summary>
        Standard = 0

        ''' <summary>
        ''' The actual costs for the item taken from the most recent stock receipt/adjustent
        ''' </summary>
        Current = 1

        ''' <summary>
        ''' Sage expected value for items no longer active within the warehouse ((i.e. physically not available but financally valued)
        ''' </summary>
        Expected = 2

        ''' <summary>
        ''' The latest purchase or adjustment cost, the same as Current.
        ''' </summary>
        External = Current

    End Enum

#End Region

#Region "Public Methods"

    Public Sub Reset()

    End Sub

    Public Sub CopyFrom(ByRef oSource As ItemCosts)
        With oSource
            ' The values are copied into this item's own breakdowns, so later edits to either
            ' item do not affect the other. Reading the source properties creates its
            ' breakdowns if they are absent.
            Me.Standard.CopyFrom(.Standard)
            Me.Current.CopyFrom(.Current)
            Me.Expected.CopyFrom(.Expected)
            Me.CostMode = .CostMode
        End With
    End Sub

#End Region

End Class

''' <summary>
''' Total is stored exactly as given and is never summed from the other four figures in this
''' class.
''' </summary>
Public Class StockCostBreakdown

#Region "Constructors"

    Public Sub New()

    End Sub

    ''' <summary>
    ''' Total is the last argument here, although it is the first property below.
    ''' </summary>
    Public Sub New(ByVal material As Double, ByVal overhead As Double, ByVal labour As Double, ByVal subContract As Double, ByVal total As Double)
        _material = material
        _overhead = overhead
        _labour = labour
        _subContract = subContract
        _total = total
    End Sub

#End Region

#Region "Public Members"

    Public Property Total() As Double
        Get
            Return _total
        End Get
        Set(ByVal value As Double)
            _total = value
        End Set
    End Property
    Private _total As Double

    Public Property Material() As Double
        Get
            Return _material
        End Get
        Set(ByVal value As Double)
            _material = value
        End Set
    End Property
    Private _material As Double


    Public Property Overhead() As Double
        Get
            Return _overhead
        End Get
        Set(ByVal value As Double)
            _overhead = value
        End Set
    End Property
    Private _overhead As Double

    Public Property Labour() As Double
        Get
            Return _labour
        End Get
        Set(ByVal value As Double)
            _labour = value
        End Set
    End Property
    Private _labour As Double


    Public Property SubContract() As Double
        Get
            Return _subContract
        End Get
        Set(ByVal value As Double)
            _subContract = value
        End Set
    End Property
    Private _subContract As Double

#End Region

#Region "Public Methods"

    ''' <summary>
    ''' Zeroes the figures in place, so references already taken through ItemCosts also see the
    ''' zeros.
    ''' </summary>
    Public Sub Reset()
        _total = 0
        _material = 0
        _overhead = 0
        _labour = 0
        _subContract = 0
    End Sub

    Public Sub CopyFrom(ByRef oSource As StockCostBreakdown)
        With oSource
            ' Only values are copied. Both instances remain separate afterwards.
            Me._total = .Total
            Me._material = .Material
            Me._overhead = .Overhead
            Me._labour = .Labour
            Me._subContract = .SubContract
        End With
    End Sub

#End Region

End Class
