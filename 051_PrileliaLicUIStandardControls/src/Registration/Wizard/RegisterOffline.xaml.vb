Imports System.Windows
Imports Prilelia.Lic.UI.Standard.Controls.Common

Namespace Registration.Wizard
''' <summary>
''' The wizard's offline activation page; an accepted licence ends the wizard and shows the
''' licences.
''' </summary>
Friend Class RegisterOffline
    Implements IWizardScreen

    ''' <summary>
    ''' Built anew on every navigation, around the model's offline activation model, and bound as
    ''' the page's DataContext.
    ''' </summary>
    Private _viewModel As RegisterOfflineViewModel

    Public Property RegWizard As RegistrationWizard Implements IWizardScreen.RegWizard

    ''' <summary>
    ''' This must run before OnNavigateAsync, because Reset needs _viewModel. Navigate calls the two
    ''' in that order.
    ''' </summary>
    Public Sub OnNavigate() Implements IWizardScreen.OnNavigate
        _viewModel = New RegisterOfflineViewModel(New OfflineActivationViewModel(RegWizard.Model.OfflineActivationModel))
        DataContext = _viewModel
        ' An accepted licence closes the wizard and then opens the licence list.
        AddHandler _viewModel.OfflineVm.LicenceAccepted,
            Sub()
                RegWizard.Close()
                RegWizard.Model.ViewLicences()
            End Sub
    End Sub

    Public Async Function OnNavigateAsync() As Task Implements IWizardScreen.OnNavigateAsync
        Await _viewModel.OfflineVm.Reset()
    End Function

    ''' <summary>
    ''' AuthSelect is created fresh, so its OnNavigate subscribes to the model again.
    ''' </summary>
    Private Async Sub Back_OnClick(sender As Object, e As RoutedEventArgs)
        Await RegWizard.Navigate(Of AuthSelect)()
    End Sub

    Private Sub Cancel_OnClick(sender As Object, e As RoutedEventArgs)
        RegWizard.Close()
    End Sub
End Class
End Namespace
