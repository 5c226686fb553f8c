' Adapts delegates to the WPF ICommand interface: Execute calls the stored action, and CanExecute
' asks the optional predicate.
Imports System.Windows.Input

Namespace Prilelia.Excelerator.Shared.UserControls
Public Class RelayCommand
    Implements ICommand
    Private ReadOnly _execute As Action(Of Object)
    Private ReadOnly _canExecute As Predicate(Of Object)

    Public Sub New(execute As Action(Of Object))
        Me.New(execute, Nothing)
    End Sub

    Public Sub New(execute As Action(Of Object), canExecute As Predicate(Of Object))
        If execute Is Nothing Then
            Throw New ArgumentNullException("execute")
        End If
        _execute = execute
        _canExecute = canExecute
    End Sub

    Public Function CanExecute(parameter As Object) As Boolean Implements ICommand.CanExecute
        ' With no predicate the command is always executable; a predicate receives the same
        ' parameter that is passed to Execute.
        Return _canExecute Is Nothing OrElse _canExecute(parameter)
    End Function

    ''' <summary>
    ''' Subscriptions go to CommandManager.RequerySuggested, so WPF re-queries CanExecute on its own
    ''' triggers; raising the event here does nothing.
    ''' </summary>
    Public Custom Event CanExecuteChanged As EventHandler Implements ICommand.CanExecuteChanged
        AddHandler(value As EventHandler)
            AddHandler System.Windows.Input.CommandManager.RequerySuggested, value
        End AddHandler

        RemoveHandler(value As EventHandler)
            RemoveHandler System.Windows.Input.CommandManager.RequerySuggested, value
        End RemoveHandler

        RaiseEvent(sender As Object, e As EventArgs)
        End RaiseEvent
    End Event

    Public Sub Execute(parameter As Object) Implements ICommand.Execute
        _execute(parameter)
    End Sub
End Class
End Namespace
