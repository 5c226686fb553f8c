Imports Prilelia.DTO.Base
Imports Prilelia.IxleVo.Common
Imports Prilelia.IxleVo.Finance.Common.Data.PR
Imports Prilelia.IxleVo.Finance.Types.Financial
Imports Prilelia.IxleVo.Finance.Types.PR

Namespace Validation.PR

  ''' <summary>
  ''' WPF Page : n/a ; DTO : FinancialTransDetailDTO (via IExpRevCodeDetails) ; VALIDATORTYPE : ExpRevCodeOnlyValidatorNew
  ''' </summary>
  Public MustInherit Class ExpRevCodeOnlyValidatorNew(Of T As BusinessDTO)
    Inherits SEDTOValidatorNew(Of T)

    Property CodeStructureProvider As ICodeStructureProvider
    Property PRExpRevDAO As IPRExpRevDAO
    Protected PrExpStruct As StructuredCode
    Protected PrRevStruct As StructuredCode

    Private _AllowDetailOnly As Boolean

    Public Sub New()
      AllowDetailOnly = True    'Default to true, meaning by default is it only allowed to enter a detail code.
    End Sub

    ''' <summary>
    ''' Are Expense Codes only allowed?
    ''' </summary>
    ''' <value>True / false</value>
    ''' <returns>True Meaning by default is it only allowed to enter a detail code.</returns>
    ''' <remarks></remarks>
    Public Property AllowDetailOnly() As Boolean
      Get
        Return _AllowDetailOnly
      End Get
      Set(ByVal value As Boolean)
        _AllowDetailOnly = value
      End Set
    End Property

    ''' <summary>
    ''' Is Expense or Revenue Code allowed?
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected MustOverride ReadOnly Property ExpenseOrRevCode() As ExpenseOrRevCodeEnum

    Protected Overrides Function InternalValidate(expRevCode As T) As Boolean
      ' T is only constrained to BusinessDTO, so it must also implement IExpRevCode or this
      ' conversion fails at run time.
      Dim prExprevCode As IExpRevCode = expRevCode

      '#### Set Message Parameters
      MessageParameters = {prExprevCode.ExpRevCode}.ToList()

      ' Expense Code Missing
      If prExprevCode.ExpRevCode Is Nothing Then
        AddMessage("ExpenseCodeMissing")
        Return False
      Else
        ' The trimmed code is written back to the DTO, so callers see it trimmed; leading spaces
        ' are kept and count toward the length.
        prExprevCode.ExpRevCode = prExprevCode.ExpRevCode.TrimEnd()
      End If

      'Expense code Wrong Length
      Dim expLen As Integer = prExprevCode.ExpRevCode.Length
      Dim lengthOK As Boolean = False

      ' The structures are fetched on every call and kept in fields so derived validators can read
      ' element lengths after this check.
      PrExpStruct = CodeStructureProvider.GetPRExpenseCode
      PrRevStruct = CodeStructureProvider.GetPRRevenueCode

      ' With BothTypes a code passes if its length matches either structure. With an expense
      ' length of 6 and a revenue length of 8, codes of 6 or 8 chars pass, and the record's
      ' ExpRevInd decides the type.
      If Not ExpenseOrRevCode = ExpenseOrRevCodeEnum.RevenueOnly Then
        If (expLen = PrExpStruct.CodeLength) Then
          lengthOK = True
        End If
      End If

      If Not ExpenseOrRevCode = ExpenseOrRevCodeEnum.ExpenseOnly Then
        If (expLen = PrRevStruct.CodeLength) Then
          lengthOK = True
        End If
      End If

      If Not lengthOK Then
        AddMessage("ExpenseCodeBadLength", prExprevCode.ExpRevCode)
        Return False
      End If


      'Expense code not in the PRExpRev table
      prExprevCode.PRExpRevDTO = PRExpRevDAO.GetData(prExprevCode.ExpRevCode)
      If prExprevCode.PRExpRevDTO Is Nothing Then
        AddMessage("ExpenseCodeNotFound")
        Return False
        'Code type is not allowed by calling program
      ElseIf prExprevCode.PRExpRevDTO.ExpRevInd = "R" And ExpenseOrRevCode = ExpenseOrRevCodeEnum.ExpenseOnly Then
        AddMessage("RevenueCodeNotAllowed")
        Return False
      ElseIf prExprevCode.PRExpRevDTO.ExpRevInd = "E" And ExpenseOrRevCode = ExpenseOrRevCodeEnum.RevenueOnly Then
        AddMessage("ExpenseCodeNotAllowed")
        Return False
      Else
        Return True
      End If
    End Function

  End Class
End Namespace
