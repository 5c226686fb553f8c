' Supplies one item of type T, either directly or through an awaitable Task.
Namespace Common.Storage
Public Interface IGetStore(Of T)

  Function GetItem() As T

  Function GetItemAsync() As Task(Of T)

End Interface
End Namespace
