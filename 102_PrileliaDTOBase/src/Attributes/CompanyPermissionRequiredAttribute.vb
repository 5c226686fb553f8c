' Marker attribute with no members; applying it records only that it is present.
Namespace Attributes
Public Class CompanyPermissionRequiredAttribute : Inherits Attribute

End Class
End Namespace
