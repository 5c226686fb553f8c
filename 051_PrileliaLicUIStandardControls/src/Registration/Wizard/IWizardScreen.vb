Namespace Registration.Wizard
''' <summary>
''' A page of the registration wizard. The wizard sets RegWizard, then calls OnNavigate and
''' awaits OnNavigateAsync each time it shows the page.
''' </summary>
Friend Interface IWizardScreen
    Property RegWizard As RegistrationWizard
    Sub OnNavigate()
    Function OnNavigateAsync() As Task
End Interface
End Namespace
