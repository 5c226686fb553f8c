''' <summary>
''' Holds 18 period amounts (slots 0 to 17) with an opening balance. Totals are rounded to
''' DecPlaces.
''' </summary>
Public Class clsPeriodFigures

	' local variable(s) to hold property value(s)
	Private m_dPeriodAmount(17) As Double
	Private m_dOpeningBalance As Double
	''' <summary>
	''' Selects the slot that PeriodAmount reads and writes, so set it before each access.
	''' </summary>
	Private m_iPeriodIndex As Integer
	Private m_dAdjustmentPeriod As Double
	Private m_iDecPlaces As Integer
	Private m_bIsDataSet As Boolean
	' local variable(s) to hold property value(s)
	Private m_iLastPeriod As Integer
	Private m_sDescription As String = ""

	Public Property Description() As String
		Get
			Return m_sDescription
		End Get
		Set(ByVal value As String)
			m_sDescription = value
		End Set
	End Property

	Public Property LastPeriod() As Integer
		Get
			LastPeriod = m_iLastPeriod
		End Get
		Set(ByVal Value As Integer)
			m_iLastPeriod = Value
		End Set
	End Property

	Public Property IsDataSet() As Boolean
		Get
			IsDataSet = m_bIsDataSet
		End Get
		Set(ByVal Value As Boolean)
			m_bIsDataSet = Value
		End Set
	End Property


	''' <summary>
	''' sets / gets the decimal place for this period
	''' </summary>
	''' <value>Decimal Place</value>
	''' <returns>The currencies decimal place</returns>
	Public Property DecPlaces() As Integer
		Get
			DecPlaces = m_iDecPlaces
		End Get
		Set(ByVal Value As Integer)
			m_iDecPlaces = Value
		End Set
	End Property

	Public Property AdjustmentPeriod() As Double
		Get
			AdjustmentPeriod = m_dAdjustmentPeriod
		End Get
		Set(ByVal Value As Double)
			m_dAdjustmentPeriod = Value
		End Set
	End Property

	Public Property OpeningBalance() As Double
		Get
			OpeningBalance = m_dOpeningBalance
		End Get
		Set(ByVal Value As Double)
			m_dOpeningBalance = Value
		End Set
	End Property
	Public ReadOnly Property ClosingBalance() As Double
		Get
			' Example: amounts 10.25 and 5.5 with LastPeriod 2, opening balance 100 and
			' DecPlaces 2 give 115.75.
			ClosingBalance = Math.Round(YearTotal() + OpeningBalance, DecPlaces)
		End Get
	End Property

	''' <summary>
	''' Property to set or get the current period
	''' </summary>
	''' <value>The current period </value>
	''' <returns>The current period</returns>
	''' <remarks>
	''' </remarks>
	Public Property PeriodIndex() As Integer
		Get
			PeriodIndex = m_iPeriodIndex
		End Get
		Set(ByVal Value As Integer)
			m_iPeriodIndex = Value
		End Set
	End Property


	''' <summary>
	''' sets / gets the amount of the current period.
	''' </summary>
	''' <value>The amount of the current period</value>
	Public Property PeriodAmount() As Double
		Get
			' An index outside 0 to 17 raises an error here.
			PeriodAmount = m_dPeriodAmount(m_iPeriodIndex)
		End Get
		Set(ByVal Value As Double)
			m_dPeriodAmount(m_iPeriodIndex) = Value
		End Set
	End Property

	''' <summary>
	''' Gets the total amount up to the specified period
	''' </summary>
	''' <value></value>
	''' <returns>the total amount up to the specified period</returns>
	''' <remarks>
	''' </remarks>
	Default Public ReadOnly Property YTDTotal(ByVal iCurrentPeriod As Integer) As Double
		Get

			On Error GoTo ErrorHandler

			Dim dTotal As Double = 0.0#
			Dim iLoop As Integer

			' Adds slots 0 to iCurrentPeriod - 1, so 3 adds the first three slots and 0 or
			' less returns 0. Values above 18 run past the array.
			For iLoop = 0 To iCurrentPeriod - 1
				' The total is rounded after each addition. With DecPlaces 0, adding 0.4 and
				' 0.4 gives 0, where rounding once at the end would give 1.
				dTotal = Math.Round(dTotal + m_dPeriodAmount(iLoop), DecPlaces)
			Next

			YTDTotal = dTotal

			On Error GoTo 0
			Exit Property

ErrorHandler:
			On Error GoTo 0
			' Any error, including an index past 17, is raised again as a plain Exception
			' naming this property.
			Throw New Exception("YTDTotal" & " of Class Module clsPeriodFigures" & " Line#:" & CStr(Erl))

		End Get

	End Property

	''' <summary>
	''' Gets year total of (this class' member array variable), m_dPeriodAmount.
	''' </summary>
	''' <returns>Returns the sum total of m_dPeriodAmount values up to the last period.</returns>
	Public Function YearTotal() As Double

		'Description:   Get the total for the year so far.
		'Returns:       Returns year total of m_dPeriodAmount.

		On Error GoTo ErrorHandler

		Dim dTempYearTotal As Double = 0.0#
		Dim lCounter As Integer

		'Calculate year total up to the last period.

		For lCounter = 0 To LastPeriod - 1
			' Slots from LastPeriod onward are left out of the year total, and so also out of
			' ClosingBalance.
			dTempYearTotal = Math.Round(dTempYearTotal + m_dPeriodAmount(lCounter), DecPlaces)
		Next

		YearTotal = dTempYearTotal

		On Error GoTo 0
		Exit Function

ErrorHandler:
		On Error GoTo 0
		Throw New Exception("YearTotal" & " of Class Module clsPeriodFigures" & " Line#:" & CStr(Erl))

	End Function

	''' <summary>
	''' Copy another data set to this class
	''' </summary>
	''' <param name="oPeriodFigures">The perioddata to copy into this one</param>
	''' <remarks>
	''' </remarks>
	Public Sub CopyFrom(ByRef oPeriodFigures As clsPeriodFigures)

		On Error GoTo ErrorHandler

		With oPeriodFigures

			' PeriodIndex is moved on both objects, so the source and this object are both
			' left at 17 afterwards.
			For iIndex As Integer = 0 To 17

				.PeriodIndex = iIndex
				Me.PeriodIndex = .PeriodIndex
				Me.PeriodAmount = .PeriodAmount

			Next

			Me.OpeningBalance = .OpeningBalance
			Me.AdjustmentPeriod = .AdjustmentPeriod
			Me.IsDataSet = .IsDataSet
			Me.DecPlaces = .DecPlaces
			Me.LastPeriod = .LastPeriod
			Me.Description = .Description

		End With

		On Error GoTo 0
		Exit Sub

ErrorHandler:
		On Error GoTo 0
		Throw New Exception("CopyFrom" & " of Class Module clsPeriodFigures" & " Line#:" & CStr(Erl))

	End Sub

	''' <summary>
	''' Reset containing values for this class.
	''' </summary>
	''' <remarks>
	''' </remarks>
	Public Sub Reset()

		On Error GoTo ErrorHandler

		' Leaves DecPlaces and LastPeriod unchanged, and leaves PeriodIndex at 17.
		For PeriodIndex As Integer = 0 To 17
			Me.PeriodIndex = PeriodIndex
			Me.PeriodAmount = 0
		Next

		Me.OpeningBalance = 0.0#
		Me.AdjustmentPeriod = 0.0#
		Me.Description = String.Empty
		Me.IsDataSet = False

		On Error GoTo 0
		Exit Sub

ErrorHandler:
		On Error GoTo 0
		Throw New Exception("Reset" & " of Class Module clsPeriodFigures" & " Line#:" & CStr(Erl))

	End Sub

	''' <summary>
	''' Debug print the contents of the entity.
	''' </summary>
	Public Sub DebugPrint()

		Dim sResult As New System.Text.StringBuilder

		On Error GoTo ErrorHandler

		sResult = New System.Text.StringBuilder(System.String.Empty)

		For PeriodIndex As Integer = 0 To 17
			' Moves the shared PeriodIndex, leaving it at 17 afterwards.
			Me.PeriodIndex = PeriodIndex
			sResult.Append("Period Amount:" & Me.PeriodAmount & " ")
		Next

		On Error GoTo 0
		Exit Sub

ErrorHandler:
		On Error GoTo 0
		Throw New Exception("DebugPrint" & " of Class Module clsPeriodFigures" & " Line#:" & CStr(Erl))

	End Sub

End Class
