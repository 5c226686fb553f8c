Imports System.Windows
Imports Prilelia.Lic.UI.Standard.Types

Namespace Registration.Wizard
''' <summary>
''' The registration window: shows one wizard page at a time over the registration model.
''' </summary>
Public Class RegistrationWizard
    Inherits Window

    Public Sub New(model As IRegistrationModel)
        Me.Model = model
        Title = "Prilelia Registration Wizard"
        SizeToContent = SizeToContent.WidthAndHeight
        WindowStartupLocation = WindowStartupLocation.CenterScreen
    End Sub

    Public ReadOnly Property Model As IRegistrationModel

    Friend Async Function Navigate(Of TScreen As {FrameworkElement, IWizardScreen, New})() As Task
        Dim screen As New TScreen With {.RegWizard = Me}
        screen.OnNavigate()
        Content = screen
        Await screen.OnNavigateAsync()
    End Function
End Class
End Namespace
