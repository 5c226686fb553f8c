' Wraps delegates as a WPF ICommand. Execute calls the required action, and CanExecute consults
' the optional predicate. CanExecuteChanged hands subscriptions to
' CommandManager.RequerySuggested, so WPF decides when to re-query availability and the command
' never raises the event itself.
Imports System.Windows.Input

Namespace Prilelia.Excelerator.Shared.UserControls
Partial Public Class RelayCommand
    Implements ICommand
    Sub New(execute As Action(Of Object))
        Me.New(execute, Nothing)
    End Sub

    Sub New(execute As Action(Of Object), canExecute As Predicate(Of Object))

        ' Only the action is mandatory, so a command built without one fails here rather than on
        ' first use.
        If (execute Is Nothing) Then
            Throw New ArgumentNullException("execute")
        End If

        _execute = execute
        _canExecute = canExecute
    End Sub

    Public Function CanExecute(parameter As Object) As Boolean Implements System.Windows.Input.ICommand.CanExecute
        ' With no predicate the command is executable for every parameter, and OrElse skips the
        ' call.
        Return _canExecute Is Nothing OrElse _canExecute(parameter)
    End Function

    Public Custom Event CanExecuteChanged As EventHandler Implements ICommand.CanExecuteChanged
        AddHandler(value As EventHandler)
            AddHandler CommandManager.RequerySuggested, value
        End AddHandler
        RemoveHandler(value As EventHandler)
            RemoveHandler CommandManager.RequerySuggested, value
        End RemoveHandler
        RaiseEvent(sender As Object, e As EventArgs)
        End RaiseEvent
    End Event

    Public Sub Execute(parameter As Object) Implements ICommand.Execute
        _execute(parameter)
    End Sub
End Class
End Namespace
