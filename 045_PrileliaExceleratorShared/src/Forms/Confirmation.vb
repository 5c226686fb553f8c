' Implements IConfirmation by handing the message, title, icon, buttons and default button to
' Prilelia.Wpf.CustomMessage.ShowMessage. The optional arguments default to no icon, an OK button
' and the first button as default.
Imports Prilelia.Excelerator.Shared.Interfaces

Namespace Prilelia.Excelerator.Shared.Forms

    Public Class Confirmation
        Implements Prilelia.Excelerator.Shared.Interfaces.IConfirmation
        Public Function GetConfirmation(message As String, title As String, Optional msgIcon As MessageBoxIcon = MessageBoxIcon.None, Optional msgButtons As MessageBoxButtons = MessageBoxButtons.OK, Optional msgDefault As MessageBoxDefaultButton = MessageBoxDefaultButton.Button1) As System.Windows.Forms.DialogResult Implements Prilelia.Excelerator.Shared.Interfaces.IConfirmation.GetConfirmation

            ' The dialog result is returned as is, so callers compare it with the DialogResult
            ' values that match their chosen buttons.
            Return Prilelia.Wpf.CustomMessage.ShowMessage(message, title, msgIcon, msgButtons, msgDefault)

        End Function


    End Class

End Namespace
