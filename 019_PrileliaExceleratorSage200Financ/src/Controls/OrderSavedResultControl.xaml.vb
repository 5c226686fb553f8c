' Shows how many records were saved, with a details grid that opens by growing the Windows Forms
' window hosting this WPF control. Setting ResultList binds the grid and builds the message from
' the items not flagged as ignored, so Type must be set first. The first button click finds and
' caches the hosting form, and later clicks reuse it. The details button then resizes that form,
' and any other button closes it.
Imports System.Windows
Imports System.Windows.Controls
Imports Prilelia.Sage200.Finance.Server.Types.OrderProcessing.Header
Imports Prilelia.Sage200.Server.Types

Namespace Prilelia.Excelerator.Sage200.Finance.Controls
Public Class OrderSavedResultControl
	Public Property Type As String
	Dim frm As System.Windows.Forms.Form

	Public Sub New()

		' This call is required by the designer.
		InitializeComponent()

		' Add any initialization after the InitializeComponent() call.
	End Sub

	Public Property ResultList As IList
		Get
			Return CType(grdDetails.ItemsSource, IList)
		End Get
		Set(value As IList)
			grdDetails.ItemsSource = value
			If value Is Nothing Then
				Exit Property
			End If

			' Each item must cast to OrderDTO and CompanyBusinessDTO, or enumerating the query
			' throws. Ignored items stay in the grid but are left out of the count.
			Dim itemsSource = From i As OrderDTO In value Where Not CType(i, CompanyBusinessDTO).IsIgnored
			If itemsSource.Count() = 0 Then
				txtNew.Text = $"No {Type} is saved."
			Else
				' For example, three kept items with Type "Orders" give "Multiple Orders are
				' saved."
				If itemsSource.Count() > 1 Then
					txtNew.Text = "Multiple " & Type & " are saved."
				Else
					txtNew.Text = "Single " & Type & " is saved."
				End If

			End If
		End Set
	End Property

	Public Function GetForm(sender As Object) As System.Windows.Forms.Form
		' The window lookup runs only while frm is unset.
		If frm Is Nothing Then
			'Find the handle of the window this control is embedded into
			Dim ctl = System.Windows.Forms.Control.FromChildHandle(CType(PresentationSource.FromVisual(CType(sender, Media.Visual)), System.Windows.Interop.HwndSource).Handle)
			'Retrieve the form this handle belongs to
			contentDetails.Visibility = Visibility.Collapsed
			frm = ctl.FindForm()
		End If
		Return frm
	End Function

	Private Sub ButtonHander(sender As Object, e As RoutedEventArgs)
		Dim button = DirectCast(sender, Button)
		GetForm(sender)

		If sender.Equals(btnDetails) Then
			Select Case button.Content
				Case "Show Details"
					' The 250 added here matches the 250 taken away when hiding, so the form
					' returns to its earlier height.
					frm.Height += 250
					contentDetails.Visibility = Visibility.Visible
					button.Content = "Hide Details"
					Exit Select
				Case "Hide Details"
					contentDetails.Visibility = Visibility.Collapsed
					button.Content = "Show Details"
					frm.Height -= 250
					Exit Select
			End Select
		Else
			frm.Close()
		End If
	End Sub

	Private Sub SavedResultControl_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
		btnDetails.Content = "Show Details"
		contentDetails.Visibility = Visibility.Collapsed
	End Sub
End Class
End Namespace
