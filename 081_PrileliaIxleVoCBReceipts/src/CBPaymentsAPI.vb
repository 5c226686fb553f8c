' Cash-book payments variant of the receipts API, choosing its licence by the IsExcelerator flag
' and naming its item audit event.
Imports Prilelia.API.Framework.Licence

Public Class CBPaymentsAPI
  Inherits CBReceiptsAPI

  Protected Overrides Function LicenceServiceFactory() As LicenceService
    If IsExcelerator Then
      Return New CBPaymentsExLicence
    Else
      Return New CBPaymentsLicence
    End If
  End Function

  Protected Overrides ReadOnly Property AuditItemSaveEvent As String
    Get
      Return "CB Payment Created"
    End Get
  End Property

End Class
