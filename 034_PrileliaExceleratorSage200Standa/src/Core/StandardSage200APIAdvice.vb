' Before-advice that opens a connection through ConnectionProvider ahead of each advised call, so
' the target method runs with a connection already open.
Imports Prilelia.Sage200.Types.Attributes
Imports Prilelia.Sage200.Types.Interfaces
Imports Prilelia.Sage200.Server.Types.Services
Imports Prilelia.DTO.Base.Exceptions
Imports Spring.Aop
Imports System.Reflection

Namespace Prilelia.Excelerator.Sage200.Standard.Core
Public Class StandardSage200APIAdvice
    Implements Spring.Aop.IMethodBeforeAdvice
    Public Property ConnectionProvider As Prilelia.Sage200.Types.Interfaces.IConnectionProvider
    Public Sub Before(method As System.Reflection.MethodInfo, args() As Object, target As Object) Implements IMethodBeforeAdvice.Before
        ' ConnectionProvider must be configured before the first advised call; the method, args
        ' and target are not used.
        ConnectionProvider.OpenConnection()
    End Sub

End Class
End Namespace
