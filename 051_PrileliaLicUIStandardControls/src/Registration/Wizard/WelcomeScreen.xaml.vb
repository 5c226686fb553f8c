' First wizard page: one button moves the owning RegistrationWizard to the UserDetails screen, the
' other closes the wizard, and neither navigation hook does any work.
Imports System.Windows
Imports Prilelia.lic.UI.Common
Imports Prilelia.Lic.UI.Standard.Controls.Summary
Imports Prilelia.Lic.UI.Standard.Types

Namespace Registration.Wizard

Friend Class WelcomeScreen
    Implements IWizardScreen

    ''' <summary>
    ''' The wizard must assign this before either button is clicked, since both handlers call
    ''' through it.
    ''' </summary>
    Public Property RegWizard As RegistrationWizard Implements IWizardScreen.RegWizard

    Private Async Sub Button_Click(sender As Object, e As RoutedEventArgs)
        Await RegWizard.Navigate(Of UserDetails)()
    End Sub

    Private Sub Button_Click_1(sender As Object, e As RoutedEventArgs)
        RegWizard.Close()
    End Sub

    Public Sub OnNavigate() Implements IWizardScreen.OnNavigate
    End Sub

    Public Async Function OnNavigateAsync() As Task Implements IWizardScreen.OnNavigateAsync
        ' Finishes at once, so the async hook meets the interface without doing anything.
        Await Task.FromResult(True)
    End Function
End Class

End Namespace
