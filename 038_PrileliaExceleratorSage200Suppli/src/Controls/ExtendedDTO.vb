' Wraps a supplier browse record so a grid row can carry a tick-box state. Reference, short name,
' account name and balance are read from the wrapped record on each get, and IsSelected is the
' only state held here.
Imports Prilelia.Sage200.Finance.Server.Types

Namespace Prilelia.Excelerator.Sage200.SupplierPriceList.Controls
Public Class ExtendedDTO

    Private _supplierDTO As SupplierBrowseDTO
    ''' <summary>
    ''' The Object argument is converted to SupplierBrowseDTO on assignment, so a value that cannot
    ''' convert throws here.
    ''' </summary>
    Sub New(ByVal supplierDTO As Object)

        _supplierDTO = supplierDTO

    End Sub

    Private _IsSelected As Boolean
    Property IsSelected As Boolean
        Get
            Return _IsSelected
        End Get
        Set(ByVal value As Boolean)
            _IsSelected = value
        End Set
    End Property
    ''' <summary>
    ''' Assignments are dropped, and reads always come from the wrapped record.
    ''' </summary>
    Property Reference As String
        Get
            Return (_supplierDTO.AccountReference)

        End Get
        Set(ByVal value As String)

        End Set
    End Property
    Property SHortName As String
        Get
            Return _supplierDTO.ShortName
        End Get
        Set(ByVal value As String)

        End Set
    End Property

    Property AccountName As String
        Get
            Return _supplierDTO.AccountName
        End Get
        Set(ByVal value As String)

        End Set
    End Property

    Property Balance As Decimal
        Get
            Return _supplierDTO.Balance
        End Get
        Set(ByVal value As Decimal)

        End Set
    End Property

End Class
End Namespace
