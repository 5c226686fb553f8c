Imports System.Windows

Namespace Registration.Wizard
''' <summary>
''' Registers this computer online: the browser sign-in (or the address it returned to, pasted)
''' gives the code that the licence service registers with. Offline activation is the
''' alternative, also where the sign-in can't listen on this machine.
''' </summary>
Friend Class AuthSelect
    Implements IWizardScreen

    ''' <summary>
    ''' The wizard that owns this page. Navigate sets it before OnNavigate runs, and every handler
    ''' below reaches the model through it.
    ''' </summary>
    Public Property RegWizard As RegistrationWizard Implements IWizardScreen.RegWizard

    Public Sub OnNavigate() Implements IWizardScreen.OnNavigate
        ' Both handlers stay on the model, which belongs to the wizard rather than to this page.
        ' That is why every way off the page (success, offline, back, cancel) calls Leave first.
        AddHandler RegWizard.Model.GotAuthToken, AddressOf GotAuthToken
        AddHandler RegWizard.Model.UseAlternativeMethod, AddressOf UseAlternativeMethod
    End Sub

    ''' <summary>
    ''' The page has nothing to load, so this task completes at once.
    ''' </summary>
    Public Async Function OnNavigateAsync() As Task Implements IWizardScreen.OnNavigateAsync
        Await Task.FromResult(True)
    End Function

    ''' <summary>
    ''' This must run before each navigation or close. Otherwise a later token or alternative-method
    ''' event from the model would still reach this replaced page.
    ''' </summary>
    Private Sub Leave()
        RemoveHandler RegWizard.Model.GotAuthToken, AddressOf GotAuthToken
        RemoveHandler RegWizard.Model.UseAlternativeMethod, AddressOf UseAlternativeMethod
    End Sub

    ''' <summary>
    ''' An exception from sign-in only shows its message, and the page stays open for another try.
    ''' FetchLicence returns Nothing on success or a message to show. Only success detaches, closes
    ''' the wizard and then shows the licences.
    ''' </summary>
    Private Async Sub GotAuthToken(authToken As String, tenant As String, reason As Exception)
        If reason IsNot Nothing Then
            Status.Text = reason.Message
            Return
        End If
        Status.Text = "Registering this computer..."
        Dim failure As String = Await RegWizard.Model.FetchLicence(authToken, tenant)
        If failure IsNot Nothing Then
            Status.Text = failure
            Return
        End If
        Leave()
        RegWizard.Close()
        RegWizard.Model.ViewLicences()
    End Sub

    Private Async Sub UseAlternativeMethod()
        Leave()
        Await RegWizard.Navigate(Of RegisterOffline)()
    End Sub

    Private Sub SignIn_OnClick(sender As Object, e As RoutedEventArgs)
        Status.Text = "Sign in through your browser."
        RegWizard.Model.ShowLoginForm()
    End Sub

    ''' <summary>
    ''' A malformed pasted address throws inside ProcessAuthenticationCode. Its message goes to
    ''' Status instead of out of the click handler.
    ''' </summary>
    Private Sub UseAddress_OnClick(sender As Object, e As RoutedEventArgs)
        Try
            RegWizard.Model.ProcessAuthenticationCode(ReturnAddress.Text)
        Catch ex As Exception
            Status.Text = ex.Message
        End Try
    End Sub

    Private Sub Offline_OnClick(sender As Object, e As RoutedEventArgs)
        UseAlternativeMethod()
    End Sub

    ''' <summary>
    ''' Detaches before going back, as every other exit does.
    ''' </summary>
    Private Async Sub Back_OnClick(sender As Object, e As RoutedEventArgs)
        Leave()
        Await RegWizard.Navigate(Of UserDetails)()
    End Sub

    Private Sub Cancel_OnClick(sender As Object, e As RoutedEventArgs)
        Leave()
        RegWizard.Close()
    End Sub
End Class
End Namespace
