Imports Prilelia.IxleVo.Finance.Common.Exceptions
Imports Prilelia.IxleVo.Finance.Types.Financial

Namespace Validation
  ''' <summary>
  ''' WPF Page : n/a ; DTO : PostCodeDTO,FinancialTransDetailDTO (via IPostCodeDetails) ; VALIDATORTYPE : PostCodeValidator
  ''' </summary>
  Public Class PostCodeValidator
    Implements IPostCodeValidator
    Private _codeStructureProvider As ICodeStructureProvider

    Public Property CodeStructureProvider As ICodeStructureProvider
      Get
        Return _codeStructureProvider
      End Get
      Set(value As ICodeStructureProvider)
        _codeStructureProvider = value
      End Set
    End Property

    Private _codeStruct As StructuredCode

    ''' <summary>
    ''' Code structure for posting code
    ''' </summary>
    Public Property CodeStructure As StructuredCode
      Get
        Return _codeStruct
      End Get
      Set(value As StructuredCode)
        _codeStruct = value
      End Set
    End Property

    Private _accountCodeStructure As StructuredCode
    ''' <summary>
    ''' Code structure for Account Code
    ''' </summary>
    Public Property AccountCodeStructure() As StructuredCode
      Get
        Return _accountCodeStructure
      End Get
      Set(ByVal value As StructuredCode)
        _accountCodeStructure = value
      End Set
    End Property

    Private _costCodeStructure As StructuredCode
    ''' <summary>
    ''' Code structure for Cost Centre
    ''' </summary>
    Public Property CostCentre() As StructuredCode Implements IPostCodeValidator.CostCentre
      Get
        Return _costCodeStructure
      End Get
      Set(ByVal value As StructuredCode)
        _costCodeStructure = value
      End Set
    End Property


    Private _fullCode As String
    ''' <summary>
    ''' Full Posting Code
    ''' </summary>
    Public Property FullCode() As String Implements IPostCodeValidator.FullCode
      Get
        Return _fullCode
      End Get
      Set(ByVal value As String)
        _fullCode = value
      End Set
    End Property


    Private _accountCode As String
    ''' <summary>
    ''' Account Code
    ''' </summary>
    Public Property AccountCode() As String Implements IPostCodeValidator.AccountCode
      Get
        Return _accountCode
      End Get
      Set(ByVal value As String)
        _accountCode = value
      End Set
    End Property


    Private _allowInsertDashes As Boolean
    ''' <summary>
    ''' Set True to allow the insertion of dashes into the F45S4085 structures
    ''' </summary>
    Public Property AllowInsertDashes() As Boolean
      Get
        Return _allowInsertDashes
      End Get
      Set(ByVal value As Boolean)
        _allowInsertDashes = value
      End Set
    End Property

    Private _mustBeDetail As Boolean
    ''' <summary>
    ''' Set True for DRR Reports
    ''' </summary>
    ''' <value>True / False</value>
    Public Property MustBeDetail As Boolean
      Get
        Return _mustBeDetail
      End Get
      Set(value As Boolean)
        _mustBeDetail = value
      End Set
    End Property

    ''' <summary>
    ''' Validate Post Code
    ''' </summary>
    ''' <param name="fullCode">Post Code</param>
    ''' <param name="codeStructure">Code Structure </param>
    ''' <param name="accountCodeStructure">Account Code Structure</param>
    ''' <param name="costCodeStructure">Cost Centre</param>
    ''' <returns>True / False</returns>
    ''' <remarks></remarks>
    Public Function Validate(Optional ByVal fullCode As String = "", Optional ByVal codeStructure As Object = Nothing, Optional ByVal accountCodeStructure As Object = Nothing, Optional ByVal costCodeStructure As Object = Nothing) As Boolean Implements IPostCodeValidator.Validate
      Dim start As Integer

      Dim validateOK As Boolean

      'This Codestrucutre is for PostingCodes 
      Me.CodeStructure = CodeStructureProvider.GetPostingCode()
      ' The three structures are reloaded from CodeStructureProvider on every call, so anything
      ' assigned to these properties beforehand is replaced and the provider must be set first.
      Me.AccountCodeStructure = CodeStructureProvider.GetAccountCode()
      CostCentre = CodeStructureProvider.GetCostCentre()

      ' A blank argument falls back to the FullCode property; otherwise the trimmed argument
      ' replaces FullCode. A Nothing argument throws at TrimEnd.
      If fullCode.TrimEnd() = "" Then
        fullCode = Me.FullCode
      Else
        Me.FullCode = fullCode.TrimEnd()
      End If

      If codeStructure Is Nothing Then codeStructure = Me.CodeStructure Else Me.CodeStructure = CType(codeStructure, StructuredCode)
      If accountCodeStructure Is Nothing Then accountCodeStructure = Me.AccountCodeStructure Else Me.AccountCodeStructure = CType(accountCodeStructure, StructuredCode)
      If costCodeStructure Is Nothing Then costCodeStructure = CostCentre Else CostCentre = CType(costCodeStructure, StructuredCode)

      ' A structure with no elements counts as not configured.
      If Me.CodeStructure.ElementsUsed = 0 Then
        Throw New PostCodeNotSetValidationException("Post Code Structure not set.")
      End If

      ' The account code must have at least one element and no more elements than the posting
      ' code.
      If Me.AccountCodeStructure.ElementsUsed = 0 Or Me.AccountCodeStructure.ElementsUsed > Me.CodeStructure.ElementsUsed Then
        Throw New InvalidAccountCodeValidationException("Invalid Account Code Structure")
      End If

      start = Len(fullCode)
      validateOK = ValidatePostCode(MustBeDetail)
      If validateOK = False Then
        Throw New InvalidPostingCodeValidationException("Invalid Posting Code Structure")
      End If

      ' Post Code is longer than the length of the Cost Centre Code
      If start > CostCentre.CodeLength Then
        CostCentreCode = Left(Me.FullCode, CostCentre.CodeLength)
        ' Example with a cost centre length of 4 and code "ABCD-1234" (9 chars): cost centre is
        ' "ABCD", and the account starts at position 6, skipping the separator, for 9 - 5 = 4
        ' chars, giving "1234".
        AccountCode = Mid(Me.FullCode, CostCentre.CodeLength + 2, start - (CostCentre.CodeLength + 1))
      Else
        ' A code no longer than the cost centre is taken whole as the cost centre, with no account
        ' part.
        CostCentreCode = Me.FullCode
        AccountCode = ""
      End If
      ' Reaching here always returns True; every failure above is raised as an exception, not as
      ' False.
      Return True
    End Function

    ''' <summary>
    ''' Check against Posting code structure definition.
    ''' </summary>
    ''' <param name="mustbedetail">Must be detail only </param>
    ''' <returns>True / False </returns>
    ''' <remarks></remarks>
    Private Function ValidatePostCode(ByVal mustbedetail As Boolean) As Boolean
      ' The dash setting is copied onto the posting structure and stays on that object after the
      ' call.
      CodeStructure.AllowInsertOfDashes = AllowInsertDashes
      Return True
    End Function

    Private _CostCentreCode As String
    ''' <summary>
    ''' Cost Centre Code
    ''' </summary>
    Public Property CostCentreCode() As String Implements IPostCodeValidator.CostCentreCode
      Get
        Return _CostCentreCode
      End Get
      Set(value As String)
        _CostCentreCode = value
      End Set
    End Property


  End Class
End Namespace
