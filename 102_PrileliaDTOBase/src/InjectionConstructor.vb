''' <summary>
''' Marker attribute with no members, carrying nothing beyond its presence.
''' </summary>
Public Class InjectionConstructor
    Inherits Attribute

End Class
