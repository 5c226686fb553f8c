' Empty code-behind partner for a XAML-declared control; adds no members.
Namespace Prilelia.Excelerator.Shared
Public Class WPFCancelButton
End Class
End Namespace
