' Validates the expense/revenue code on a FinancialTransDetailDTO that carries a project code. It
' first runs the base InternalValidate, which sets message parameters, trims the code, checks its
' length and attaches PRExpRevDTO. It then stores the code's first element as ExpenseType and
' checks TransPeriod/TransYear against the code's ActivePeriods window.
Imports Prilelia.IxleVo.Finance.Types.PR
Imports Prilelia.IxleVo.Finance.Types.Financial

Namespace Validation.PR

  ''' <summary>
  ''' WPF Page : n/a ; DTO : FinancialTransDetailDTO (via IExpRevCodeDetails) ; VALIDATORTYPE : ExpRevCodeValidatorNew
  ''' </summary>
  Public Class ExpRevCodeValidatorNew
    Inherits ExpRevCodeOnlyValidatorNew(Of FinancialTransDetailDTO)

    Protected Overrides ReadOnly Property ExpenseOrRevCode() As ExpenseOrRevCodeEnum
      Get
        ' Both expense-length and revenue-length codes are accepted, and neither indicator is
        ' refused by the base.
        Return ExpenseOrRevCodeEnum.BothTypes
      End Get
    End Property

    Protected Overrides Function InternalValidate(prDetail As FinancialTransDetailDTO) As Boolean

      ' If No Project Use Default Code
      If String.IsNullOrWhiteSpace(prDetail.ProjectCode) Then
        ' Without a project code the detail is valid and no code lookup or ExpenseType update
        ' happens.
        Return True
      End If

      ' Base Class Validation
      If Not MyBase.InternalValidate(prDetail) Then
        Return False
      End If

      'Update Expense Type
      If prDetail.PRExpRevDTO.ExpRevInd = "R" Then
        ' The "R" indicator picks the revenue structure's first element length and anything else
        ' the expense one. Both structures are loaded by the base call above.
        prDetail.ExpenseType = prDetail.ExpRevCode.Substring(0, PrRevStruct.ElementLengths(0))
      Else
        prDetail.ExpenseType = prDetail.ExpRevCode.Substring(0, PrExpStruct.ElementLengths(0))
      End If

      ' Validate Transaction Period 
      If Not prDetail.TransYear = "" Then
        ' A TransYear of Nothing compares equal to "" in VB, so it also skips this check.
        If Not ValidTransPeriod(prDetail.TransPeriod, prDetail.TransYear, prDetail.PRExpRevDTO) Then
          Return False
        Else
          Return True
        End If
      End If

      Return True

    End Function


    '================================ From the PRDocLine class

    Private Function PeriodDiff(effPeriod As String, effYear As String, currPeriod As String, currYear As String) As Integer
      Dim per As Integer
      effYear = DateToCen(effYear)    'Change 2 digit year into a 4 digit year
      currYear = DateToCen(currYear)
      per = SageConfig.GetString("LASTPERIOD")
      ' Difference in periods, effective minus current. With per = 12, year 2025 period 01 against
      ' 2024 period 12 gives 12 + (1-12) = 1.
      PeriodDiff = (Val(effYear) - Val(currYear)) * per + (Val(effPeriod) - Val(currPeriod))
    End Function

    Private Function DateToCen(ByVal dateStr As String) As String
      'Change 2 digit year into a 4 digit year
      If dateStr.Length = 2 Then
        If CInt(dateStr) < 50 Then
          DateToCen = "20" & dateStr
        Else
          DateToCen = "19" & dateStr
        End If
      Else
        DateToCen = dateStr
      End If
    End Function

    Private Function Period(ByVal perYear As String) As String
      ' An ActivePeriods value holds a two-character year then a two-character period; "2405"
      ' gives period "05" and year "24".
      Return perYear.Substring(2, 2)
    End Function

    Private Function year(ByVal perYear As String) As String
      Return perYear.Substring(0, 2)
    End Function

    Private Function ValidTransPeriod(ByVal transPeriod As String, ByVal transYear As String,
                              ByVal expRevCodeDTO As PRExpRevDTO) As Boolean

      'Validate transPeriod against activePeriods values 
      If Not String.IsNullOrWhiteSpace(expRevCodeDTO.ActivePeriods1) Then
        If PeriodDiff(transPeriod, transYear, Period(expRevCodeDTO.ActivePeriods1), year(expRevCodeDTO.ActivePeriods1)) < 0 Then
          AddMessage("ExpenseCodesNotAllowedInPeriod", "PRExpRevDTO.ActivePeriods1", "PRExpRevDTO.ActivePeriods2")
          Return False
        End If
      End If

      If Not String.IsNullOrWhiteSpace(expRevCodeDTO.ActivePeriods2) Then
        ' Each bound is optional. A transaction after ActivePeriods2, or before ActivePeriods1
        ' above, produces the same message naming both fields.
        If PeriodDiff(transPeriod, transYear, Period(expRevCodeDTO.ActivePeriods2), year(expRevCodeDTO.ActivePeriods2)) > 0 Then
          AddMessage("ExpenseCodesNotAllowedInPeriod", "PRExpRevDTO.ActivePeriods1", "PRExpRevDTO.ActivePeriods2")
          Return False
        End If
      End If

      Return True
    End Function
  End Class
End Namespace
