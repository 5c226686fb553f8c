' Checks that a journal's base debits and credits balance, and turns any gap into a warning the
' user may accept. It reads TotalDebitsBase and TotalCreditsBase, so JournalTotals must have run
' first. A gap beyond the NLROUNDTOL tolerance can only be accepted by putting the journal on
' hold. A gap within it offers a rounding line or a suspended journal, and choosing the rounding
' line stores the gap in RoundingDifference for BalancingLineGenerator to post.
Imports Prilelia.API.Common.Validation
Imports Prilelia.IxleVo.Common.Types.Interfaces
Imports Prilelia.IxleVo.Finance.Types.GL
Imports Prilelia.DTO.Base
Imports Prilelia.IxleVo.Common.Validation
Imports Prilelia.API.Framework

Namespace Validation.PostDetails
    Public Class JournalBalanceValidator
        Inherits SEDTOWarningValidatorBase(Of NLJournalDTO)

        ''' <summary>
        ''' Holds the option passed to OnWarningIgnored; it is read after IgnoreWarning returns True
        ''' to choose between a rounding line and a hold.
        ''' </summary>
        Private _selectedOption As WarningOption

        Protected Overrides Function InternalValidate(nlJrnDTO As NLJournalDTO) As Boolean
            ' Example with LocDp 2: debits of 100.00 and credits of 99.98 give 0.02, which falls
            ' in the tolerance branch when NLROUNDTOL is 0.05.
            Dim roundingDifference As Double = APIUtils.NewRound(nlJrnDTO.TotalDebitsBase - nlJrnDTO.TotalCreditsBase, SageConfig.LocDp)
            If roundingDifference <> 0 Then
                Dim roundingStringValue As String = APIUtils.Literal(roundingDifference.ToString)
                If Math.Abs(roundingDifference) > SageConfig.GetDouble("NLROUNDTOL") Then
                    If Me.IgnoreWarning(nlJrnDTO, "JournalDoesNotBalanceOutsideTolerance", roundingStringValue,
                                        APIUtils.Literal(SageConfig.GetDouble("NLROUNDTOL").ToString)) Then
                        ' Accepting an out-of-tolerance warning does not balance the journal; it
                        ' only marks it as held with H.
                        nlJrnDTO.HoldIndicator = "H"
                    Else
                        Return False
                    End If
                Else
                    Dim actions As New List(Of WarningOption)(New WarningOption() {
                                                              New WarningOption With {.Id = "CreateRoundingLine", .OverrideText = "Create rounding line"},
                                                              New WarningOption With {.Id = "CreateSuspended", .OverrideText = "Create suspended journal"}
                                                             })

                    If Me.IgnoreWarning(nlJrnDTO, "JournalDoesNotBalanceWithinTolerance", New String() {roundingStringValue,
                        APIUtils.Literal(SageConfig.GetDouble("NLROUNDTOL").ToString)}, actions) Then
                        If _selectedOption.Id = "CreateRoundingLine" Then
                            nlJrnDTO.RoundingDifference = roundingDifference
                        Else
                            nlJrnDTO.HoldIndicator = "H"
                        End If
                    Else
                        Return False
                    End If
                End If
            End If

            Return True
        End Function

        Protected Overrides Sub OnWarningIgnored(optionChosen As WarningOption, warningDTO As WarningMessageDTO, objectToValidate As NLJournalDTO)
            _selectedOption = optionChosen
        End Sub
    End Class
End Namespace
