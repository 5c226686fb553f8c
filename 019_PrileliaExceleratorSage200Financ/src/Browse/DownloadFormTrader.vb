' Extends the shared download form with a "Show Hidden Records" checkbox on the left-hand button
' panel and republishes the box's state as an event. Checking or unchecking the box goes through
' RefreshList, which raises CheckboxValueChanged with the new value so that a listener such as
' TraderDownloadBrowseBase can reload its data.
Imports Prilelia.Excelerator.Shared.BrowseCore
Imports System.Windows.Controls
Imports System.Windows

Namespace Prilelia.Excelerator.Sage200.Finance.Browse
	''' <summary>
	''' custom DownloadForm with an extra checkbox
	''' </summary>
	Public Class DownloadFormTrader
		Inherits DownloadForm
		Implements IDownloadFormTrader

		Private Const ShowHiddenCaption As String = "Show Hidden Records "

		Public Event CheckboxValueChanged(checked As Boolean) Implements IDownloadFormTrader.CheckboxValueChanged

		Protected Overrides Function CreateButtonLeftSide() As StackPanel
			' The base panel is built first, so the checkbox appears after the buttons the base
			' form supplies.
			Dim left As StackPanel = MyBase.CreateButtonLeftSide()
			left.Children.Add(Me.CreateChk(ShowHiddenCaption))
			Return left
		End Function

		Protected Function CreateChk(caption As String) As CheckBox
			Dim chkb As New CheckBox() With {
				.Name = "chkShowHidden",
				.Content = caption,
				.Visibility = System.Windows.Visibility.Visible,
				.Margin = New System.Windows.Thickness(5),
				.HorizontalAlignment = HorizontalAlignment.Right,
				.VerticalAlignment = VerticalAlignment.Center
				}
			' Both Checked and Unchecked go to the same handler, so the event fires on every
			' toggle.
			AddHandler chkb.Checked, AddressOf RefreshList
			AddHandler chkb.Unchecked, AddressOf RefreshList
			Return chkb
		End Function

		Private Sub RefreshList(sender As Object, e As EventArgs)
			' The checkbox is not set to three-state, so IsChecked is True or False here.
			RaiseEvent CheckboxValueChanged(CBool(CType(sender, CheckBox).IsChecked))
		End Sub
	End Class
End Namespace
