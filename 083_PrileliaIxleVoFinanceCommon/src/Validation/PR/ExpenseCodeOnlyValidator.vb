Imports Prilelia.DTO.Base
Imports Prilelia.IxleVo.Finance.Common.Data.PR
Imports Prilelia.IxleVo.Finance.Types.Financial
Imports Prilelia.IxleVo.Finance.Types.PR

Namespace Validation.PR
  ''' <summary>
  ''' This is a ExpenseValidator with no Project Code validation
  ''' </summary>
  Public Class ExpenseCodeOnlyValidator
    Inherits ExpRevCodeOnlyValidator(Of IExpRevCode)

    ''' <summary>
    ''' ExpenseOnly makes the base class test only the expense length and reject codes marked R.
    ''' </summary>
    Protected Overrides ReadOnly Property ExpenseOrRevCode() As ExpenseOrRevCodeEnum
      Get
        Return ExpenseOrRevCodeEnum.ExpenseOnly
      End Get
    End Property

  End Class
End Namespace
