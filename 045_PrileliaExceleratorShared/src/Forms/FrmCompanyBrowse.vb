' Shows a company picker: the caller sets DataSource, OKHandler and ExitHandler before showing the
' form, and the list is bound to the combo box on load. OK runs OKHandler, where SelectedCompany
' can be read, then closes; Cancel and the close icon run ExitHandler, then close. Left-button
' drags on Panel1 or the title label are passed to CustomDraw, which also paints the borders.
Imports Prilelia.Excelerator.Configuration
Imports Prilelia.Excelerator.Forms
Imports Prilelia.Excelerator.WorkBook
Imports Prilelia.Excelerator.Shared.Data

Namespace Prilelia.Excelerator.Shared.Forms
	Public Class FrmCompanyBrowse

		Public Property ExConfiguration As IExConfiguration

        Public Property ExitHandler As ExitDelegate

		Public Property OKHandler As SaveDelegate

		''' <summary>
		''' Casts the combo's current item, so it is Nothing when no item is selected.
		''' </summary>
		Public ReadOnly Property SelectedCompany As ExcelCompaniesDTO
			Get
				Return CType(cboCompanies.SelectedItem, ExcelCompaniesDTO)
			End Get
		End Property

		Public Property DataSource As List(Of ExcelCompaniesDTO)

		Public Delegate Sub SaveDelegate()
		Public Delegate Sub ExitDelegate()
		Private _isDone As Boolean

		''' <summary>
		''' DataSource must be set before Load, since it is bound only here, with each DTO shown by
		''' its Description.
		''' </summary>
		Private Sub FrmCompanyBrowseLoad(sender As Object, e As EventArgs) Handles MyBase.Load
			cboCompanies.DataSource = DataSource
			cboCompanies.DisplayMember = "Description"
		End Sub

		Private Sub CmdCancelClick() Handles CancelButton1.ButtonClicked
			' ExitHandler must be set, or this call throws before Close is reached.
			ExitHandler.Invoke()
			Close()
		End Sub

        Private Sub CmdOkClick() Handles OkButton1.ButtonClicked
			OKHandler.Invoke()
			Close()
		End Sub

		''' <summary>
		''' Clicking the close icon or its panel takes the same path as Cancel.
		''' </summary>
		Private Sub GrpCloseClick(sender As Object, e As EventArgs) Handles picClose.Click, Panel3.Click
			CmdCancelClick()
		End Sub

		Private Sub GrpCloseMouseEnter(sender As Object, e As EventArgs) Handles picClose.MouseEnter, Panel3.MouseEnter
			CustomDraw.FillControlWithBorder(Panel3, True, False, 5, Color.DarkRed)
		End Sub

		Private Sub GrpCloseMouseLeave(sender As Object, e As EventArgs) Handles picClose.MouseLeave, Panel3.MouseLeave
			' Undoes the fill drawn on mouse enter.
			Panel3.BackgroundImage = Nothing
			Panel3.BackColor = Color.Transparent
		End Sub

		Private Sub Panel1_MouseDown(sender As Object, e As MouseEventArgs) Handles Panel1.MouseDown, lblTitle.MouseDown
			If e.Button = MouseButtons.Left Then
				CustomDraw.MouseDown(sender, e)
			End If
		End Sub

		Private Sub Panel1MouseMove(sender As Object, e As MouseEventArgs) Handles Panel1.MouseMove, lblTitle.MouseMove
			If e.Button = MouseButtons.Left Then
				CustomDraw.MouseMove(Me, e)
			End If
		End Sub

		Private Sub Panel1MouseUp(sender As Object, e As MouseEventArgs) Handles Panel1.MouseUp, lblTitle.MouseUp
			If e.Button = MouseButtons.Left Then
				CustomDraw.MouseUp(Me, e)
			End If
		End Sub

		Private Sub EnterpriseLoginPaint(sender As Object, e As PaintEventArgs) Handles Me.Paint
			PaintControls(False)
		End Sub

		Private Sub PaintControls(force As Boolean)
			' _isDone limits border painting to the first Paint event; later repaints skip it
			' unless force is True.
			If Not _isDone Or force Then
				_isDone = True

				CustomDraw.FillControlWithBorder(Panel1, False, False, 0, Nothing)
				CustomDraw.FillControlWithBorder(Me, False, True, 5, Nothing)
			End If
		End Sub
	End Class
End Namespace
