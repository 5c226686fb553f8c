' Shows a message with Windows Forms message box icon and button choices, by default OK only
' without icon, and returns the DialogResult.
Imports System.Windows.Forms

Namespace Prilelia.Excelerator.Shared.Interfaces
Public Interface IConfirmation
    Function GetConfirmation(message As String, title As String, Optional msgIcon As MessageBoxIcon = MessageBoxIcon.None, Optional msgButtons As MessageBoxButtons = MessageBoxButtons.OK, Optional msgDefault As MessageBoxDefaultButton = MessageBoxDefaultButton.Button1) As DialogResult
End Interface
End Namespace
