' Code-behind for a XAML-declared control, declaring no members of its own.
Namespace Prilelia.Excelerator.Shared
Public Class WPFOKButton
End Class
End Namespace
