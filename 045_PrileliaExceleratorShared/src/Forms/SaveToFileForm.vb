' Shows a modal save-to-file dialog whose embedded save-file control is driven by the supplied
' options provider.
Imports Prilelia.Excelerator.Interfaces

Namespace Prilelia.Excelerator.Shared.Forms
Public Class SaveToFileForm

    Public Sub ShowFileSaveOption(optionsProvider As IOptionsConfigurationProvider)
        Me.SaveFileOption1.OptionsConfigurationProvider = optionsProvider
        Me.SaveFileOption1.SetDatasource()
        Me.lblTitle.Text = "Save to file"
        ' ShowDialog blocks until the form closes, and this method returns no result to the
        ' caller.
        Me.ShowDialog()
    End Sub
End Class
End Namespace
