' Works out, for each ledger, the span of financial periods in which postings are allowed and the
' calendar dates that span covers, and tests periods and dates against it. ValidPeriod applies the
' range expression from a subclass's PeriodRange to that subclass's CurrentPeriod and wraps
' periods across year ends using per-year last-period settings. It then turns the periods into
' dates through the CeCalendarDAO lookup. Subclasses differ only in which settings give the
' current period and range, or in fixing the range to CURRENT. CeCalendarDAO must be set before
' any date method runs.
Imports Prilelia.IxleVo.Common.Core
Imports Prilelia.IxleVo.Finance.Types.CE
Imports Prilelia.IxleVo.Finance.Common.Exceptions

Namespace Validation.PeriodDates

    ''' <summary>
    ''' Lookup define format of the period range to check period is valid
    ''' </summary>
    Public Class SLValidPeriod
        Inherits ValidPeriod
        Public Sub New()
            MyBase.New
        End Sub
        Protected Overrides ReadOnly Property CurrentPeriod() As FinancialPeriod
            Get
                Return New FinancialPeriod(SageConfig.GetShort("SLPERIOD"), SageConfig.GetShort("SLYEAR"))
            End Get
        End Property

        Protected Overrides ReadOnly Property PeriodRange() As String
            Get
                ' The range key is the ledger prefix followed by UserGroup; for example, group A
                ' reads SLPERSA. The NL, CB and PL classes follow the same pattern.
                Return SageConfig.GetString("SLPERS" & UserGroup)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Lookup define format of the period range to check period is valid
    ''' </summary>
    Public Class NLValidPeriod
        Inherits ValidPeriod

        Public Sub New()
            MyBase.New()
        End Sub
        Protected Overrides ReadOnly Property CurrentPeriod() As FinancialPeriod
            Get
                Return New FinancialPeriod(SageConfig.GetShort("NLPERIOD"), SageConfig.GetShort("NLYEAR"))
            End Get
        End Property

        Protected Overrides ReadOnly Property PeriodRange() As String
            Get
                Return SageConfig.GetString("NLPERS" & UserGroup)
            End Get
        End Property

        ''' <summary>
        ''' Returns the default last period for the financial year.
        ''' </summary>
        ''' <returns>Returns the default last period.</returns>
        Public Overrides Function GetDefaultLastPeriod() As Short
            ' A non-blank NLLASTPER setting takes precedence over the shared LASTPERIOD default. A
            ' non-numeric value makes the conversion throw InvalidCastException.
            Dim dflt As String = SageConfig.GetString("NLLASTPER", "")
            If String.IsNullOrWhiteSpace(dflt) Then
                Return MyBase.GetDefaultLastPeriod()
            Else
                Return CType(dflt, System.Int16)
            End If
        End Function
    End Class

    ''' <summary>
    ''' Lookup define format of the period range to check period is valid
    ''' </summary>
    Public Class NLValidCurrentPeriod
        Inherits NLValidPeriod

        Public Sub New()
            MyBase.New()
        End Sub
        
        ''' <summary>
        ''' Fixing the range to CURRENT limits the allowed span to the single current NL period,
        ''' whatever the NLPERS settings hold.
        ''' </summary>
        Protected Overrides ReadOnly Property PeriodRange() As String
            Get
                Return "CURRENT"
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Lookup define format of the period range to check period is valid
    ''' </summary>
    Public Class CBValidPeriod
        Inherits ValidPeriod
        Private _currentPeriod As FinancialPeriod
        Protected Overrides ReadOnly Property CurrentPeriod() As FinancialPeriod
            Get
                ' The period is rebuilt from CBPERIOD and CBYEAR on every read; the stored field
                ' is never reused.
                _currentPeriod = New FinancialPeriod(SageConfig.GetShort("CBPERIOD"), SageConfig.GetShort("CBYEAR"))
                Return _currentPeriod

            End Get
        End Property

        Protected Overrides ReadOnly Property PeriodRange() As String
            Get
                Return SageConfig.GetString("CBPERS" & UserGroup)
            End Get
        End Property

    End Class

    ''' <summary>
    ''' Lookup define format of the period range to check period is valid
    ''' </summary>
    Public Class PLValidPeriod
        Inherits ValidPeriod

        Public Sub New()
            MyBase.New
        End Sub
        Protected Overrides ReadOnly Property CurrentPeriod() As FinancialPeriod
            Get
                Return New FinancialPeriod(SageConfig.GetShort("PLPERIOD"), SageConfig.GetShort("PLYEAR"))
            End Get
        End Property

        Protected Overrides ReadOnly Property PeriodRange() As String
            Get
                Return SageConfig.GetString("PLPERS" & UserGroup)
            End Get
        End Property

    End Class

    ''' <summary>
    ''' Lookup define format of the period range to check period is valid
    ''' </summary>
    ''' <remarks>Used for Adjustments in Cash Book, Nominal Ledger and Sales Ledger</remarks>
    Public Class ValidAdjustmentPeriod

        Inherits ValidPeriod
        Private _currentPeriod As FinancialPeriod
        Public Sub New()
            MyBase.New()
        End Sub
        ''' <summary>
        ''' Get the last period of the previous financial year.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Protected Overrides ReadOnly Property CurrentPeriod() As FinancialPeriod
            Get
                ' This is computed once and cached, so later changes to NLYEAR do not move it for
                ' this instance. With the CURRENT range, it allows only the last period of the
                ' year before NLYEAR.
                If _currentPeriod Is Nothing Then
                    Dim lastYear As Short = GetLastYear(SageConfig.GetShort("NLYEAR"))
                    _currentPeriod = New FinancialPeriod(GetLastPeriod(lastYear), lastYear)
                End If
                Return _currentPeriod

            End Get
        End Property

        Protected Overrides ReadOnly Property PeriodRange() As String
            Get
                Return "CURRENT"
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Checks if a period is valid based on Financial years.
    ''' </summary>
    Public MustInherit Class ValidPeriod
        Inherits SageBusinessObject
        Implements IValidPeriod

        Private _ceCalendarDAO As ICECalendarDAO
        Public Property CeCalendarDAO() As ICECalendarDAO
            Get
                Return _ceCalendarDAO
            End Get
            Set(ByVal value As ICECalendarDAO)
                _ceCalendarDAO = value
            End Set
        End Property

        ''' <summary>
        ''' Convert a 2-digit year to the given century.
        ''' </summary>
        ''' <param name="year">The 2-digit year.</param>
        ''' <returns>The equivalent 4-digit year.</returns>
        ''' <remarks>This assumes that if year less than 50 the century is 2000.</remarks>
        Public Shared Function ConvertToCentury(ByVal year As Int16) As Int16
            ' For example, 49 gives 2049 and 50 gives 1950.
            If year < 50 Then
                Return CType(year + 2000, Int16)
            Else
                Return CType(year + 1900, Int16)
            End If
        End Function

        Private _userGroup As String
        ''' <summary>
        ''' UserGroup is appended to each ledger's range setting key, so user groups can have
        ''' different allowed ranges.
        ''' </summary>
        Public Property UserGroup() As String Implements IValidPeriod.UserGroup
            Get
                Return Me._userGroup
            End Get
            Set(ByVal value As String)
                _userGroup = value
            End Set
        End Property

        ''' <summary>
        ''' Both ends are inclusive. With a range from period 11 of 2023 to period 2 of 2024, period
        ''' 12 of 2023 is neither before the start nor after the end, so InRange is True.
        ''' </summary>
        Public Function CheckPeriodInRange(ByVal periodToCheck As FinancialPeriod) As InPeriodRange Implements IValidPeriod.CheckPeriodInRange
            Dim pr As New InPeriodRange(GetAllowedDateRange())
            If PriorPeriod(periodToCheck, pr.StartPeriod) Then
                pr.InRange = False
            ElseIf AfterPeriod(periodToCheck, pr.EndPeriod) Then
                pr.InRange = False
            Else

                pr.InRange = True

            End If
            Return pr
        End Function

        ''' <summary>
        ''' Both bounds are inclusive. The range and its dates are rebuilt from settings and the
        ''' calendar on every call.
        ''' </summary>
        Public Function CheckDateInRange(ByVal dateToCheck As Date) As Boolean Implements IValidPeriod.CheckDateInRange
            Dim pr As PeriodRange = GetAllowedDateRange()
            Return dateToCheck >= pr.StartDate And dateToCheck <= pr.EndDate
        End Function

        Public Function CheckDateInGetRange(ByVal dateToCheck As Date) As InPeriodRange Implements IValidPeriod.CheckDateInGetRange
            Dim pr As PeriodRange = GetAllowedDateRange()
            Dim ipr As New InPeriodRange(pr)
            ipr.InRange = dateToCheck >= pr.StartDate And dateToCheck <= pr.EndDate

            Return ipr
        End Function

        ''' <summary>
        ''' A range expression is CURRENT, a single signed offset, or two such terms joined by TO.
        ''' </summary>
        Protected MustOverride ReadOnly Property PeriodRange() As String

        Public Function GetAllowedDateRange() As PeriodRange Implements IValidPeriod.GetAllowedDateRange
            Dim allowedDates As New PeriodRange
            Dim startRange As New FinancialPeriod
            Dim stringRange As String
            Dim dotIndex As Int16
            Dim sRange As String
            Dim eRange As String
            Dim aRange As String
            ' CURRENT or a blank value gives just the current period. Other forms are offsets from
            ' the current period number, applied within the current year.
            stringRange = PeriodRange.Trim
            With allowedDates

                If stringRange = "CURRENT" Or String.IsNullOrWhiteSpace(stringRange) Then
                    .StartPeriod = CurrentPeriod
                    .EndPeriod = CurrentPeriod
                Else
                    ' "TO" is matched in any case and must have text before it; a single value
                    ' without it gives that one period.
                    dotIndex = CType(stringRange.IndexOf("TO", StringComparison.OrdinalIgnoreCase), Int16)
                    ' Example with current period 2 of 2024 and 12 periods in 2023: "-3 TO
                    ' CURRENT" gives a start of 2 - 3 = -1, which CorrectForEndofYear wraps to
                    ' period 11 of 2023. The end is period 2 of 2024.
                    If dotIndex > 0 Then
                        sRange = stringRange.Substring(0, dotIndex).Trim()
                        eRange = stringRange.Substring(dotIndex + 2).Trim()
                        If Not (sRange = "CURRENT") Then
                            .StartPeriod = New FinancialPeriod(AdjustPeriod(CurrentPeriod.Period, sRange), CurrentPeriod.FinancialYear)
                        Else
                            .StartPeriod = CurrentPeriod
                        End If
                        If Not (eRange = "CURRENT") Then
                            .EndPeriod = New FinancialPeriod(AdjustPeriod(CurrentPeriod.Period, eRange), CurrentPeriod.FinancialYear)

                        Else
                            .EndPeriod = CurrentPeriod
                        End If
                    Else
                        .StartPeriod = New FinancialPeriod(AdjustPeriod(CurrentPeriod.Period, stringRange), CurrentPeriod.FinancialYear)
                        .EndPeriod = New FinancialPeriod(AdjustPeriod(CurrentPeriod.Period, stringRange), CurrentPeriod.FinancialYear)
                    End If
                    ' Offsets can push a period below 1 or past the year's last period, so both
                    ' ends are wrapped into a real year here.
                    CorrectForEndofYear(.StartPeriod)
                    CorrectForEndofYear(.EndPeriod)
                End If
                ' The end date is the calendar date of the period after EndPeriod, less one day.
                ' In the example above, the end date is the day before the date of period 3 of
                ' 2024.
                startRange.FinancialYear = allowedDates.EndPeriod.FinancialYear
                startRange.Period = CType(allowedDates.EndPeriod.Period + 1, Int16)
                CorrectForEndofYear(startRange)

                aRange = SageConfig.GetString("FINPERCAL")
                .StartDate = FindPeriodDate(.StartPeriod, aRange)
                .EndDate = FindPeriodDate(startRange, aRange).AddDays(-1)


            End With
            Return allowedDates
        End Function

        Public Function FindPeriodDate(ByVal finper As FinancialPeriod) As Date Implements IValidPeriod.FindPeriodDate
            Return FindPeriodDate(finper, SageConfig.GetString("FINPERCAL"))
        End Function

        Public Function FindPeriodDate(ByVal finper As FinancialPeriod, ByVal calendar As String) As Date Implements IValidPeriod.FindPeriodDate
            Dim dDate As Date
            ' Period numbers are zero-padded to two digits for the lookup; for example, 3 becomes
            ' "03". A missing calendar entry throws ValidPeriodMissingException.
            Dim period As String = finper.Period.ToString("D2")
            Dim periodDTO As CECalendarDTO = CeCalendarDAO.FindPeriod(period, finper.FinancialYear.ToString, calendar)
            If periodDTO Is Nothing Then
                Throw New ValidPeriodMissingException(period, finper.FinancialYear.ToString, calendar)
            Else
                ' The stored date is read as eight digits: "20240131" becomes "2024-0131" and then
                ' "2024-01-31" before parsing. A date that does not parse falls through to the
                ' ValidPeriodException below.
                If Date.TryParse(periodDTO.PeriodDate.Insert(4, "-").Insert(7, "-"), dDate) Then
                    Return dDate
                End If
            End If
            Throw New ValidPeriodException("Invalid date in cecaldrm table:" & periodDTO.PeriodDate)
        End Function

        Private Function AdjustPeriod(ByVal period As Integer, ByVal adjustment As String) As Integer
            ' Text containing a plus adds the number to the period. Anything else has its minus
            ' signs removed and is subtracted, so on period 5 "+2" gives 7, while "-3" and a bare
            ' "3" both give 2. Text that is not an integer throws ValidPeriodException.
            If adjustment.Contains("+") Then
                Dim adjust As Integer
                If Integer.TryParse(adjustment.Replace("+", ""), adjust) Then
                    Return period + adjust
                Else
                    Throw New ValidPeriodException("Invalid from in period range")
                End If
            Else
                Dim adjust As Integer
                If Integer.TryParse(adjustment.Replace("-", ""), adjust) Then
                    Return period - adjust
                Else
                    Throw New ValidPeriodException("Invalid from in period range")
                End If

            End If

        End Function

        Protected Sub CorrectForEndofYear(ByVal period As FinancialPeriod)
            With period
                ' The loops let offsets spanning several years wrap fully. With 12 periods a year,
                ' period 14 of 2024 becomes period 2 of 2025, and period 0 of 2024 becomes period
                ' 12 of 2023. The object passed in is changed in place.
                Do While .Period <= 0
                    .FinancialYear -= 1
                    .Period += GetLastPeriod(.FinancialYear)
                Loop


                Do While .Period > GetLastPeriod(.FinancialYear)
                    .Period -= GetLastPeriod(.FinancialYear)
                    .FinancialYear += 1
                Loop
            End With

        End Sub

        Protected Function GetLastPeriod(ByVal forYear As Int16) As Int16
            Dim yearString As String
            ' The settings key uses the last two digits of the year; for example, 2024 reads
            ' LASTPER24 and 1999 reads LASTPER99. GetDefaultLastPeriod is passed as the default
            ' argument.
            If forYear >= 2000 Then
                yearString = (forYear - 2000).ToString("D2")
            Else
                yearString = (forYear - 1900).ToString("D2")
            End If
            Dim periodKey As String = "LASTPER" & yearString

            Return CType(SageConfig.GetString(periodKey, GetDefaultLastPeriod), Int16)

        End Function

        Public Overridable Function GetDefaultLastPeriod() As Int16 Implements IValidPeriod.GetDefaultLastPeriod
            Return SageConfig.GetShort("LASTPERIOD")
        End Function

        Protected Function GetLastYear(ByVal currentYear As Int16) As Int16

            Dim lastYear As Int32 = currentYear - 1

            ' A year of 0 becomes 99; any other value simply drops by one.
            If lastYear < 0 Then
                lastYear = lastYear + 100
            End If

            Return CType(lastYear, Int16)

        End Function

        Public Sub New()
            MyBase.New()
        End Sub

        Public Function PriorPeriod(ByVal comparePeriod As FinancialPeriod) As Boolean Implements IValidPeriod.PriorPeriod
            Return PriorPeriod(comparePeriod, CurrentPeriod)
        End Function


        Public Function PriorPeriod(ByVal comparePeriod As FinancialPeriod, ByVal toPeriod As FinancialPeriod) As Boolean
            ' The year decides first and the period only breaks a tie, so period 12 of 2023 is
            ' before period 1 of 2024. An equal period is neither before nor after.
            If comparePeriod.FinancialYear < toPeriod.FinancialYear Then
                Return True
            ElseIf comparePeriod.FinancialYear = toPeriod.FinancialYear Then
                If comparePeriod.Period < toPeriod.Period Then
                    Return True
                End If
            End If
            Return False
        End Function

        Public Function AfterPeriod(ByVal comparePeriod As FinancialPeriod, ByVal toPeriod As FinancialPeriod) As Boolean
            If comparePeriod.FinancialYear > toPeriod.FinancialYear Then
                Return True
            ElseIf comparePeriod.FinancialYear = toPeriod.FinancialYear Then
                If comparePeriod.Period > toPeriod.Period Then
                    Return True
                End If
            End If
            Return False
        End Function

        ''' <summary>
        ''' GetAllowedDateRange reads this several times. Every subclass except
        ''' ValidAdjustmentPeriod builds a new object from settings on each read.
        ''' </summary>
        Protected MustOverride ReadOnly Property CurrentPeriod() As FinancialPeriod
    End Class

End Namespace
