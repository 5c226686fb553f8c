' Supplies the sales-ledger settings for a document-layout browse. The constructor passes the
' "SalesLedger" key and the services to the base browse. The two overridden properties give the
' window caption and the eSalesLedger document type that the base class reads.
Option Explicit On
Option Strict On

Imports Prilelia.Excelerator.Sage200.Finance.BaseBrowses
Imports Prilelia.Sage200.Finance.Types
Imports Prilelia.Sage200.Finance.Types.Browse
Imports Prilelia.DTO.Base.Interfaces


Namespace Prilelia.Excelerator.Sage200.SalesInvoice.Browses
Public Class SalesLedgerLayoutBrowse
    Inherits DocumentLayoutBaseBrowse

    Public Sub New(ByVal services As IBrowseServicesServer, ByVal settingsService As ISettingsService)
        MyBase.New(services, settingsService, "SalesLedger")
    End Sub

    Protected Overrides ReadOnly Property FormCaption() As String
        Get
            Return "Sales Ledger Layouts"
        End Get
    End Property

    Protected Overrides ReadOnly Property DocumentType() As DocumentTypeEnum
        Get
            Return DocumentTypeEnum.eSalesLedger
        End Get
    End Property

End Class
End Namespace
