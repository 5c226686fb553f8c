Imports System.ComponentModel

Namespace Prilelia.Excelerator.Sage200.Shared.Core
''' <summary>
''' Implements the INotifyPropertyChanged interface and exposes
''' an OnPropertyChanged method for derived classes to raise
''' the PropertyChange event.
''' </summary>
Public Class ViewModelBase
    Implements INotifyPropertyChanged
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Protected Overridable Sub OnPropertyChanged(propertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub

    Protected Property ThrowOnInvalidPropertyName As Boolean

    ''' <summary>
    ''' Verifies that a property name exists in this ViewModel.
    ''' This method can be called before the property is used, for instance before
    ''' calling OnPropertyChanged. It avoids errors when a property name
    ''' is changed but some places are missed.
    ''' </summary>
    ''' <param name="propertyName">The name of the property to verify.</param>
    <DebuggerStepThrough> _
    <Conditional("DEBUG")> _
    Public Sub VerifyPropertyName(propertyName As String)
        ' Verify that the property name matches a real,  
        ' public, instance property on this object.
        If TypeDescriptor.GetProperties(Me)(propertyName) Is Nothing Then
            Dim msg As String = String.Format("Invalid property name: {0}", propertyName)

            If Me.ThrowOnInvalidPropertyName Then
                Throw New Exception(msg)
            Else
                Debug.Fail(msg)
            End If
        End If
    End Sub
End Class
End Namespace
