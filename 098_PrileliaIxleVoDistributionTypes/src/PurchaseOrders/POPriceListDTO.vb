' Carries one purchase price-list entry: the list, supplier, product and customer it applies to,
' its unit and currency terms, the current and new price, and the period the price covers.
' Attached price details live in a child list that is created on first read. Apart from that lazy
' list, every property is a direct get/set over its own field. The empty constructor sets nothing,
' so strings start as Nothing, numbers at 0, IncludesVAT at False and both dates at Date.MinValue.
Imports Prilelia.DTO.Base
Imports System.Xml.Serialization
Imports Prilelia.DTO.Base.Core
Imports Prilelia.DTO.Base.Attributes


Namespace PurchaseOrders

    ''' <summary>
    ''' Has no Inherits clause, so unlike the BoughtItem-based types it carries only the members
    ''' declared here.
    ''' </summary>
    Public Class POPriceListDTO

        Private _PriceList As String
        Private _Supplier As String
        Private _Description As String
        Private _Product As String
        ''' <summary>
        ''' Backing list for POPriceDetails; it stays Nothing until that getter first runs.
        ''' </summary>
        Private _POPriceDetails As List(Of POPriceDetailDTO)
        Private _UnitCode As String
        ''' <summary>
        ''' No per-unit figure is derived from Price and UnitQtyPerPrice here; both are returned
        ''' exactly as set.
        ''' </summary>
        Private _UnitQtyPerPrice As Double
        Private _UnitCodeGroup As String
        Private _IncludesVAT As Boolean
        Private _CurrencyCode As String
        Private _CustomerCode As String
        Private _price As Double
        ''' <summary>
        ''' NewPrice is held beside Price rather than replacing it, so both values are available
        ''' together, and setting one never changes the other.
        ''' </summary>
        Private _newprice As Double
        ''' <summary>
        ''' The start and end dates are not compared with each other; an end date before the start
        ''' date is stored as given.
        ''' </summary>
        Private _priceStartDate As Date
        Private _priceEndDate As Date
        Private _sequenceNumber As String

        Public Sub New()

        End Sub

        Public Property PriceList() As String
            Get
                Return _PriceList
            End Get
            Set(ByVal value As String)
                _PriceList = value
            End Set
        End Property

        Public Property Supplier() As String
            Get
                Return _Supplier
            End Get
            Set(ByVal value As String)
                _Supplier = value
            End Set
        End Property

        Public Property Description() As String
            Get
                Return _Description
            End Get
            Set(ByVal value As String)
                _Description = value
            End Set
        End Property

        Public Property Product() As String
            Get
                Return _Product
            End Get
            Set(ByVal value As String)
                _Product = value
            End Set
        End Property

        ''' <summary>
        ''' Read-only, so callers never swap the list; they add or remove POPriceDetailDTO items on
        ''' the instance returned. The Nothing check creates an empty list on the first read, so the
        ''' property never returns Nothing and every read returns the same list object.
        ''' </summary>
        Public ReadOnly Property POPriceDetails() As List(Of POPriceDetailDTO)
            Get
                If _POPriceDetails Is Nothing Then
                    _POPriceDetails = New List(Of POPriceDetailDTO)
                End If
                Return _POPriceDetails
            End Get
        End Property

        Public Property UnitCode As String
            Get
                Return _UnitCode
            End Get
            Set(value As String)
                _UnitCode = value
            End Set
        End Property

        Public Property UnitQtyPerPrice As Double
            Get
                Return _UnitQtyPerPrice
            End Get
            Set(value As Double)
                _UnitQtyPerPrice = value
            End Set
        End Property

        Public Property UnitCodeGroup As String
            Get
                Return _UnitCodeGroup
            End Get
            Set(value As String)
                _UnitCodeGroup = value
            End Set
        End Property

        Public Property IncludesVAT As Boolean
            Get
                Return _IncludesVAT
            End Get
            Set(value As Boolean)
                _IncludesVAT = value
            End Set
        End Property

        Public Property CurrencyCode As String
            Get
                Return _CurrencyCode
            End Get
            Set(value As String)
                _CurrencyCode = value
            End Set
        End Property

        Public Property CustomerCode As String
            Get
                Return _CustomerCode
            End Get
            Set(value As String)
                _CustomerCode = value
            End Set
        End Property

        Public Property Price As Double
            Get
                Return _price
            End Get
            Set(ByVal value As Double)
                _price = value
            End Set
        End Property

        Public Property NewPrice As Double
            Get
                Return _newprice
            End Get
            Set(value As Double)
                _newprice = value
            End Set
        End Property

        Public Property PriceStartDate As Date
            Get
                Return _priceStartDate
            End Get
            Set(value As Date)
                _priceStartDate = value
            End Set
        End Property

        Public Property PriceEndDate As Date
            Get
                Return _priceEndDate
            End Get
            Set(value As Date)
                _priceEndDate = value
            End Set
        End Property

        ''' <summary>
        ''' The property is spelled Sequencenumber with a lower-case n, while its field is
        ''' _sequenceNumber. Code that binds by property name must use the property's spelling, and
        ''' since the value is a string, any ordering by it compares text.
        ''' </summary>
        Public Property Sequencenumber As String
            Get
                Return _sequenceNumber
            End Get
            Set(value As String)
                _sequenceNumber = value
            End Set
        End Property

    End Class

End Namespace
