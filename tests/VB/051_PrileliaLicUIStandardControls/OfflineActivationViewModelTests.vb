Imports System.IO
Imports Prilelia.Lic.Api
Imports Prilelia.Lic.UI.Standard.Controls.Common
Imports Prilelia.Lic.UI.Standard.Logic
Imports Xunit

Namespace LicUIStandardControls

    ''' <summary>
    ''' The wizard's offline activation (a WPF page, so followed here through its view model).
    ''' </summary>
    Public Class OfflineActivationViewModelTests

        <Fact>
        Public Sub AMadeUpActivationCodeIsRefusedAndNothingIsWritten()
            ' A new folder means the manager starts with no stored licence.
            Dim folder = Path.Combine(Path.GetTempPath(), "lic-" & Guid.NewGuid().ToString("N"))
            Dim manager = New LicenceManagerBuilder(Function(c)
                                                        c.StorageFolder = folder
                                                        Return c
                                                    End Function).Build()
            ' The view model works through a model over the real manager, so Activate goes through
            ' its validation.
            Dim vm As New OfflineActivationViewModel(New OfflineActivationModel(manager))
            Dim accepted As Boolean
            ' accepted turns True only if the view model raises LicenceAccepted.
            AddHandler vm.LicenceAccepted, Sub() accepted = True

            vm.ActivationCode = "<Prilelia_Activation_2014>made up</Prilelia_Activation_2014>"
            ' A code that fails validation sets Message without raising LicenceAccepted, and the
            ' manager still reports no licence afterwards.
            vm.Activate()

            Assert.False(accepted)
            Assert.Equal("This activation code is not valid for this computer.", vm.Message)
            Assert.False(manager.LicenceExists())
        End Sub

    End Class

End Namespace
