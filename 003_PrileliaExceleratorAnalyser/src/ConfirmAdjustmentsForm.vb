Imports System.Windows.Controls
Imports System.Windows.Data
Imports Prilelia.Excelerator.UI
Imports Prilelia.Wpf.Enums

''' <summary>
''' Asks whether the adjustments of the analysis sheets are to be made, and whether an audit sheet
''' of them is to be written (a choice that can be fixed by the caller).
''' </summary>
Public Class ConfirmAdjustmentsForm
    Inherits ButtonFormWithValidation(Of CheckBox)

    Public Sub New()
        Dim model As New ConfirmAdjustmentsViewModel With {.Buttons = MessageBoxWindowButtons.YesNo, .Caption = "Confirm Adjustments"}
        ViewModel = model
        UserControlToShow.Content = "Generate audit sheet"
        UserControlToShow.DataContext = model
        UserControlToShow.SetBinding(CheckBox.IsCheckedProperty, New Binding(NameOf(ConfirmAdjustmentsViewModel.GenerateAuditSheet)))
        UserControlToShow.SetBinding(CheckBox.IsEnabledProperty, New Binding(NameOf(ConfirmAdjustmentsViewModel.IsEnabled)))
    End Sub
End Class

Public Class ConfirmAdjustmentsViewModel
    Inherits ViewModels.ValidationViewModel

    Public Property IsEnabled As Boolean = True
    Public Property GenerateAuditSheet As Boolean
End Class
