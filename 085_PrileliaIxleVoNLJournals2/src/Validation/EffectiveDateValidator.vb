Imports Prilelia.IxleVo.Finance.Types.Financial
Imports Prilelia.IxleVo.Finance.Types.GL
Imports Prilelia.IxleVo.Common
Imports Prilelia.API.Common.Validation
Imports Prilelia.IxleVo.Finance.Common.Validation.PeriodDates
Imports Prilelia.IxleVo.NLJournals2.Validation.Journal
Imports Prilelia.IxleVo.Common.Types.Interfaces

Namespace Validation
    Public Class EffectiveDateValidator

        Inherits JournalValidator

        Public Property TodaysDate As Data.ITodaysDate

        Public Property NLValidPeriod As IValidPeriod
        Public Property ValidAdjustmentPeriod As IValidPeriod
        Public Property NLValidCurrentPeriod As IValidPeriod

        Protected Overrides Function InternalValidate(ByVal nlJournalDTO As NLJournalDTO) As Boolean

            Dim valid As Boolean = True

            ' Runs before the checks, so the range check on EffectiveDate.Value always has a date.
            ' Adjustment journals overwrite it below.
            DefaultEffectiveDate(nlJournalDTO)

            With nlJournalDTO
                'Pad the Trans Period to two characters
                .EnteredPeriod = .TransPeriod

                ' EnteredPeriod keeps the user's period padded, so "3" becomes "03". A period of
                ' Nothing stays Nothing.
                If .EnteredPeriod IsNot Nothing Then .EnteredPeriod = .EnteredPeriod.PadLeft(2, "0"c)

                ' "A" has its own branch, so in the Else branch this only catches "O".
                Dim blnAdjustment As Boolean = Not String.IsNullOrWhiteSpace(.YearIndicator) AndAlso
                                  (.YearIndicator = "O" OrElse .YearIndicator = "A")

                'No period if an adjustment
                If .YearIndicator = "A" Then
                    ' Adjustment journals must not carry a period. Their effective date is only
                    ' set when none was entered.
                    If Not String.IsNullOrWhiteSpace(.TransPeriod) Then
                        'Raise the user a warning
                        AddMessage("NoPeriodAllowedForAdjustment", nlJournalDTO.TransPeriod)
                        valid = False
                    End If

                    'Do not default the effective date if not valid
                    If valid Then
                        'Effective date must be the last date of adjustment period (set from Year E/Period 13 flag setup within Nominal Setup module).
                        .EffectiveDate = ValidAdjustmentPeriod.GetAllowedDateRange.EndDate
                    End If
                Else
                    If Not String.IsNullOrWhiteSpace(.TransPeriod) Then
                        'If this is an adjusting journal - flag this error
                        If blnAdjustment Then
                            AddMessage("PeriodForAdjustingJournalError", nlJournalDTO.TransPeriod)
                            valid = False
                        End If

                        'Cannot enter a period if an action code has been selected - period is retrieved from the action table
                        If Not String.IsNullOrWhiteSpace(.ActionIndicator) Then
                            AddMessage("ActionAndPeriodEntered", nlJournalDTO.TransPeriod)
                            valid = False
                        End If

                        'Check that entered period number is valid
                        If .TransPeriod < "01" OrElse Not IsNumeric(.TransPeriod) OrElse CDbl(.TransPeriod) > NLValidPeriod.GetDefaultLastPeriod Then
                            AddMessage("InvalidPeriod", nlJournalDTO.TransPeriod)
                            valid = False
                        End If

                        'If an invalid period/year then return
                        If Not valid Then
                            ' All period messages are added first. Returning here keeps PeriodDiff
                            ' from converting a rejected period.
                            Return valid
                        End If

                        'Check if permitted to post to previous periods
                        Dim iEntYrPer As Integer = PeriodDiff(.TransPeriod, .TransYear, SageConfig.GetString("NLPERIOD"),
                                                              SageConfig.GetString("NLYEAR"))

                        ' A negative value means before the current NLPERIOD/NLYEAR. For example,
                        ' with LASTPERIOD 12, period 11 of the previous year against current
                        ' period 2 gives -12 + 9 = -3.
                        If iEntYrPer < 0 AndAlso Not SageConfig.GetBool("NLPREVPOST") Then
                            'Not allowed to post in previous periods
                            AddMessage("PreviousPeriodNotAllowed", nlJournalDTO.TransPeriod)
                            valid = False
                        End If

                        ' Padded even when the previous-period message was added, but the
                        ' validator returns invalid below.
                        .TransPeriod = .TransPeriod.PadLeft(2, "0"c)

                    Else
                        'Default the period
                        .TransPeriod = SageConfig.GetString("NLPERIOD")
                    End If
                End If

                ' Any period error stops before the effective date check.
                If Not valid Then
                    Return valid
                End If

                'Check the entered effective date is within range
                If SageConfig.GetBool("NLEFFDATE", False) AndAlso .YearIndicator <> "A" Then
                    ' Skipped for adjustment journals, whose date was taken from the adjustment
                    ' period, and whenever NLEFFDATE is off.
                    Dim objInResult = NLValidCurrentPeriod.CheckDateInGetRange(.EffectiveDate.Value)

                    If Not objInResult.InRange Then
                        AddMessage("EffectiveDateIsOutside", CStr(nlJournalDTO.EffectiveDate.Value), CStr(objInResult.StartDate),
                                    CStr(objInResult.EndDate))
                        valid = False
                    End If
                End If
            End With

            Return valid

        End Function

        ''' <summary>
        ''' Keeps an entered date and only fills an empty one. It is Overridable so subclasses can
        ''' change the default.
        ''' </summary>
        Protected Overridable Sub DefaultEffectiveDate(financialTransItem As NLJournalDTO)
            With financialTransItem
                If Not .EffectiveDate.HasValue Then
                    .EffectiveDate = TodaysDate.FullDate
                End If
            End With
        End Sub

        Private Function PeriodDiff(effectivePeriod As String, effectiveYear As String, currPeriod As String,
                                     currYear As String) As Integer

            effectiveYear = CStr(CInt(ValidPeriod.ConvertToCentury(CShort(effectiveYear))))
            currYear = CStr(CInt(ValidPeriod.ConvertToCentury(CShort(currYear))))
            Dim lastPeriod As Integer = CInt(SageConfig.GetString("LASTPERIOD"))

            ' Counts periods between the two year/period pairs using LASTPERIOD, not
            ' GetDefaultLastPeriod.
            Return CInt(
            ((CDbl(effectiveYear) - CDbl(currYear)) * (lastPeriod)) + (CDbl(effectivePeriod) - CDbl(currPeriod)))
        End Function

    End Class
End Namespace
