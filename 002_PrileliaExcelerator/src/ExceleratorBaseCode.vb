' Shows unexpected exceptions in a WPF exception dialog and holds per-row grouping values.
' ExceptionHandler either wraps a single action in Execute, or uses SetHandleExceptions to hook
' the current thread's dispatcher so that unhandled exceptions reach the same dialog. A
' module-level flag makes that hook a one-time step. GroupData exposes four string-keyed
' dictionaries, for current and last values in object and string form, and creates each on demand
' so callers never get Nothing.
Imports System.Diagnostics.CodeAnalysis
Imports System.Windows.Threading
Imports Prilelia.Wpf

Namespace Prilelia.Excelerator
Public Module ExceptionHandler
    Private _exceptionHandled As Boolean = False

    ''' <summary>
    ''' ShowDialog blocks until the user closes the dialog, so the caller of HandleException or
    ''' Execute resumes only after that.
    ''' </summary>
    Public Sub HandleException(ex As Exception)
        Dim vm As Models.ExceptionDialogViewModel = New Models.ExceptionDialogViewModel(ex, "An unexpected error has occurred when loading the Excelerator addin")

        Dim dialog As PrileliaButtonForm = New ExceptionDialog(vm)

        dialog.ShowDialog()
    End Sub

    Public Sub Execute(action As Action)
        Try
            action.Invoke()
        Catch ex As Exception
            HandleException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' The exception is marked handled only after the dialog closes, which stops the dispatcher
    ''' from treating it as unhandled.
    ''' </summary>
    Private Sub ExpHandler(sender As Object, e As DispatcherUnhandledExceptionEventArgs)

        HandleException(e.Exception)
        e.Handled = True

    End Sub

    ''' <summary>
    ''' The flag is shared by the whole module, so only the dispatcher of the first thread to call
    ''' this gets the handler, and later calls from any thread do nothing.
    ''' </summary>
    Public Sub SetHandleExceptions()
        If Not _exceptionHandled Then
            AddHandler Dispatcher.CurrentDispatcher.UnhandledException, AddressOf ExpHandler
            _exceptionHandled = True
        End If
    End Sub
End Module

Public Class GroupData
    Private _rowValues As Dictionary(Of String, Object)
    Public ReadOnly Property RowValues As Dictionary(Of String, Object)
        Get
            If _rowValues Is Nothing Then
                _rowValues = New Dictionary(Of String, Object)
            End If
            Return _rowValues
        End Get
    End Property

    Private _RowLastValues As Dictionary(Of String, Object) = New Dictionary(Of String, Object)
    Public ReadOnly Property RowLastValues As Dictionary(Of String, Object)
        Get
            If _RowLastValues Is Nothing Then
                _RowLastValues = New Dictionary(Of String, Object)
            End If
            Return _RowLastValues
        End Get
    End Property

    Private _RowStringValues As Dictionary(Of String, String) = New Dictionary(Of String, String)
    Public ReadOnly Property RowStringValues As Dictionary(Of String, String)
        Get
            If _RowStringValues Is Nothing Then
                _RowStringValues = New Dictionary(Of String, String)
            End If
            Return _RowStringValues
        End Get
    End Property

    Private _RowLastStringValues As Dictionary(Of String, String) = New Dictionary(Of String, String)
    Public ReadOnly Property RowLastStringValues As Dictionary(Of String, String)
        Get
            If _RowLastStringValues Is Nothing Then
                _RowLastStringValues = New Dictionary(Of String, String)
            End If
            Return _RowLastStringValues
        End Get
    End Property

End Class

End Namespace
