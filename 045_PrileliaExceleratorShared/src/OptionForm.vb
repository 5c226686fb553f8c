' Shows a modal options dialog for the given provider and, after it closes, reports whether the
' embedded user-options control saved changes.
Imports Prilelia.Excelerator.Interfaces

Namespace Prilelia.Excelerator.Shared
Public Class OptionForm

    Function ShowOptions(optionsConfigurationProvider As IOptionsConfigurationProvider) As Boolean
        Me.ctlUserOptions.OptionsConfigurationProvider = optionsConfigurationProvider
        Me.ctlUserOptions.SetDataSource()
        ' A Nothing provider leaves the title as plain "Options".
        Me.lblTitle.Text = "Options" & If(optionsConfigurationProvider IsNot Nothing, " - " & optionsConfigurationProvider.ApplicationName, String.Empty)
        Me.ShowDialog()
        Return ctlUserOptions.ChangesSaved
    End Function
End Class
End Namespace
