' Refreshes the company id, either blocking through Refresh or awaitable through RefreshAsync.
Namespace Common.Service
Public Interface ICompanyIdRefresher
  Sub Refresh()

  Function RefreshAsync() As Task

End Interface
End Namespace
