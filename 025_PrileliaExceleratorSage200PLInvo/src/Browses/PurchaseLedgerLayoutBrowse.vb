' Provides the purchase ledger form of the document layout browse. It passes the services, the
' settings service and the key "PurchaseLedger" to the base, and overrides only the caption and
' the document type.
Imports Prilelia.Excelerator.Sage200.Finance
Imports Prilelia.Sage200.Finance.Types
Imports Prilelia.Sage200.Finance.Types.Browse
Imports Prilelia.DTO.Base.Interfaces

Namespace Prilelia.Excelerator.Sage200.PLInvoice.Browses
Public Class PurchaseLedgerLayoutBrowse

    Inherits Excelerator.Sage200.Finance.BaseBrowses.DocumentLayoutBaseBrowse

    Public Sub New(ByVal services As IBrowseServicesServer, ByVal settingsService As ISettingsService)
        MyBase.New(services, settingsService, "PurchaseLedger")
    End Sub

#Region " Overrides "

    Protected Overrides ReadOnly Property FormCaption() As String
        Get
            Return "PurchaseLedger Layouts"
        End Get
    End Property

    Protected Overrides ReadOnly Property DocumentType() As DocumentTypeEnum
        Get
            ' The base browse reads this value to decide which document type's layouts it deals
            ' with.
            Return DocumentTypeEnum.PurchaseLedger
        End Get
    End Property

#End Region
End Class
End Namespace
