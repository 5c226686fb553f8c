' Base for view models that notify WPF bindings of changes. A derived class calls
' OnPropertyChanged with a property name, which raises PropertyChanged with this instance as
' sender.
Imports System.ComponentModel

Namespace Prilelia.Excelerator.Shared.UserControls
Public Class ViewModelBase
    Implements INotifyPropertyChanged

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Protected Overridable Sub OnPropertyChanged(propertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub

    Protected Property ThrowOnInvalidPropertyName As Boolean

End Class
End Namespace
