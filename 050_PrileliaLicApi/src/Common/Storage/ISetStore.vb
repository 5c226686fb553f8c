' Stores one item of type T, either blocking or through an awaitable Task.
Namespace Common.Storage
Public Interface ISetStore(Of T)

  Sub SetItem(item As T)

  Function SetItemAsync(item As T) As Task

End Interface
End Namespace
