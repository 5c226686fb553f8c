' Unregisters through a blocking Sub or an awaitable Task, and takes no arguments.
Namespace Common.Service
Public Interface IUnregister
  Sub Unregister()
  Function UnregisterAsync() As Task
End Interface
End Namespace
