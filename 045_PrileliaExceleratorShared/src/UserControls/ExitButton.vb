' Declares the ExitButton class here with no members or behaviour.
Namespace Prilelia.Excelerator.Shared.UserControls
Public Class ExitButton

End Class
End Namespace
