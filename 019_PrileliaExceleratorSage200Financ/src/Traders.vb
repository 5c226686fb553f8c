' Generic holder wrapping a list of items of any type.
Namespace Prilelia.Excelerator.Sage200.Finance
Public Class Traders(Of T)
    Public Property Items As List(Of T)

End Class
End Namespace
