' On load, makes the form resizable, shows Title in the label and gives OptionsList to the options
' control under the module name "TestModule". Title and OptionsList must be set before the form
' loads.
Imports Prilelia.Excelerator.Configuration

Namespace Prilelia.Excelerator.Shared

    Public Class ExceleratorOptions

        Public Property Title As String
        Public Property OptionsList As OptionDefinitionList

        Private Sub ExceleratorOptions_Load(sender As Object, e As EventArgs) Handles Me.Load
            Me.FormBorderStyle = Windows.Forms.FormBorderStyle.Sizable
            Me.lblTitle.Text = Title
            Me.OptionsConfiguration1.OptConfiguration = New OptionConfiguration(OptionsList, "TestModule")
            Me.OptionsConfiguration1.ModuleName = "TestModule"
        End Sub

    End Class

End Namespace
