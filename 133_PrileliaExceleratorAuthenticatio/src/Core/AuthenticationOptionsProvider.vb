Imports Prilelia.Excelerator.Configuration
Imports Prilelia.Excelerator.Interfaces

Namespace Core

    ''' <summary>
    ''' The log-in's own options, first in the Options window: the user name the sign-in dialog
    ''' offers.
    ''' </summary>
    Public Class AuthenticationOptionsProvider
        Inherits OptionsConfigurationProvider

        Public Const UserKey As String = "User"

        Public Sub New()
            MyBase.New(Function() New List(Of ApplicationElement) From {
                New ApplicationElement() With {.Key = UserKey, .Description = "User Name"}}, False)
            ApplicationName = "EnterpriseAuthentication"
        End Sub

    End Class

End Namespace
