' Transaction enquiry dialog that hosts a TransactionEnquiryControl and sizes it relative to the
' primary screen. The constructor attaches a TransactionEnquiryVM with OK and Cancel buttons,
' where Cancel is captioned Close. SetViewModel also makes the view model the control's
' DataContext, so the control binds to it directly.
Imports Prilelia.Excelerator.Sage200.Finance.Controls
Imports Prilelia.Sage200.Finance.Server.Types
Imports Prilelia.Wpf.Enums
Imports Prilelia.Wpf.ViewModels
Imports System.Windows

Namespace Prilelia.Excelerator.Sage200.Finance
	Public Class TransactionEnquiryForm
		Inherits Excelerator.UI.ValidationFormWithAsync(Of TransactionEnquiryControl)

		Public Sub New()
			MyBase.New()
			' For example, a 1920-pixel-wide screen gives a 960-pixel control width, and InitForm
			' caps the window at 1152 pixels.
			Me.UserControlToShow.Width = SystemParameters.PrimaryScreenWidth * 0.5
			Me.UserControlToShow.Height = SystemParameters.PrimaryScreenHeight * 0.5

			Dim vm As New TransactionEnquiryVM
			vm.Caption = "Transaction Enquiry"
			vm.Buttons = MessageBoxWindowButtons.OKCancel
			vm.CancelButtonCaption = "Close"
			Me.ViewModel = vm
		End Sub

		Protected Overrides Sub InitForm()
			MyBase.InitForm()
			Me.MaxWidth = SystemParameters.PrimaryScreenWidth * 0.6
		End Sub

		Private _selectedItems As System.Collections.IEnumerable
		Public ReadOnly Property SelectedItem As System.Collections.IEnumerable
			Get
				Return _selectedItems
			End Get
		End Property

		Protected Overrides Sub SetViewModel(viewModel As PrileliaBaseFormViewModel)
			' A null view model leaves the control's current DataContext alone but is still passed
			' to the base.
			If viewModel IsNot Nothing Then Me.UserControlToShow.DataContext = viewModel
			MyBase.SetViewModel(viewModel)
		End Sub

		Private Sub TransactionsSelectedHandler(items As IEnumerable(Of LedgerDTO))

		End Sub

	End Class
End Namespace
