Imports Prilelia.DTO.Base
Imports Prilelia.IxleVo.Common
Imports Prilelia.IxleVo.Finance.Common.Data.PR
Imports Prilelia.IxleVo.Finance.Types.Financial
Imports Prilelia.IxleVo.Finance.Types.PR

Namespace Validation.PR

  ''' <summary>
  ''' WPF Page : n/a ; DTO : FinancialTransDetailDTO (via IExpRevCodeDetails) ; VALIDATORTYPE : ExpRevCodeOnlyValidator
  ''' </summary>
  Public MustInherit Class ExpRevCodeOnlyValidator(Of T As IExpRevCode)
    Inherits SEDTOValidator(Of T)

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


    ''' <summary>
    ''' T is constrained to IExpRevCode, so no conversion is needed to reach ExpRevCode.
    ''' </summary>
    Protected Overrides Function Validate(ByVal expRevCode As T) As Boolean

      ' Expense Code Missing
      If expRevCode.ExpRevCode Is Nothing Then
        AddMessage("ExpenseCodeMissing")
        Return False
      Else
        ' The trimmed value replaces the DTO's code, so the length check and the table lookup both
        ' use it without trailing spaces.
        expRevCode.ExpRevCode = expRevCode.ExpRevCode.TrimEnd()
      End If

      'Expense code Wrong Length
      Dim expLen As Integer = expRevCode.ExpRevCode.Length
      Dim lengthOK As Boolean = False

      ' Both structures are kept in fields so a derived validator can take the first element
      ' length after this returns True.
      PrExpStruct = CodeStructureProvider.GetPRExpenseCode
      PrRevStruct = CodeStructureProvider.GetPRRevenueCode

      ' The two length tests are independent. BothTypes accepts a length matching either
      ' structure, and each single-type mode tests only its own.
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
        AddMessage("ExpenseCodeBadLength", "ExpRevCode")
        Return False
      End If

      ' Expense code not in the PRExpRev table
      expRevCode.PRExpRevDTO = PRExpRevDAO.GetData(expRevCode.ExpRevCode)
      ' PRExpRevDTO is assigned before this test, so a code that is not found leaves it as Nothing
      ' on the DTO.
      If expRevCode.PRExpRevDTO Is Nothing Then
        AddMessage("ExpenseCodeNotFound")
        Return False
        ' Code type is not allowed by calling program
      ElseIf expRevCode.PRExpRevDTO.ExpRevInd = "R" And ExpenseOrRevCode = ExpenseOrRevCodeEnum.ExpenseOnly Then
        AddMessage("RevenueCodeNotAllowed")
        Return False
      ElseIf expRevCode.PRExpRevDTO.ExpRevInd = "E" And ExpenseOrRevCode = ExpenseOrRevCodeEnum.RevenueOnly Then
        AddMessage("ExpenseCodeNotAllowed")
        Return False
      Else
        Return True
      End If

    End Function

    Protected Overrides ReadOnly Property BaseProperties As String()
      Get
        Return {"ExpRevCode"}
      End Get
    End Property
  End Class
End Namespace
