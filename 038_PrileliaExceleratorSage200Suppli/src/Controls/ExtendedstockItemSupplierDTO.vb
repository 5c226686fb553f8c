' Presents one stock item's supplier link as a grid row with a tick box, for the price list
' deletion screen. It derives from StockItemSupplierDTO so it can stand wherever that type is
' expected, but every overridden property reads from a separate wrapped instance rather than from
' the base object's own state. IsSelected is the only value stored here and the only one that can
' change through this class.
Imports System.Runtime.Serialization
Imports Prilelia.Sage200.Finance.Server.Types

Namespace Prilelia.Excelerator.Sage200.SupplierPriceList.Controls
<DataContract()>
Public Class ExtendedstockItemSupplierDTO
    Inherits StockItemSupplierDTO


    ''' <summary>
    ''' Every overridden getter returns its value from this record; those getters do not use the
    ''' inherited base state of this object.
    ''' </summary>
    Dim _stockItemSupplierDTO As StockItemSupplierDTO
    ''' <summary>
    ''' The Object argument is converted to StockItemSupplierDTO on assignment, so an incompatible
    ''' value throws here, and Nothing makes every overridden getter throw later.
    ''' </summary>
    Sub New(ByVal stockItemSupplierDTO As Object)


        _stockItemSupplierDTO = stockItemSupplierDTO

    End Sub


    Private _IsSelected As Boolean
    ''' <summary>
    ''' Bound to the row's tick box. The deletion control counts the rows where this is True and
    ''' sends only their stock codes for deletion.
    ''' </summary>
    Property IsSelected As Boolean
        Get
            Return _IsSelected
        End Get
        Set(ByVal value As Boolean)
            _IsSelected = value
        End Set
    End Property

    ''' <summary>
    ''' Each overridden setter below is empty, so an assignment is dropped and the next get still
    ''' returns the wrapped record's value.
    ''' </summary>
    Public Overrides Property Supplier As String
        Get
            Return _stockItemSupplierDTO.Supplier
        End Get
        Set(value As String)

        End Set
    End Property

    Public Overrides Property AccountName As String
        Get
            Return _stockItemSupplierDTO.AccountName
        End Get
        Set(value As String)

        End Set
    End Property

    ''' <summary>
    ''' The deletion control builds its delete request from this code, one StockItemFetchDTO per
    ''' ticked row.
    ''' </summary>
    Public Overrides Property StockItemCode As String
        Get
            Return _stockItemSupplierDTO.StockItemCode
        End Get
        Set(value As String)

        End Set
    End Property

    Public Overrides Property StockName As String
        Get
            Return _stockItemSupplierDTO.StockName
        End Get
        Set(value As String)

        End Set
    End Property

    Public Overrides Property SupplierStockCode As String
        Get
            Return _stockItemSupplierDTO.SupplierStockCode
        End Get
        Set(value As String)

        End Set
    End Property

    ''' <summary>
    ''' Nullable values pass through unchanged, so a missing lead time in the wrapped record reads
    ''' back as Nothing rather than zero.
    ''' </summary>
    Public Overrides Property LeadTime As Nullable(Of Decimal)
        Get
            Return _stockItemSupplierDTO.LeadTime
        End Get
        Set(value As Nullable(Of Decimal))

        End Set
    End Property

    Public Overrides Property UsualOrderQuantity As Nullable(Of Decimal)
        Get
            Return _stockItemSupplierDTO.UsualOrderQuantity
        End Get
        Set(value As Nullable(Of Decimal))

        End Set
    End Property

    Public Overrides Property MinimumOrderQuantity As Nullable(Of Decimal)
        Get
            Return _stockItemSupplierDTO.MinimumOrderQuantity
        End Get
        Set(value As Nullable(Of Decimal))

        End Set
    End Property



    Public Overrides Property ListPrice As Nullable(Of Decimal)
        Get
            Return _stockItemSupplierDTO.ListPrice
        End Get
        Set(value As Nullable(Of Decimal))

        End Set
    End Property

    Public Overrides Property ListPriceExpiryDate As Nullable(Of Date)
        Get
            Return _stockItemSupplierDTO.ListPriceExpiryDate
        End Get
        Set(value As Nullable(Of Date))

        End Set
    End Property

    Public Overrides Property PriceSource As String
        Get
            Return _stockItemSupplierDTO.PriceSource
        End Get
        Set(value As String)

        End Set
    End Property

    Public Overrides Property LastOrderPrice As Nullable(Of Decimal)
        Get
            Return _stockItemSupplierDTO.LastOrderPrice
        End Get
        Set(value As Nullable(Of Decimal))

        End Set
    End Property

    Public Overrides Property LandedCost As String
        Get
            Return _stockItemSupplierDTO.LandedCost
        End Get
        Set(value As String)

        End Set
    End Property

    Public Overrides Property LandedCostsPercentage As Nullable(Of Decimal)
        Get
            Return _stockItemSupplierDTO.LandedCostsPercentage
        End Get
        Set(value As Nullable(Of Decimal))

        End Set
    End Property

    Public Overrides Property LandedCostsValue As Nullable(Of Decimal)
        Get
            Return _stockItemSupplierDTO.LandedCostsValue
        End Get
        Set(value As Nullable(Of Decimal))

        End Set
    End Property


End Class

End Namespace
