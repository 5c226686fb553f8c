' Validates the expense/revenue code on a project-coded detail. When a project code is present, it
' runs the inherited checks, which attach the PRExpRevDTO and load both code structures. It then
' derives ExpenseType from the code and, if a transaction year is given, checks the period against
' the code's active window. Period arithmetic counts periods per year from the LASTPERIOD
' configuration value.
Imports Prilelia.IxleVo.Finance.Types.PR
Imports Prilelia.IxleVo.Finance.Types.Financial

Namespace Validation.PR

  ''' <summary>
  ''' This is a Revenue Code Validator calls the Expense Code Only Validator and then does Project Code Validation
  ''' </summary>
  Public Class ExpRevCodeValidator
    Inherits ExpRevCodeOnlyValidator(Of IPRCodeDetails)

    Protected Overrides ReadOnly Property ExpenseOrRevCode() As ExpenseOrRevCodeEnum
      Get
        ' BothTypes makes the base accept either the expense or the revenue code length and skips
        ' both "not allowed" checks.
        Return ExpenseOrRevCodeEnum.BothTypes
      End Get
    End Property

    Protected Overloads Overrides Function Validate(ByVal prDetail As IPRCodeDetails) As Boolean

      ' If No Project Use Default Code
      If String.IsNullOrWhiteSpace(prDetail.ProjectCode) Then
        ' A blank project code passes at once, so no lookup is done and ExpenseType stays as it
        ' was.
        Return True
      End If

      ' Base Class Validation
      If Not MyBase.Validate(prDetail) Then
        Return False
      End If

      'Update Expense Type
      If prDetail.PRExpRevDTO.ExpRevInd = "R" Then
        ' The base call must succeed first because it sets PRExpRevDTO and both structures. With a
        ' first element of length 2, code "AB1234" gives "AB".
        prDetail.ExpenseType = prDetail.ExpRevCode.Substring(0, PrRevStruct.ElementLengths(0))
      Else
        prDetail.ExpenseType = prDetail.ExpRevCode.Substring(0, PrExpStruct.ElementLengths(0))
      End If

      ' Validate Transaction Period 
      If Not prDetail.TransYear = "" Then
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
      PeriodDiff = (Val(effYear) - Val(currYear)) * per + (Val(effPeriod) - Val(currPeriod))
    End Function

    Private Function DateToCen(ByVal dateStr As String) As String
      'Change 2 digit year into a 4 digit year
      If dateStr.Length = 2 Then
        ' Two-digit years below 50 become 20xx and the rest 19xx: "49" gives "2049" and "50" gives
        ' "1950". Other lengths pass through.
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
      Return perYear.Substring(2, 2)
    End Function

    Private Function year(ByVal perYear As String) As String
      Return perYear.Substring(0, 2)
    End Function

    Private Function ValidTransPeriod(ByVal transPeriod As String, ByVal transYear As String,
                              ByVal expRevCodeDTO As PRExpRevDTO) As Boolean

      'Validate transPeriod against activePeriods values 
      If Not String.IsNullOrWhiteSpace(expRevCodeDTO.ActivePeriods1) Then
        ' ActivePeriods1 is the earliest allowed period. With LASTPERIOD 12, trans 24/03 against
        ' "2405" gives 0*12 + (3-5) = -2, which is rejected.
        If PeriodDiff(transPeriod, transYear, Period(expRevCodeDTO.ActivePeriods1), year(expRevCodeDTO.ActivePeriods1)) < 0 Then
          AddMessage("ExpenseCodesNotAllowedInPeriod", "PRExpRevDTO.ActivePeriods1", "PRExpRevDTO.ActivePeriods2")
          Return False
        End If
      End If

      If Not String.IsNullOrWhiteSpace(expRevCodeDTO.ActivePeriods2) Then
        ' ActivePeriods2 is the latest allowed period, and a positive difference is rejected. A
        ' blank bound leaves that side open.
        If PeriodDiff(transPeriod, transYear, Period(expRevCodeDTO.ActivePeriods2), year(expRevCodeDTO.ActivePeriods2)) > 0 Then
          AddMessage("ExpenseCodesNotAllowedInPeriod", "PRExpRevDTO.ActivePeriods1", "PRExpRevDTO.ActivePeriods2")
          Return False
        End If
      End If

      Return True
    End Function
  End Class
End Namespace
