' Browse arguments that carry the requested field names plus a list of invoice fetch DTOs naming
' which invoices to retrieve.
Imports Prilelia.DTO.Base.Models
Imports Prilelia.Sage200.Finance.Server.Types
Imports Prilelia.Sage200.Finance.Server.Types.PurchaseOrder.PurchaseInvoices
Imports Prilelia.Sage200.Finance.Server.Types.SalesOrder.Header

Namespace Browse
    Public Class InvoiceDataServiceArgs
        Inherits BrowseGetDataArgs

        Dim _GetTheseInvoices As List(Of InvoiceFetchDTO)

        ''' <summary>
        ''' This is the only constructor, so a field list must always be supplied. GetTheseInvoices
        ''' stays Nothing until a caller assigns it.
        ''' </summary>
        Public Sub New(getTheseFields As IEnumerable(Of String))
            MyBase.New(getTheseFields)
        End Sub

        Property GetTheseInvoices() As List(Of InvoiceFetchDTO)
            Get
                Return _GetTheseInvoices
            End Get
            Set(value As List(Of InvoiceFetchDTO))
                _GetTheseInvoices = value
            End Set
        End Property

    End Class
End Namespace
