' Declares a class in the browses namespace that has no members.
Namespace Prilelia.Excelerator.Browses
Public Class SimpleSuppliers

End Class
End Namespace
