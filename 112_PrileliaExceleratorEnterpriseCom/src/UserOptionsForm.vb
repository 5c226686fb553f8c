' Shows the application options dialog and passes the application details and the extra option
' providers to its settings control.
Imports System.Collections.Generic
Imports Prilelia.Enterprise.Types.Core
Imports Prilelia.Excelerator.Enterprise.Common.Controls
Imports Prilelia.Excelerator.Interfaces

Public Class UserOptionsForm

    Public Sub ShowForm(applicationDetails As List(Of ApplicationDetail), extendedConfigurationProviders As List(Of IOptionsConfigurationProvider))
        ctlApplicationSettings.ApplicationsDetails = applicationDetails
        ctlApplicationSettings.ExtendedOptionsConfigurationProviders = extendedConfigurationProviders
        Me.lblTitle.Text = "Application Options"
        ' Sizes the form to 70% by 60% of the primary screen's working area. For example, a 1920
        ' by 1040 working area gives a 1344 by 624 form.
        Me.Size = New System.Drawing.Size(CInt(System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Width * 0.7), CInt(System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Height * 0.6))
        ' Hides the progress display before the modal dialog blocks.
        Prilelia.Excelerator.Shared.Forms.Progress.HideProgress()
        ShowDialog()
    End Sub


End Class
