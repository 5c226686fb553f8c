' Delete confirmation dialog that enables OK only when the typed text equals DELETE.
' DeleteFormViewModel checks every new DeleteText and reports the result through AdjustStatusList.
' DeleteForm wires OK and Cancel commands that set the result and close the dialog; on OK it
' copies the typed text into the control's DeleteText. It also re-queries OK's CanExecute whenever
' IsValid changes.
Imports Prilelia.Excelerator.Sage200.Finance.Controls
Imports Prilelia.Excelerator.UI.ViewModels
Imports Prilelia.Wpf.Core
Imports Prilelia.Wpf.Enums
Imports Prilelia.Wpf.ViewModels
Namespace Prilelia.Excelerator.Sage200.Finance
	Public Class DeleteFormViewModel
		Inherits ValidationWithAsyncViewModel

		Private _deleteText1 As String
		Public Property DeleteText() As String
			Get
				Return Me._deleteText1
			End Get
			Set(ByVal value As String)
				Me.SetPropertyValue(Of String)(value, Me._deleteText1, "DeleteText")
				Dim validationResultList As List(Of System.Windows.Controls.ValidationResult) = New List(Of System.Windows.Controls.ValidationResult)()
				' For example, typing DELET yields one error, while DELETE yields an empty list
				' for this property.
				Dim flag As Boolean = value <> "DELETE"
				If flag Then
					validationResultList.Add(New MandatoryFieldValidationResult(False, "Enter DELETE"))
				End If

				Me.AdjustStatusList("DeleteText", validationResultList)
			End Set
		End Property
	End Class

	Public Class DeleteForm
		Inherits Excelerator.UI.ValidationFormWithAsync(Of DeleteControl1)

		Public Sub New()
			MyBase.New()

			Dim vm As New DeleteFormViewModel
			vm.Caption = "Delete Confirmation"
			vm.Buttons = MessageBoxWindowButtons.OKCancel
			vm.OKCommand = New Wpf.RelayCommand(
				Sub(o)
					vm.Result = MessageBoxWindowResult.OK
					Me.UserControlToShow.DeleteText = Me.DeleteControl.txtDelete.Text
					Me.Close()
				End Sub,
				Function(o) vm.IsValid)
			vm.CancelCommand = New Wpf.RelayCommand(
				Sub(o)
					vm.Result = MessageBoxWindowResult.CANCEL
					Me.Close()
				End Sub,
				Function(o) True)
			Me.ViewModel = vm
			' Without this subscription, the OK button would not re-evaluate CanExecute when
			' IsValid changes.
			PropertyChangedSubscription.Create(Me.ViewModel, NameOf(DeleteFormViewModel.IsValid), Sub() Me.VMAsType(Of ValidationViewModel)().OKCommand?.RaiseCanExecuteChanged())
		End Sub

		Public ReadOnly Property DeleteControl As DeleteControl1
			Get
				Return Me.UserControlToShow
			End Get
		End Property

		Protected Overrides Sub InitForm()
			MyBase.InitForm()
			' Set after base initialisation so that the base's sizing does not override the fixed
			' 200 height.
			Me.Height = 200
		End Sub
	End Class
End Namespace
