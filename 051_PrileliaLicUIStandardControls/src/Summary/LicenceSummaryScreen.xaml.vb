' Screen that wraps an ISummaryModel in a StandardLicenceSummaryViewModel, makes it the data
' context, and resets it each time the screen loads.
Imports System.Security.Policy
Imports System.Windows
Imports System.Windows.Controls
Imports Prilelia.Lic.UI.Standard.Types

Namespace Summary
''' <summary>
''' Interaction logic for LicenceSummaryScreen.xaml
''' </summary>
Partial Public Class LicenceSummaryScreen
    Private ReadOnly _viewModel As StandardLicenceSummaryViewModel

    Public Sub New(model As ISummaryModel)
        Me.InitializeComponent()
        _viewModel = New StandardLicenceSummaryViewModel(model)
        DataContext = _viewModel
    End Sub

    ''' <summary>
    ''' Async Sub lets the Loaded handler await the reset without blocking the UI thread.
    ''' </summary>
    Private Async Sub StandardLicenceSummaryScreen_Loaded(sender As Object, e As RoutedEventArgs) Handles MyBase.Loaded
        Await _viewModel.Reset()
    End Sub
End Class
End Namespace
