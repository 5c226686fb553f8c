' Holds the OfflineActivationViewModel passed to its constructor and exposes it through the
' read-only OfflineVm property; within this class the stored reference is set only in the
' constructor.
Imports System.ComponentModel
Imports Prilelia.Lic.UI.Standard.Controls.Common

Namespace Registration.Wizard

    Public Class RegisterOfflineViewModel
        Implements INotifyPropertyChanged


        Public Event PropertyChanged(sender As Object, e As PropertyChangedEventArgs) Implements INotifyPropertyChanged.PropertyChanged
        Private Sub RaisePropChanged(propName As String)
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propName))
        End Sub

        ''' <summary>
        ''' The argument is stored as given, without a null check.
        ''' </summary>
        Public Sub New(offlineVm As OfflineActivationViewModel)
            _OfflineVm = offlineVm
        End Sub

        Dim _OfflineVm As OfflineActivationViewModel

        Public ReadOnly Property OfflineVm As OfflineActivationViewModel
            Get
                Return _OfflineVm
            End Get
        End Property

    End Class


End Namespace
