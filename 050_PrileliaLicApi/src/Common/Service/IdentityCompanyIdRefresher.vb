Imports System.Threading.Tasks

Namespace Common.Service

    ''' <summary>
    ''' Refresher that does nothing. Both methods return at once, the async one with an
    ''' already-completed task.
    ''' </summary>
    Public Class IdentityCompanyIdRefresher
        Implements ICompanyIdRefresher

#Region "Public Methods"

        Public Sub Refresh() Implements ICompanyIdRefresher.Refresh

        End Sub

        Public Async Function RefreshAsync() As Task Implements ICompanyIdRefresher.RefreshAsync

            Await Task.FromResult(True)

        End Function

#End Region

    End Class

End Namespace
