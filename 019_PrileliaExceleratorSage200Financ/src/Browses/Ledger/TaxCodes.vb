Imports Prilelia.Excelerator.Sage200.Finance
Imports Prilelia.Sage200.Finance.Server.Types
Imports Prilelia.Sage200.Finance.Types


Namespace Prilelia.Excelerator.Sage200.Finance.Browses.Ledger
    ''' <summary>
    ''' This browse used for ledger (invoice) entry
    ''' </summary>
    Public Class TaxCodes(Of TDetail As LedgerDetailDTO, THeader As LedgerDTO)
        Inherits TaxCodesBrowseBaseGeneric(Of TDetail)
#Region "Properties"
        ''' <summary>
        ''' Must be assigned before the browse loads data.
        ''' </summary>
        Public Property LedgerInvoiceAPI As ILedgerInvoiceAPI(Of THeader)
#End Region
        ''' <summary>
        ''' Retrieves tax codes from the invoice API
        ''' </summary>
        Protected Overloads Overrides Function GetData() As System.Collections.Generic.IList(Of TaxCodeDTO)
            ' Only the data source is overridden here. Writing the chosen tax code is left to the
            ' base browse.
            Return LedgerInvoiceAPI.GetTaxCodes
        End Function


    End Class
End Namespace
