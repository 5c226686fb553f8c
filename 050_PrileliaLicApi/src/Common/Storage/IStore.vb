Namespace Common.Storage
''' <summary>
''' A store that can be read and written, such as the user info and log stores.
''' </summary>
Public Interface IStore(Of T)
  Inherits IGetStore(Of T), ISetStore(Of T)
End Interface
End Namespace
