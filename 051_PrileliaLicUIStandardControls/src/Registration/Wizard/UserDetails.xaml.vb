' Code-behind for a registration wizard screen that edits the user's name, email subscription and
' terminal/Citrix flag. OnNavigate copies the user info from RegWizard.Model into a
' UserDetailsViewModel used as the DataContext. Button_Click copies the edited values back, saves
' them with SaveUserInfo and moves to AuthSelect, while other handlers go to WelcomeScreen or
' close the wizard. RegWizard must be assigned before OnNavigate or any handler runs, because each
' one dereferences it.
Imports System.Windows

Namespace Registration.Wizard
    ''' <summary>
    ''' Interaction logic for UserDetails.xaml
    ''' </summary>
    Friend Class UserDetails
        Implements IWizardScreen

        Private ReadOnly _viewModel As UserDetailsViewModel

        Public Sub New()

            ' This call is required by the designer.
            InitializeComponent()
            _viewModel = New UserDetailsViewModel()
            DataContext = _viewModel
            ' Add any initialization after the InitializeComponent() call.

        End Sub

        Public Property RegWizard As RegistrationWizard Implements IWizardScreen.RegWizard

        Private Sub Button_Click_2(sender As Object, e As RoutedEventArgs)
            RegWizard.Close()
        End Sub

        ''' <summary>
        ''' IsTerminalCitrix is not loaded here, so the view model keeps its previous value, which
        ''' is False on first use.
        ''' </summary>
        Public Overloads Sub OnNavigate() Implements IWizardScreen.OnNavigate
            Dim userInfo = RegWizard.Model.GetUserInfo()
            _viewModel.FirstName = userInfo.FirstName
            _viewModel.LastName = userInfo.LastName
            _viewModel.Subscribe = userInfo.SubscribeToEmails
            _viewModel.Email = userInfo.Email
        End Sub

        Public Overloads Async Function OnNavigateAsync() As Task Implements IWizardScreen.OnNavigateAsync
            Await Task.FromResult(True)
        End Function

        Private Async Sub Button_Click(sender As Object, e As RoutedEventArgs)
            Dim ui = RegWizard.Model.GetUserInfo()
            ui.FirstName = _viewModel.FirstName
            ui.LastName = _viewModel.LastName
            ui.SubscribeToEmails = _viewModel.Subscribe
            ' When Subscribe is off, the stored Email is left unchanged rather than cleared.
            If _viewModel.Subscribe Then ui.Email = _viewModel.Email
            ui.IsTerminalCitrix = _viewModel.IsTerminalCitrix
            RegWizard.Model.SaveUserInfo(ui)
            Await Me.RegWizard.Navigate(Of AuthSelect)()
        End Sub

        Private Async Sub Button_Click_1(sender As Object, e As RoutedEventArgs)
            Await RegWizard.Navigate(Of WelcomeScreen)()
        End Sub
    End Class
End Namespace
