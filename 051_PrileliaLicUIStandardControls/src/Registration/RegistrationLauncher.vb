Imports Prilelia.Lic.UI.Standard.Controls.Registration.Wizard
Imports Prilelia.Lic.UI.Standard.Types

Namespace Registration
''' <summary>
''' Opens the registration wizard at its welcome page and waits until it closes.
''' </summary>
Public Class RegistrationLauncher
    Public Sub Launch(model As IRegistrationModel)
        Dim wizard As New RegistrationWizard(model)
        wizard.Navigate(Of WelcomeScreen)().Wait()
        wizard.ShowDialog()
    End Sub
End Class
End Namespace
