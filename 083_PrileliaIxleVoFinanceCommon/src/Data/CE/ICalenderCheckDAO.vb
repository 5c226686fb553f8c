' Boolean checks against a financial calendar, with periods and years passed as strings and a date
' for FindFinancial, plus three read-only properties that expose a period, a year and a date.
Namespace Data.CE
    Public Interface ICalenderCheckDAO
        Function CheckEffectiveDate(ByVal effPeriod As String, ByVal effYear As String, ByVal currPeriod As String, ByVal currYear As String, ByVal range As String) As Boolean
        Function FindFinancial(ByVal fdate As Date, ByVal fincal As String) As Boolean
        Function FindPeriod(ByVal period As String, ByVal year As String, ByVal fincal As String) As Boolean
        ''' <summary>
        ''' These properties have no setters, so only the implementer can supply their values.
        ''' </summary>
        ReadOnly Property CalendarPeriod As String
        ReadOnly Property CalendarYear As String
        ReadOnly Property PeriodDate As Date
    End Interface
End Namespace
