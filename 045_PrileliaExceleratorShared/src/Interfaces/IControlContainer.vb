' Shows and hides a user control under a title text, with an assignable delegate for
' close-selected requests.
Namespace Prilelia.Excelerator.Shared.Interfaces
Public Interface IControlContainer
    Delegate Sub CloseSelectedDelegate()

    Property CloseSelectedHandler As CloseSelectedDelegate
    Sub Show(control As UserControl)
    Sub Hide()
    Property Text As String
    Sub CloseSelected()
End Interface
End Namespace
