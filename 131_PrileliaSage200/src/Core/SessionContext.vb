' Saves the current thread's principal and later puts it back on whichever thread is running, so
' the connected identity can be restored there. CacheContext must run first; SetContext throws
' while nothing is stored, and Clear empties the store.
Imports Prilelia.Sage200.Server.Types
Imports System.Security.Principal
Imports System.Threading

Namespace Core
    Public Class SessionContext
        Implements ISessionContext

        Private _context As Object

        Sub CacheContext() Implements ISessionContext.CacheContext
            _context = Thread.CurrentPrincipal
        End Sub

        Sub Clear() Implements ISessionContext.Clear
            _context = Nothing
        End Sub


        Sub SetContext() Implements ISessionContext.SetContext
            If _context Is Nothing Then
                Throw New Exception("Not connected")
            End If
            Thread.CurrentPrincipal = DirectCast(_context, IPrincipal)
        End Sub

        Function IsConnected() As Boolean Implements ISessionContext.IsConnected
            If _context IsNot Nothing Then
                ' Checking the connection also reapplies the stored principal to the calling
                ' thread.
                SetContext()
                Return True
            Else
                Return False
            End If
        End Function
    End Class


End Namespace
