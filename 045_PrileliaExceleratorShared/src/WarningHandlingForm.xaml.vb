' Modal dialog that asks the user to choose how to handle a warning. Display disables OK and hands
' the DTO to the embedded radio control, then blocks in ShowDialog. A selection enables OK. Either
' button closes the window, and the flag it sets decides what Display returns.
Imports System.Windows
Imports Prilelia.DTO.Base

Namespace Prilelia.Excelerator.Shared
''' <summary>
''' Interaction logic for WarningHandlingForm.xaml
''' </summary>
Partial Public Class WarningHandlingForm
    Inherits Window

    Private _isSelected As Boolean

    Public Function Display(errorMessageDto As WarningMessageDTO) As WarningOption

        ' OK stays disabled until the radio control reports a selection.
        btnOk.IsEnabled = False

        Me.ctlWarning.Display(errorMessageDto)
        Me.ShowDialog()

        ' Closing by the title bar leaves _isSelected False, so that case also returns Nothing.
        Return If(_isSelected, ctlWarning.GetSelectedItem(), Nothing)

    End Function

    Private Sub Button_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        _isSelected = True
        Me.Close()
    End Sub

    Private Sub Button_Click_1(ByVal sender As Object, ByVal e As RoutedEventArgs)
        _isSelected = False
        Me.Close()
    End Sub

    Private Sub CtlWarning_ItemSelected(item As WarningOption) Handles ctlWarning.ItemSelected
        btnOk.IsEnabled = True
    End Sub
End Class
End Namespace
