' Window for offline activation: the model constructor builds one OfflineActivationViewModel,
' shares it as the data context of the window and its embedded control, closes when
' LicenceAccepted is raised, and resets the view model on every Loaded.
Imports System.ComponentModel
Imports System.Windows
Imports Prilelia.Lic.UI.Standard.Controls.Common
Imports Prilelia.Lic.UI.Standard.Types

Public Class ActivateOfflineSummary
    Private ReadOnly _vm As OfflineActivationViewModel
    Public Sub New() 'Required for blend mode!!
        Me.InitializeComponent()
    End Sub

    Public Sub New(model As IOfflineActivationModel)
        Me.InitializeComponent()

        _vm = New OfflineActivationViewModel(model)
        Me.OfflineActivationControl.DataContext = _vm
        Me.DataContext = _vm

        AddHandler _vm.LicenceAccepted,
            Sub()
                Me.Close()
            End Sub

    End Sub

    Private Async Sub ActivateOfflineSummary_Loaded(sender As Object, e As RoutedEventArgs) Handles MyBase.Loaded
        Await _vm.Reset()
    End Sub

    ''' <summary>
    ''' Cancel just closes the window, leaving the view model as it is.
    ''' </summary>
    Private Sub Cancel_OnClick(sender As Object, e As RoutedEventArgs)
        Me.Close()
    End Sub
End Class
