' Reconciles a transaction's effective date with its financial period and year, then checks that
' the resulting period lies in the accepted range. When an effective date is present, or the
' period or year is blank, the period and year are derived from the calendar named by the
' FINPERCAL setting. Otherwise the period and year are normalised and the effective date is
' derived from them through ValidPeriod. Both paths end in the same ValidPeriod.CheckPeriodInRange
' call. CeCalendarDAO and ValidPeriod must be set before Validate runs.
Imports Prilelia.API.Framework
Imports Prilelia.DTO.Base.Core
Imports Prilelia.IxleVo.Common
Imports Prilelia.IxleVo.Common.Data
Imports Prilelia.IxleVo.Finance.Common.Exceptions
Imports Prilelia.IxleVo.Finance.Common.Validation.PeriodDates.ValidPeriod
Imports Prilelia.IxleVo.Finance.Types.CE
Imports Prilelia.IxleVo.Finance.Types.Financial

Namespace Validation
Public MustInherit Class DatesValidator(Of T As {IFinancialTransEffectiveDate, IBusinessObjectWithSource})
    Inherits SEDTOValidator(Of T)

    Private _TodaysDate As ITodaysDate
    Private _CeCalendarDAO As ICECalendarDAO
    Private _ValidPeriod As PeriodDates.IValidPeriod

    Public Property TodaysDate As ITodaysDate
        Get
            Return _TodaysDate
        End Get
        Set(ByVal value As ITodaysDate)
            _TodaysDate = value
        End Set
    End Property

    Public Property CeCalendarDAO As ICECalendarDAO
        Get
            Return _CeCalendarDAO
        End Get
        Set(ByVal Value As ICECalendarDAO)
            _CeCalendarDAO = Value
        End Set
    End Property

    Public Property ValidPeriod As PeriodDates.IValidPeriod
        Get
            Return _ValidPeriod
        End Get
        Set(ByVal Value As PeriodDates.IValidPeriod)
            _ValidPeriod = Value
        End Set
    End Property

    Protected Overrides Function Validate(ByVal nlJournalDTO As T) As Boolean

        ' An effective date takes priority over any period and year already set; a blank period or
        ' year also comes here so that the missing date can be reported.
        If nlJournalDTO.EffectiveDate.HasValue OrElse _
            (String.IsNullOrWhiteSpace(nlJournalDTO.TransPeriod) Or String.IsNullOrWhiteSpace(nlJournalDTO.TransYear)) Then
            ' Reached without a date only when the period or year is blank, so neither side can be
            ' derived.
            If Not nlJournalDTO.EffectiveDate.HasValue Then
                MyBase.AddMessage("ValidDatesPeriodNotFound", "TransPeriod", "TransYear")
                Return False
            End If
            ' Two lookups bound the date: an entry after it must exist, or the end-date message is
            ' added, and the entry before it supplies the period and year, or the start-date
            ' message is added.
            If CeCalendarDAO.ExistsAfterDate(nlJournalDTO.EffectiveDate.Value, _
                SageConfig.GetString("FINPERCAL")) Then
                Dim calendarDTO As CECalendarDTO = _
                    CeCalendarDAO.FirstBeforeDate(nlJournalDTO.EffectiveDate.Value, _
                        SageConfig.GetString("FINPERCAL"))
                If Not calendarDTO Is Nothing Then
                    nlJournalDTO.TransPeriod = calendarDTO.CalendarPeriod
                    nlJournalDTO.TransYear = calendarDTO.CalendarYear
                Else
                    MyBase.AddMessage("ValidDatesStartDateNotFoundEffectiveDate", "EffectiveDate")
                    Return False
                End If
            Else
                MyBase.AddMessage("ValidDatesEndDateNotFoundEffectiveDate", "EffectiveDate")
                Return False
            End If
        Else
            ' The year goes through ConvertToCentury, and the period is left-padded with zeros to
            ' two characters, e.g. "3" becomes "03"; a period already two or more characters long
            ' stays unchanged.
            nlJournalDTO.TransYear = CInt(PeriodDates.ValidPeriod.ConvertToCentury(nlJournalDTO.TransYear))
            nlJournalDTO.TransPeriod = nlJournalDTO.TransPeriod.PadLeft(2, "0"c)
            Try
                nlJournalDTO.EffectiveDate = _
                    ValidPeriod.FindPeriodDate( _
                        New PeriodDates.FinancialPeriod(nlJournalDTO.TransPeriod, nlJournalDTO.TransYear))
            Catch pmex As ValidPeriodMissingException
                ' A missing period becomes a validation message; any other exception passes
                ' unchanged to the caller.
                MyBase.AddMessage("ValidDatesPeriodNotFound", "TransPeriod", "TransYear")
                Return False
            Catch ex As Exception
                Throw
            End Try
        End If

        ' Both branches leave TransPeriod and TransYear set, so the range check always uses the
        ' final period.
        Dim result As PeriodDates.InPeriodRange = _
            ValidPeriod.CheckPeriodInRange( _
                New PeriodDates.FinancialPeriod(nlJournalDTO.TransPeriod, nlJournalDTO.TransYear))

        '         Effective date  is not in range
        If Not result.InRange Then
            ' The message carries the permitted start and end dates, so the user sees the valid
            ' window.
            MyBase.AddMessage("ValidDatesInvalidEffectiveDate", _
                APIUtils.Literal(result.StartDate), _
                APIUtils.Literal(result.EndDate))
            Return False
        End If

        Return True
    End Function

End Class
End Namespace
