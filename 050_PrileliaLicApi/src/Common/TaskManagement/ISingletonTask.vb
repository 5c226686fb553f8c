' Declares tasks started through ExecuteAsync, ExecuteBackground or ExecuteIndependant, with and
' without a parameter type, plus executor interfaces offering Execute and ExecuteAsync. Only the
' parameterless task exposes ExistingTask, and ExecuteBackground takes an optional handler for an
' AggregateException.
Namespace Common.TaskManagement
Public Interface ISingletonTask

  Function ExecuteAsync() As Task

  Sub ExecuteBackground(Optional errHandler As Action(Of AggregateException) = Nothing)

  Sub ExecuteIndependant()

  ReadOnly Property ExistingTask As Task

End Interface

Public Interface ISingletonTask(Of TParams)

  Function ExecuteAsync(params As TParams) As Task

  Sub ExecuteBackground(params As TParams, Optional errHandler As Action(Of AggregateException) = Nothing)

  Sub ExecuteIndependant(params As TParams)

End Interface

Public Interface ISingletonTaskExecutor
  Sub Execute()

  Function ExecuteAsync() As Task
End Interface

Public Interface ISingletonTaskExecutor(Of TParams)
  Sub Execute(params As TParams)

  Function ExecuteAsync(params As TParams) As Task

End Interface
End Namespace
