' Hosts a grid for editing module options inside a Windows Forms window. On load it fills the grid
' from OptConfiguration, creating one when none was assigned. Saving writes the grid's items back
' through that same object and sets ChangesSaved for a caller to read. Exit closes the hosting
' form.
Imports System.Windows
Imports C1.WPF.DataGrid
Imports Prilelia.Excelerator.Configuration

Namespace Prilelia.Excelerator.[Shared]
Public Class OptionsConfiguration
    Property ModuleName As String
    Property OptConfiguration As OptionConfiguration
    Private _changesSaved As Boolean

    Public ReadOnly Property ChangesSaved As Boolean
        Get
            Return _changesSaved
        End Get
    End Property

    Private Sub OptionsConfiguration_Loaded(sender As Object, e As RoutedEventArgs) Handles MyBase.Loaded
        Try
            If OptConfiguration Is Nothing Then
                OptConfiguration = New OptionConfiguration(Nothing, "TestModule")
            End If

            C1DGOptions.ItemsSource = OptConfiguration.GetOptions

            ' Reset on each load so ChangesSaved reflects only saves made after this load.
            _changesSaved = False
        Catch ex As Exception
            System.Windows.MessageBox.Show(ex.Message, "Option loading error")
        End Try
    End Sub

    Private Sub C1DGOptions_SelectionChanged(sender As Object, e As DataGridSelectionChangedEventArgs) Handles C1DGOptions.SelectionChanged
        ' Put into edit mode for faster click and type

        C1DGOptions.BeginEdit()
    End Sub

    Private Sub btnSaveConfiguration_Click(sender As Object, e As RoutedEventArgs) Handles btnSaveConfiguration.Click
        Try

            OptConfiguration.SaveOptions(C1DGOptions.ItemsSource)

            _changesSaved = True
            System.Windows.MessageBox.Show("Options saved", "Option saving confirmation")
        Catch ex As Exception
            Throw
        End Try
    End Sub

    Private Sub btnExit_Click(sender As Object, e As RoutedEventArgs) Handles btnExit.Click
        ' Walks from the clicked WPF element to its window handle, then to the Windows Forms
        ' control owning that handle, so its form can be closed.
        Dim ctlParent As System.Windows.Forms.Control = System.Windows.Forms.Control.FromChildHandle(CType(PresentationSource.FromVisual(sender), System.Windows.Interop.HwndSource).Handle)
        ctlParent.FindForm.Close()
    End Sub

    Public Delegate Sub ExitSelectedDelegate()
End Class
End Namespace
