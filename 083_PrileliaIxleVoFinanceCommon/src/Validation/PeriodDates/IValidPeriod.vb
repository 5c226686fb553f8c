Namespace Validation.PeriodDates
    ''' <summary>
    ''' Implementers answer whether dates and FinancialPeriod values fall within a PeriodRange,
    ''' giving either a Boolean or a richer InPeriodRange result.
    ''' </summary>
    Public Interface IValidPeriod
        Function GetAllowedDateRange() As PeriodRange
        Function CheckDateInRange(ByVal dateToCheck As Date) As Boolean
        Property UserGroup() As String
        Function PriorPeriod(ByVal comparePeriod As FinancialPeriod) As Boolean
        ''' <summary>
        ''' This overload takes a calendar string alongside the period, while the next overload
        ''' takes only the period and leaves the calendar to the implementation.
        ''' </summary>
        Function FindPeriodDate(ByVal finper As FinancialPeriod, ByVal calendar As String) As Date
        Function FindPeriodDate(ByVal finper As FinancialPeriod) As Date
        ''' <summary>
        ''' Returns InPeriodRange rather than a Boolean, as CheckDateInGetRange does;
        ''' CheckDateInRange is the Boolean form.
        ''' </summary>
        Function CheckPeriodInRange(ByVal periodToCheck As FinancialPeriod) As InPeriodRange
        ''' <summary>
        ''' Returns a Short rather than a FinancialPeriod.
        ''' </summary>
        Function GetDefaultLastPeriod() As Short
        Function CheckDateInGetRange(ByVal dateToCheck As Date) As InPeriodRange
    End Interface
End Namespace
