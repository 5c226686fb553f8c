Imports Prilelia.Excelerator.Authentication.Forms
Imports Prilelia.Excelerator.Authentication.Interfaces
Imports Prilelia.IP.Types

Namespace Core

    ''' <summary>
    ''' Shows the sign-in dialog; the handler receives what the user entered.
    ''' </summary>
    Public Class AuthenticationUIProvider
        Implements IAuthenticationUIProvider

        ''' <summary>
        ''' The caller's flag arrives as useWindowsAuthenticaton and goes to the dialog unchanged.
        ''' The handler receives the result, and this method returns Nothing.
        ''' </summary>
        Public Function ShowLogin(useWindowsAuthenticaton As Boolean, userName As String, companies As IEnumerable(Of PrileliaCompanyInterface), displayName As String, handler As ResultHandler) As Object Implements IAuthenticationUIProvider.ShowLogin
            ' The dialog is disposed as soon as its ShowLogin returns.
            Using login = New EnterpriseLogin()
                login.ShowLogin(useWindowsAuthenticaton, userName, companies, displayName, handler)
            End Using
            Return Nothing
        End Function

        Public Function ShowOptions() As Boolean Implements IAuthenticationUIProvider.ShowOptions
            Using settings = New GeneralSettings()
                ' True only when the settings dialog closes with OK.
                Return settings.ShowDialog() = DialogResult.OK
            End Using
        End Function

    End Class

End Namespace
