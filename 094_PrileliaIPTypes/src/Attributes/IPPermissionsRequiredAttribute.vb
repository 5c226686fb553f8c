Namespace Attributes
''' <summary>
''' Marks a service operation with the IP access level that the central server checks before it
''' runs the call.
''' </summary>
<AttributeUsage(AttributeTargets.Method)>
Public Class IPPermissionsRequiredAttribute : Inherits Attribute
    Public Property IPAccessRequired As Security.IPAccessRequired
End Class
End Namespace
