' Gives an undated journal today's date, looks up its calendar entry in the calendar named by the
' FINPERCAL setting, and checks that entry's period against the current valid range. Each failed
' lookup or out-of-range period raises a warning through IgnoreWarning. The journal fails only
' when that warning is not ignored. TodaysDate, CeCalendarDAO and NLValidCurrentPeriod must be set
' before validation runs.
Imports Prilelia.IxleVo.Common.Messaging
Imports Prilelia.IxleVo.Common.Types
Imports Prilelia.IxleVo.Common.Validation
Imports Prilelia.IxleVo.Finance.Common.Validation.PeriodDates
Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.IxleVo.Finance.Types.CE
Imports Prilelia.IxleVo.Finance.Types.GL

Namespace Validation.Journal
    Public Class JournalDateValidator
        Inherits SEDTOWarningValidatorBase(Of NLJournalDTO)

        Public Property TodaysDate As Common.Data.ITodaysDate
        Public Property CeCalendarDAO As ICECalendarDAO
        Public Property NLValidCurrentPeriod As IValidPeriod

        Protected Overrides Function InternalValidate(ByVal nlJournalDTO As NLJournalDTO) As Boolean
            Dim period As String
            Dim year As String

            With nlJournalDTO
                ' Filling in the date here lets every later step read .Dated.Value without a null
                ' check.
                If (Not .Dated.HasValue) Then
                    .Dated = TodaysDate.FullDate
                End If
            End With

            'Check if there is any CECalendar with a period start date greater or equal to journal effective date

            With nlJournalDTO
                ' When no calendar entry lies after the date, the end-date warning alone decides
                ' the result and no period is looked up.
                If CeCalendarDAO.ExistsAfterDate(.Dated.Value, SageConfig.GetString("FINPERCAL")) Then

                    Dim calendarDTO As CECalendarDTO = CeCalendarDAO.FirstBeforeDate(.Dated.Value, SageConfig.GetString("FINPERCAL"))

                    If calendarDTO IsNot Nothing Then
                        period = calendarDTO.CalendarPeriod
                        year = calendarDTO.CalendarYear
                    Else
                        ' If no calendar exists with a start date less than the specified date
                        If Not MyBase.IgnoreWarning(nlJournalDTO, "JrnDateStartDateNotFoundEffectiveDate", .Dated.Value) Then
                            Return False
                        End If
                        Return True
                    End If

                Else
                    ' If no calendar exists with a start date greater than the specified date
                    If Not MyBase.IgnoreWarning(nlJournalDTO, "JrnDateEndDateNotFoundEffectiveDate", .Dated.Value) Then
                        Return False
                    End If
                    Return True
                End If

                Dim periodInRange As InPeriodRange = NLValidCurrentPeriod.CheckPeriodInRange(New FinancialPeriod(period, year))

                If Not periodInRange.InRange Then
                    ' The warning carries the journal date and the range's start and end dates as
                    ' message parameters.
                    If Not MyBase.IgnoreWarning(nlJournalDTO, "JrnDateOutsideRange", .Dated.Value, periodInRange.StartDate, periodInRange.EndDate) Then
                        Return False
                    End If
                End If
            End With
            Return True

        End Function

        Public Overrides ReadOnly Property IsCritical As Boolean
            Get
                Return False
            End Get
        End Property
    End Class
End Namespace
