Imports System.IO
Imports Prilelia.Lic.UI.Standard
Imports Prilelia.LicenceService.StandIn
Imports Prilelia.Licence.Online.Types
Imports Xunit

Namespace LicUIStandardLogic

    ''' <summary>
    ''' The registration wizard's and the licence summary's models, as LicenceUiManagerBuilder
    ''' joins them, against the licence service stand-in, which refuses everything.
    ''' </summary>
    Public Class WizardModelTests

        Private ReadOnly _builder As LicenceUiManagerBuilder

        Public Sub New()
            ' The service's ServiceUrl becomes the builder's licence service URL; the asserts
            ' below expect every call to it to be refused.
            Dim service = LicenceServiceStandIn.ForThisProcess()
            ' Each test runs on a new class instance and so gets its own empty temp folder, which
            ' the LicenceExists checks rely on.
            Dim folder = Path.Combine(Path.GetTempPath(), "lic-" & Guid.NewGuid().ToString("N"))
            _builder = New LicenceUiManagerBuilder(changeApiConfig:=Function(c)
                                                                         c.StorageFolder = folder
                                                                         c.LicenceServiceUrl = service.ServiceUrl
                                                                         Return c
                                                                     End Function)
            ' Build has to run before RegistrationModel, SummaryModel or LicenceManager are used.
            _builder.Build()
        End Sub

        <Fact>
        Public Async Function RegisteringOnlineFromTheWizardIsRefused() As Task
            Dim failure = Await _builder.RegistrationModel.FetchLicence("made-up-code", "google")

            ' FetchLicence returns the failure as text; it does not throw.
            Assert.StartsWith("Error registering this computer, contact your IT administrator or Prilelia." & Environment.NewLine & Environment.NewLine & "Details: ", failure)
            Assert.Contains("The licence service refused RegisterStandard", failure)
            Assert.False(_builder.LicenceManager.LicenceExists())
        End Function

        <Fact>
        Public Async Function TheSummaryShowsNoLicenceAndItsCheckInIsRefused() As Task
            Dim summary = _builder.SummaryModel.GetSummaries().Single()
            Assert.Equal(LicenceStatus.LicenceError, summary.Status)
            Assert.Equal("No valid licence was found. Have you registered your computer?", summary.Message)

            ' Unlike FetchLicence, CheckIn throws when refused.
            Dim refused = Await Assert.ThrowsAnyAsync(Of Exception)(Function() _builder.SummaryModel.CheckIn())
            Assert.Contains("The licence service refused CheckInStandard", refused.Message)
            Assert.False(_builder.SummaryModel.LicenceExists())
        End Function

        <Fact>
        Public Sub AMadeUpActivationCodeIsNotValidOffline()
            Dim offline = _builder.RegistrationModel.OfflineActivationModel

            Assert.False(offline.IsActivationCodeValid("<Prilelia_Activation_2014>made up</Prilelia_Activation_2014>"))
        End Sub

    End Class

End Namespace
