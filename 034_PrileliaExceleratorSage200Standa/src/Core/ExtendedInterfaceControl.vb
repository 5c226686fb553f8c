' Declares an empty public class with no members or behaviour of its own.
Namespace Prilelia.Excelerator.Sage200.Standard.Core
Public Class ExtendedInterfaceControl
End Class
End Namespace
