' Gates the designer's after-show handling behind an authentication check.
Imports Prilelia.Excelerator.Enterprise.Common.Core
Imports Prilelia.Excelerator.EventArgs
Imports Prilelia.Excelerator.Shared

Public Class EnterpriseModuleRibbonLoader : Inherits ModuleRibbonLoader

    Sub New()
        MyBase.New()
    End Sub

    Public Overloads Property AuthenticationProvider As IAuthenticationProvider

    Protected Overrides Sub DesignerAfterShowHandler(toggleButton As Object)
        Try
            ' Unauthenticated users get a silent return without the base handling; an unset
            ' provider throws here and goes to AppExceptionHandler.
            If Not AuthenticationProvider.IsAuthenticated Then Return

            MyBase.DesignerAfterShowHandler(toggleButton)
        Catch ex As Exception
            AppExceptionHandler(ex)
        End Try
    End Sub


End Class
