' Contract for exposing a licence manager and opening the registration and summary views.
Imports Prilelia.Lic.Api.NonEnterprise.LicenceManager

Namespace LicenceUiManager
Public Interface ILicenceUiManager
    ReadOnly Property LicenceManager As ILicenceManager
    Sub LaunchRegistration()
    Function LaunchSummary() As Boolean
End Interface
End Namespace
