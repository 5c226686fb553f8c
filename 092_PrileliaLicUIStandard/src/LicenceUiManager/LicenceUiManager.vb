' Holds a licence manager and two view models, and opens the registration or summary view by
' handing the matching model to a launcher created in the constructor. The models arrive from
' outside, so any linking between them must be done before either view is launched.
Imports Prilelia.Lic.Api.NonEnterprise.LicenceManager
Imports Prilelia.Lic.UI.Standard.Controls.Registration
Imports Prilelia.Lic.UI.Standard.Controls.Summary
Imports Prilelia.Lic.UI.Standard.Types

Namespace LicenceUiManager
Public Class LicenceUiManager
    Implements ILicenceUiManager
    Private ReadOnly _summaryModel As ISummaryModel
    Private ReadOnly _registrationModel As IRegistrationModel
    Private _LicenceManager As ILicenceManager
    Private ReadOnly _registrationLauncher As RegistrationLauncher
    Private ReadOnly _summaryLauncher As SummaryLauncher

    ''' <summary>
    ''' The launchers are created here rather than passed in, so each manager owns its own pair.
    ''' </summary>
    Public Sub New(licenceManager As ILicenceManager, summaryModel As ISummaryModel, registrationModel As IRegistrationModel)

        _summaryModel = summaryModel
        _registrationModel = registrationModel
        _LicenceManager = licenceManager
        _summaryLauncher = New SummaryLauncher()
        _registrationLauncher = New RegistrationLauncher()
    End Sub

    Public ReadOnly Property LicenceManager As ILicenceManager Implements ILicenceUiManager.LicenceManager
        Get
            Return _LicenceManager
        End Get
    End Property

    Public Sub LaunchRegistration() Implements ILicenceUiManager.LaunchRegistration
        _registrationLauncher.Launch(_registrationModel)
    End Sub

    ''' <summary>
    ''' The result comes straight from the summary launcher, which defines its meaning.
    ''' </summary>
    Public Function LaunchSummary() As Boolean Implements ILicenceUiManager.LaunchSummary
        Return _summaryLauncher.Launch(_summaryModel)
    End Function
End Class
End Namespace
