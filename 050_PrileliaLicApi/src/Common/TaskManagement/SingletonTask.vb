Imports System.Threading

Namespace Common.TaskManagement

    ''' <summary>
    ''' Holds the one task that the singleton tasks sharing it run at a time, so a check-in
    ''' started while another runs joins the running one instead of calling the service again.
    ''' </summary>
    Public Class SingletonTaskContainer
        Private ReadOnly _lock As New Object
        Private _current As Task

        Friend ReadOnly Property Current As Task
            Get
                SyncLock _lock
                    Return _current
                End SyncLock
            End Get
        End Property

        ''' <summary>
        ''' Returns the running task, or starts the one <paramref name="start"/> makes.
        ''' </summary>
        Friend Function RunOrJoin(ByVal start As Func(Of Task)) As Task
            SyncLock _lock
                If _current Is Nothing OrElse _current.IsCompleted Then
                    _current = Task.Run(start)
                End If
                Return _current
            End SyncLock
        End Function
    End Class

    ''' <summary>
    ''' Runs its executor once at a time across its container: awaited, in the background or,
    ''' independently of any running task, on the caller's thread.
    ''' </summary>
    Public Class SingletonTask
        Implements ISingletonTask

        Private ReadOnly _executor As ISingletonTaskExecutor
        Private ReadOnly _container As SingletonTaskContainer

        Public Sub New(ByVal executor As ISingletonTaskExecutor, ByVal container As SingletonTaskContainer)
            If executor Is Nothing Then Throw New ArgumentNullException(NameOf(executor))
            If container Is Nothing Then Throw New ArgumentNullException(NameOf(container))
            _executor = executor
            _container = container
        End Sub

        ''' <summary>
        ''' The task running now, or a completed one when none runs.
        ''' </summary>
        Public ReadOnly Property ExistingTask As Task Implements ISingletonTask.ExistingTask
            Get
                Return If(_container.Current, Task.FromResult(True))
            End Get
        End Property

        Public Function ExecuteAsync() As Task Implements ISingletonTask.ExecuteAsync
            Return _container.RunOrJoin(AddressOf _executor.ExecuteAsync)
        End Function

        Public Sub ExecuteBackground(Optional ByVal errHandler As Action(Of AggregateException) = Nothing) Implements ISingletonTask.ExecuteBackground
            Dim t As Task = ExecuteAsync()
            If errHandler IsNot Nothing Then
                t.ContinueWith(Sub(done) errHandler(done.Exception), TaskContinuationOptions.OnlyOnFaulted)
            End If
        End Sub

        Public Sub ExecuteIndependant() Implements ISingletonTask.ExecuteIndependant
            _executor.Execute()
        End Sub

    End Class

    ''' <summary>
    ''' The form of SingletonTask whose executor takes parameters.
    ''' </summary>
    Public Class SingletonTask(Of TParams)
        Implements ISingletonTask(Of TParams)

        Private ReadOnly _executor As ISingletonTaskExecutor(Of TParams)
        Private ReadOnly _container As SingletonTaskContainer

        Public Sub New(ByVal executor As ISingletonTaskExecutor(Of TParams), ByVal container As SingletonTaskContainer)
            If executor Is Nothing Then Throw New ArgumentNullException(NameOf(executor))
            If container Is Nothing Then Throw New ArgumentNullException(NameOf(container))
            _executor = executor
            _container = container
        End Sub

        Public Function ExecuteAsync(ByVal params As TParams) As Task Implements ISingletonTask(Of TParams).ExecuteAsync
            Return _container.RunOrJoin(Function() _executor.ExecuteAsync(params))
        End Function

        Public Sub ExecuteBackground(ByVal params As TParams, Optional ByVal errHandler As Action(Of AggregateException) = Nothing) Implements ISingletonTask(Of TParams).ExecuteBackground
            Dim t As Task = ExecuteAsync(params)
            If errHandler IsNot Nothing Then
                t.ContinueWith(Sub(done) errHandler(done.Exception), TaskContinuationOptions.OnlyOnFaulted)
            End If
        End Sub

        Public Sub ExecuteIndependant(ByVal params As TParams) Implements ISingletonTask(Of TParams).ExecuteIndependant
            _executor.Execute(params)
        End Sub

    End Class

End Namespace
