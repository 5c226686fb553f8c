' A modal dialog for reviewing and editing a journal's header fields: number, action, description,
' year, period and dates. The caller sets NLJrnDTO and the option properties, then calls Display.
' Display copies the DTO into the controls, builds the year and action lists and blocks in
' ShowDialog. OK checks the year code, writes the controls back into that same DTO and sets
' OKSelected, while Cancel only hides the form with OKSelected False. Choosing year "A" or "O"
' locks period, action and effective date through SetYearOverrides, which gets the year-end date
' from the host through YearChanged.
Imports Prilelia.IxleVo.Finance.Types.GL
Imports C1.Win.C1List
Imports Prilelia.IxleVo.Finance.Types.Financial


Friend Class FrmConfirmSave
	Inherits System.Windows.Forms.Form

	''' <summary>
	''' Raised by SetYearOverrides with the chosen year; a handler returns the year-end date in
	''' dNewDate, which becomes the effective date for year "A".
	''' </summary>
	Public Event YearChanged(ByRef sNewYear As String, ByRef dNewDate As Date)

	Private blflag As Boolean     'KLUDGE

	Private m_bIsInputEffectiveDate As boolean
	Private m_bAdjustmentJournalAllowed As boolean
	Private m_sDateFormat As DateTimePickerFormat
	Private m_bOpeningBalanceJournalAllowed As boolean
	Private m_bOKSelected As boolean
	Private m_sSheetName As string

	''' <summary>
	''' Must be set before Display, which reads it. PopulateDTO writes edits back into this same
	''' object only when OK is accepted.
	''' </summary>
	Private m_objNLJrnDTO As NLJournalDTO

	Public Property NLJrnDTO() As NLJournalDTO
		Get
			NLJrnDTO = m_objNLJrnDTO
		End Get
		Set(ByVal Value As NLJournalDTO)
			m_objNLJrnDTO = Value
		End Set
	End Property

	Public Property SheetName() As string
		Get
			SheetName = m_sSheetName
		End Get

		Set(ByVal Value As string)
			m_sSheetName = Value
		End Set
	End Property

	Public Property OKSelected() As Boolean
		Get
			Return m_bOKSelected
		End Get
		Set(ByVal Value As Boolean)
			m_bOKSelected = Value
		End Set
	End Property

	Public Property OpeningBalanceJournalAllowed() As Boolean
		Get
			OpeningBalanceJournalAllowed = m_bOpeningBalanceJournalAllowed
		End Get
		Set(ByVal Value As Boolean)
			m_bOpeningBalanceJournalAllowed = Value
		End Set
	End Property

	Public Property DateFormat() As DateTimePickerFormat
		Get
			DateFormat = m_sDateFormat
		End Get
		Set(ByVal Value As DateTimePickerFormat)
			m_sDateFormat = Value
		End Set
	End Property


	Public Property AdjustmentJournalAllowed() As Boolean
		Get
			AdjustmentJournalAllowed = m_bAdjustmentJournalAllowed
		End Get
		Set(ByVal Value As Boolean)
			m_bAdjustmentJournalAllowed = Value
		End Set
	End Property


	Public Property IsInputEffectiveDate() As Boolean
		Get
			IsInputEffectiveDate = m_bIsInputEffectiveDate
		End Get

		Set(ByVal Value As Boolean)
			m_bIsInputEffectiveDate = Value
		End Set
	End Property

	''' <summary>
	''' The year text is placed in TDBCYear before its item list is built, so a preloaded "A" or "O"
	''' survives when that journal type is allowed.
	''' </summary>
	Public Sub Display(ByRef sCompany As String)
		'set screen objects to dto
		With m_objNLJrnDTO
			TxtJnl.Text = .ItemNo
			cmbAction.Text = .ActionIndicator
			TxtDesc.Text = .Description
			TDBCYear.Text = .TransYear
			comboPeriod.Text = .TransPeriod
			Try
				' If Dated has no value, the picker starts on today, and any failure to assign the
				' date also falls back to today.
				TDBDate.Value = CDate(IIf(.Dated.HasValue, .Dated, Today))
			Catch ex As System.Exception
				TDBDate.Value = Today
			End Try

			txtSheet.Text = Me.SheetName
			' Both pickers share one display format, so the journal date and the effective date
			' always look alike.
			TDBDEffectiveDate.Format = Me.DateFormat ' Set date format from excel settings
			TDBDate.Format = Me.DateFormat ' Set date format from excel settings

			' With no sheet name the sheet box is hidden instead of shown empty.
			If String.IsNullOrEmpty(SheetName) Then
				txtSheet.Visible = False
			Else
				txtSheet.Visible = True
			End If

			lblEffectiveDate.Visible = Me.IsInputEffectiveDate
			TDBDEffectiveDate.Visible = Me.IsInputEffectiveDate

			If (Me.IsInputEffectiveDate) Then
				TDBDEffectiveDate.Value = Me.EffectiveDate(If(.Dated.HasValue, .Dated.Value, Today.Date))
				' The initial lock for a preloaded "A" or "O" year happens only when
				' effective-date input is on, and only where that year type is allowed: one that is
				' not is cleared below, and leaves period, action and effective date as they are.
				If Not (.TransYear = "A" And Not Me.AdjustmentJournalAllowed) And Not (.TransYear = "O" And Not Me.OpeningBalanceJournalAllowed) Then Me.SetYearOverrides(.TransYear)
			End If

			' Each entry puts its year code before the ';', and that code is what CmdOk_Click
			' checks and PopulateDTO stores. The blank first entry means this year.
			With Me.TDBCYear
				.DataMode = DataModeEnum.AddItem
				.AddItem(" ; This year ")
				If (Me.AdjustmentJournalAllowed) Then
					.AddItem("A; Adjustment")
				Else
					If TDBCYear.Text = "A" Then
						TDBCYear.Text = ""
					End If
				End If
				If (Me.OpeningBalanceJournalAllowed) Then
					.AddItem("O; Opening Balance")
				Else
					If TDBCYear.Text = "O" Then
						TDBCYear.Text = ""
					End If
				End If

				.AddItem("N; Next Year")

				.Columns(0).DataWidth = 100
			End With

			' The action list is rebuilt with a leading blank, which PopulateDTO treats as keeping
			' the DTO's action.
			Me.AddItemsToCombo(Me.cmbAction, New String() {"REC", "REV"})


			txtCompany.Text = sCompany ' Set company to current selected company in excel.
		End With
		' Blocks until OK or Cancel hides the form; the caller then reads OKSelected and NLJrnDTO.
		ShowDialog()

	End Sub

	Private Sub AddItemsToCombo(ByVal ctlCombo As ComboBox, ByVal items As IEnumerable(Of String))
		ctlCombo.Items.Clear()
		ctlCombo.Items.Add("")

		For Each item As String In items
			ctlCombo.Items.Add(item)
		Next
	End Sub

	''' <summary>
	''' An unset Date, which equals CDate("00:00:00") at midnight of the default date, is replaced
	''' by today; any other date passes through unchanged.
	''' </summary>
	Private Function EffectiveDate(ByRef dDate As Date) As Date
		EffectiveDate = CDate(IIf(dDate = CDate("00:00:00"), Today, dDate))
	End Function

	''' <summary>
	''' Dated is taken from the journal date picker first and then overwritten by the effective date
	''' when effective-date input is on, so only one of the two pickers is ever stored.
	''' </summary>
	Private Sub PopulateDTO()
		Try
			With m_objNLJrnDTO
				' A blank journal number clears ItemNo, and a blank year (this year) clears TransYear.
				' Other blank fields leave the DTO value unchanged.
				If Not string.IsNullOrEmpty(TxtJnl.Text.Trim()) Then .ItemNo = TxtJnl.Text Else .ItemNo = Nothing
				If Not string.IsNullOrEmpty(cmbAction.Text.Trim()) Then .ActionIndicator = cmbAction.Text
				If Not string.IsNullOrEmpty(TxtDesc.Text) Then .Description = TxtDesc.Text.Trim()
				If Not string.IsNullOrEmpty(Me.TDBCYear.Text.Trim()) Then .TransYear = Me.TDBCYear.Text Else .TransYear = Nothing
				If Not string.IsNullOrEmpty(Me.comboPeriod.Text.Trim()) Then .TransPeriod = Me.comboPeriod.Text
				.Dated = TDBDate.Value
				If (Me.IsInputEffectiveDate) Then
					.Dated = Me.TDBDEffectiveDate.Value
				End If
			End With

		Catch ex As Exception
			Throw ex
		End Try
	End Sub

	''' <summary>
	''' The controls are re-enabled before the event, so every year choice starts unlocked and only
	''' "A" or "O" disables them again. If no handler sets dYearEndDate, year "A" gets the default
	''' Date as its effective date.
	''' </summary>
	Private Sub SetYearOverrides(ByRef sSelectedItem As String)
		Dim dYearEndDate As Date

		Me.EnableOtherOptions(True)
		RaiseEvent YearChanged(sSelectedItem, dYearEndDate)

		If sSelectedItem = "A" Then
			If (Me.IsInputEffectiveDate) Then
				TDBDEffectiveDate.Value = dYearEndDate
			End If

			' m_bLockingYearApplied records that a locking year was applied. The next non-locking year then
			' restores period, action and effective date from the DTO once.
			m_bLockingYearApplied = True
			comboPeriod.Text = ""
			EnableOtherOptions(False)

		Else
			' Unlike "A", year "O" leaves the effective date alone and resets the action to the
			' DTO's value.
			If sSelectedItem = "O" Then
				m_bLockingYearApplied = True
				comboPeriod.Text = ""
				cmbAction.Text = m_objNLJrnDTO.ActionIndicator

				EnableOtherOptions(False)

			Else
				' For example, choosing "A" and then blank restores period, action and effective
				' date from the DTO once; choosing blank a second time keeps whatever the user has
				' typed since.
				If m_bLockingYearApplied Then
					If (Me.IsInputEffectiveDate) Then
						TDBDEffectiveDate.Value = Me.EffectiveDate(CDate(IIf(m_objNLJrnDTO.Dated.HasValue, m_objNLJrnDTO.Dated.Value, Today.Date)))
					End If
					m_bLockingYearApplied = False
					comboPeriod.Text = m_objNLJrnDTO.TransPeriod
					cmbAction.Text = m_objNLJrnDTO.ActionIndicator
				End If

			End If
		End If

	End Sub

	''' <summary>
	''' The effective-date picker is only touched when it is shown.
	''' </summary>
	Private Sub EnableOtherOptions(ByRef bEnable As boolean)
		If (Me.IsInputEffectiveDate) Then
			TDBDEffectiveDate.Enabled = bEnable
		End If
		comboPeriod.Enabled = bEnable
		cmbAction.Enabled = bEnable
	End Sub

	''' <summary>
	''' Enter and Escape act as the OK and Cancel buttons.
	''' </summary>
	Private Sub FrmConfirmSave_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
		If e.KeyChar = Chr(Keys.Enter) Then
			e.Handled = True
			CmdOk.PerformClick()
		ElseIf e.KeyChar = Chr(Keys.Escape) Then
			e.Handled = True
			CmdCancel.PerformClick()
		End If
	End Sub

	Private Sub FrmConfirmSave_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
		Me.Text = lblTitle.Text
	End Sub

	Dim isDone As Boolean = False

	Private Sub frmWebserviceSettings_Paint(ByVal sender As Object, ByVal e As PaintEventArgs) Handles Me.Paint
		If Not isDone Then
			isDone = True
		End If
	End Sub

	''' <summary>
	''' Clicking the close panel behaves exactly like Cancel.
	''' </summary>
	Private Sub grpClose_Click(sender As Object, e As EventArgs) Handles pnlClose.Click
		CmdCancel.PerformClick()
	End Sub


	Function InternalShowMe() As boolean
		Me.Text = lblTitle.Text
		ShowDialog()
	End Function

    ''' <summary>
    ''' For example, year "A" with AdjustmentJournalAllowed False makes every clause true, so the
    ''' warning is shown and the DTO is left untouched.
    ''' </summary>
    Private Sub CmdOk_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CmdOk.Click
        blflag = True
        ' Only blank, "N", and "A" or "O" where that journal is allowed pass, and the match is
        ' case-sensitive.
        If Not String.IsNullOrEmpty(TDBCYear.Text.Trim()) And
           TDBCYear.Text <> "N" And
           (TDBCYear.Text <> "A" Or Not Me.AdjustmentJournalAllowed) And
           (TDBCYear.Text <> "O" Or Not Me.OpeningBalanceJournalAllowed) Then
            Global.Prilelia.Wpf.CustomMessage.ShowMessage("Invalid Value", "Validation error", MessageBoxIcon.Warning, MessageBoxButtons.OK, MessageBoxDefaultButton.Button1)
            TDBCYear.Focus()
            Exit Sub
        End If

        ' The DTO is filled before the form closes, so the caller sees the edited values as soon
        ' as ShowDialog returns.
        Call PopulateDTO()
        Me.Close()
        m_bOKSelected = True

        'OK Clicked
        Me.Hide()

    End Sub

	''' <summary>
	''' PopulateDTO is not called here, so the DTO keeps the values it had before the dialog was
	''' shown.
	''' </summary>
	Private Sub CmdCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CmdCancel.Click
		Me.Hide()
		m_bOKSelected = False
	End Sub

	''' <summary>
	''' Stays False until SetYearOverrides handles "A" or "O".
	''' </summary>
	Private m_bLockingYearApplied As Boolean

	''' <summary>
	''' Re-applies the year locks for whatever year text the combo now holds.
	''' </summary>
	Private Sub TDBCYear_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
		Try
			With TDBCYear

				Call SetYearOverrides(.Text)

			End With
		Catch ex As System.Exception
			Throw ex
		End Try
	End Sub

End Class
