' Base validator that reconciles a transaction's effective date with its financial period and
' year, then checks that period is in range. If an effective date is set, or period or year is
' blank, period and year are taken from the calendar named by the FINPERCAL setting. Otherwise the
' supplied period and year are normalised and the effective date is looked up from them. Both
' paths end in ValidPeriod.CheckPeriodInRange, and each failure adds a named message and returns
' False.
Imports Prilelia.DTO.Base
Imports Prilelia.DTO.Base.Core
Imports Prilelia.IxleVo.Common
Imports Prilelia.IxleVo.Finance.Common.Exceptions
Imports Prilelia.IxleVo.Finance.Common.Validation.PeriodDates
Imports Prilelia.IxleVo.Finance.Types.Financial
Imports Prilelia.IxleVo.Common.Data
Imports Prilelia.IxleVo.Finance.Types.Configuration
Imports Prilelia.IxleVo.Finance.Types.CE
Imports Prilelia.API.Framework

Namespace Validation.FinancialTransaction.Item
    Public MustInherit Class DatesValidatorNew(Of T As {BusinessDTO, IBusinessObjectWithSource}) : Inherits SEDTOValidatorNew(Of T)

#Region "   Public Properties   "

        Public Property TodaysDate() As ITodaysDate

        Public Property CeCalendarDAO() As ICECalendarDAO

        Public Property ValidPeriod() As IValidPeriod


        Public Overrides ReadOnly Property IsCritical As Boolean
            Get
                Return True
            End Get
        End Property

#End Region

#Region "   Internal Methods   "

        Protected Overrides Function InternalValidate(nlJournalDTO As T) As Boolean
            ' dates
            Dim financialTransEffectiveDate = CType(nlJournalDTO, IFinancialTransEffectiveDate)
            ' Captures the date, period and year as supplied, before the steps below overwrite
            ' them, so messages show the caller's values; a missing value becomes an empty string.
            MessageParameters = New List(Of String) From {If(financialTransEffectiveDate.EffectiveDate?.ToString, ""), If(financialTransEffectiveDate.TransPeriod Is Nothing, "", financialTransEffectiveDate.TransPeriod.ToString), If(financialTransEffectiveDate.TransYear Is Nothing, "", financialTransEffectiveDate.TransYear.ToString)}

            With financialTransEffectiveDate
                If .EffectiveDate.HasValue OrElse (String.IsNullOrWhiteSpace(.TransPeriod) Or String.IsNullOrWhiteSpace(.TransYear)) Then
                    ' The calendar must have an entry after the effective date, or the end date is
                    ' reported missing; the entry found before the date then supplies the period
                    ' and year.
                    If CeCalendarDAO.ExistsAfterDate(.EffectiveDate.Value, SageConfig.GetString("FINPERCAL")) Then
                        Dim cal = CeCalendarDAO.FirstBeforeDate(.EffectiveDate.Value, SageConfig.GetString("FINPERCAL"))
                        If cal IsNot Nothing Then
                            .TransPeriod = cal.CalendarPeriod
                            .TransYear = cal.CalendarYear
                        Else
                            AddMessage("ValidDatesStartDateNotFoundEffectiveDate")
                            Return False
                        End If
                    Else
                        AddMessage("ValidDatesEndDateNotFoundEffectiveDate")
                        Return False
                    End If
                Else
                    ' The year is parsed to Short and passed through ConvertToCentury, and the
                    ' period is padded to two digits (3 becomes "03"); non-numeric text throws an
                    ' InvalidCastException.
                    .TransYear = CStr(CInt(PeriodDates.ValidPeriod.ConvertToCentury(CShort(.TransYear))))
                    .TransPeriod = CShort(.TransPeriod).ToString("00")

                    Try
                        ' A missing period adds a message and falls through to the range check;
                        ' any other exception is rethrown with its stack trace kept.
                        .EffectiveDate = ValidPeriod.FindPeriodDate(New FinancialPeriod(CShort(.TransPeriod), CShort(.TransYear)))
                    Catch ex As ValidPeriodMissingException
                        ' Changed 'period' to fix check.
                        AddMessage("ValidDatesPeriodNotFound")
                    Catch ex As Exception
                        Throw
                    End Try

                End If
                ' Uses the period and year left by whichever branch ran; the message quotes the
                ' allowed start and end dates.
                Dim res = ValidPeriod.CheckPeriodInRange(New FinancialPeriod(CShort(.TransPeriod), CShort(.TransYear)))
                If Not res.InRange Then
                    AddMessage("ValidDatesInvalidEffectiveDate", APIUtils.Literal(res.StartDate), APIUtils.Literal(res.EndDate))
                    Return False
                End If
            End With
            Return True
        End Function

#End Region ' Internal Methods

    End Class ' DatesValidator

End Namespace ' Prilelia.IxleVo.Finance.Common.Validation.FinancialTransaction.Item
