' Checks a nominal journal's year indicator and action indicator. InternalValidate maps the year
' indicator to a TransYear using NLYEAR and the opening-balance and adjustment flags in
' SageConfig, where some refusals pass through IgnoreWarning. It then calls
' ValidateActionIndicator. Because TransYear is written first, a journal rejected by the action
' checks still carries its new TransYear.
Imports Prilelia.API.Types
Imports Prilelia.IxleVo.Common
Imports Prilelia.IxleVo.Common.Types
Imports Prilelia.IxleVo.Common.Validation
Imports Prilelia.IxleVo.Finance.Common
Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.IxleVo.Finance.Types.GL
Imports Prilelia.IxleVo.Finance.Types.Financial
Imports Prilelia.IxleVo.Common.Types.Interfaces
Imports System.Text

Namespace Validation
    Public Class YearIndicator
        Inherits SEDTOWarningValidatorBase(Of NLJournalDTO)

        Protected Overrides Function InternalValidate(nlJournalDTO As NLJournalDTO) As Boolean
            If nlJournalDTO.YearIndicator Is Nothing Then
                nlJournalDTO.YearIndicator = String.Empty
            End If
            Select Case nlJournalDTO.YearIndicator
                Case "N"
                    ' Next year is NLYEAR plus one, kept to two digits. For example, 24 gives 25,
                    ' 99 gives 100 and then 00, and 8 gives 9 and then 09. A non-numeric NLYEAR
                    ' makes CDbl throw.
                    Dim transYearValue As String = CStr(CDbl(SageConfig.GetString("NLYEAR")) + 1)
                    If transYearValue.Length < 3 Then
                        nlJournalDTO.TransYear = transYearValue.PadLeft(2, "0"c)
                    Else
                        nlJournalDTO.TransYear = transYearValue.Substring(transYearValue.Length - 2)
                    End If
                    Exit Select
                Case "O"
                    ' If NLOPENPOST is off, the journal fails outright and there is no override.
                    If Not SageConfig.GetBool("NLOPENPOST") Then
                        AddMessage("OpeningBalanceJournalNotAllowed")
                        Return False
                    Else
                        ' NLJRNYEARO set to NO or WARN sends the journal through IgnoreWarning
                        ' under different message keys, and a False result rejects it. Any other
                        ' value passes silently.
                        Select Case SageConfig.GetString("NLJRNYEARO")
                            Case "NO"
                                If Not Me.IgnoreWarning(nlJournalDTO, "OpeningBalanceJournalNotAllowed", New String() {nlJournalDTO.YearIndicator}) Then
                                    Return False
                                End If
                                Exit Select
                            Case "WARN"
                                If Not Me.IgnoreWarning(nlJournalDTO, "OpeningBalanceJournalWarning", New String() {nlJournalDTO.YearIndicator}) Then
                                    Return False
                                End If
                                Exit Select
                        End Select
                    End If
                    nlJournalDTO.TransYear = SageConfig.GetString("NLYEAR")
                Case "A"
                    ' Mirrors the opening-balance flow, except that NLJRNYEARA set to NO rejects
                    ' outright instead of asking IgnoreWarning.
                    If Not SageConfig.GetBool("NLADJOPEN") Then
                        AddMessage("AdjustmentJournalNotAllowed", nlJournalDTO.YearIndicator)
                        Return False
                    Else
                        Select Case SageConfig.GetString("NLJRNYEARA")
                            Case "NO"
                                AddMessage("AdjustmentJournalNotAllowed", nlJournalDTO.YearIndicator)
                                Return False
                            Case "WARN"
                                If Not Me.IgnoreWarning(nlJournalDTO, "AdjustmentJournalWarning", New String() {nlJournalDTO.YearIndicator}) Then
                                    Return False
                                End If
                                Exit Select
                        End Select
                    End If
                    nlJournalDTO.TransYear = SageConfig.GetString("NLYEAR")
                ' Also reached when the indicator was Nothing, because that case is turned into an
                ' empty string above.
                Case String.Empty
                    nlJournalDTO.TransYear = SageConfig.GetString("NLYEAR")
                Case Else
                    AddMessage("InvalidYearIndicator")
                    Return False
            End Select
            ' Reached only when the year indicator passed.
            If Not ValidateActionIndicator(nlJournalDTO) Then
                Return False
            End If
            Return True
        End Function

        ''' <summary>
        ''' A blank action indicator passes every check, so the REC and REV year rule below only
        ''' runs for STD, REC or REV.
        ''' </summary>
        Private Function ValidateActionIndicator(nlJournalDTO As NLJournalDTO) As Boolean
            If String.IsNullOrWhiteSpace(nlJournalDTO.ActionIndicator) Then
                Return True
            End If
            With nlJournalDTO
                Select Case .ActionIndicator
                    Case "STD", "REC", "REV"
                        If String.IsNullOrWhiteSpace(.ItemNo) AndAlso .ActionIndicator = "STD" Then
                            AddMessage("JournalNumberNotOptional", nlJournalDTO.YearIndicator)
                            Return False
                        ' ItemNo is not blank at this point, and a T is added unless one already
                        ' leads. For example, 1234 becomes T1234, while T1234 is left unchanged.
                        ElseIf .ActionIndicator = "STD" AndAlso .ItemNo.Substring(0, 1) <> "T" Then
                            .ItemNo = "T" & .ItemNo
                        End If
                    Case Else
                        AddMessage("InvalidActionIndicator", nlJournalDTO.YearIndicator, nlJournalDTO.ActionIndicator)
                        Return False
                End Select
            End With
            ' Reversing and recurring journals must have a blank year indicator; any year
            ' indicator on them rejects the journal.
            If (nlJournalDTO.ActionIndicator = "REC" OrElse nlJournalDTO.ActionIndicator = "REV") AndAlso Not String.IsNullOrWhiteSpace(nlJournalDTO.YearIndicator) Then
                AddMessage("YearBlankForRevRec", nlJournalDTO.YearIndicator)
                Return False
            End If
            Return True
        End Function
    End Class
End Namespace
