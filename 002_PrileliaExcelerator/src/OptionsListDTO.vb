' A serializable key and value pair that stores an option's value as a string.
Namespace Prilelia.Excelerator
<Serializable()>
Public Class OptionsListDTO

    Public Property Key As String
    Public Property Value As String

End Class
End Namespace
