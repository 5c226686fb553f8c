' Lists document types for the invoice toolbar by returning whatever
' LedgerInvoiceAPI.GetDocumentTypes gives.
Imports Prilelia.Excelerator.Sage200.Browses
Imports Prilelia.Sage200.Finance.Types
Imports Prilelia.Sage200.Finance.Server.Types


Namespace Prilelia.Excelerator.Sage200.Finance.Browses.Ledger
    ''' <summary>
    ''' Document type browse used by the invoice toolbar
    ''' </summary>
    Public Class DocumentTypes(Of T As LedgerDTO)
        Inherits Prilelia.Excelerator.Sage200.Browses.CodeAndNameItemsSelectNameBrowse
#Region "Properties"
        Public Property LedgerInvoiceAPI As ILedgerInvoiceAPI(Of T)
#End Region
        Public Sub New()
            ' These settings give the singular and plural labels shown for this browse.
            MyBase.New(New CodeAndNameBrowseDTO(False, True, "", "Document Type", "Document Types"))
        End Sub
        ''' <summary>
        ''' LedgerInvoiceAPI must be assigned before this runs, since it is called without a check.
        ''' </summary>
        Protected Overrides Function GetData() As System.Collections.Generic.IList(Of Prilelia.DTO.Base.CodeAndNameDTO)
            Return LedgerInvoiceAPI.GetDocumentTypes
        End Function
    End Class

End Namespace
