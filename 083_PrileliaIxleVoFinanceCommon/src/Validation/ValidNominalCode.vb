Imports Prilelia.API.Common.CodeStructure
Imports Prilelia.IxleVo.Common.Core
Imports Prilelia.IxleVo.Finance.Common.Data.GL
Imports Prilelia.IxleVo.Finance.Common.Exceptions
Imports Prilelia.IxleVo.Finance.Types.GL

Namespace Validation

''' <summary>
''' Validation of a Nominal Code:
'''  - must exist in the GL Codes table or table of short codes (if allowed by policy)
'''  - must be not suspended
''' Exception thrown if code is not valid
''' </summary>
Public Class ValidNominalCode
  Inherits SageBusinessObject
  Implements IValidNominalCode

  ''' <summary>
  ''' Checked only when ProjectConfig.DA0567 is on. ViaProjectOnly rejects codes whose PRPostType is
  ''' "D", NotViaProject rejects "P", and None rejects neither.
  ''' </summary>
  Public Enum ProjectAllowDirectEnum
    ViaProjectOnly
    NotViaProject
    None
  End Enum

  Private m_NominalCodeDAO As INominalCodeDAO
  Private m_AccountCodeDAO As IAccountCodeDAO
  Private m_CostCentreDAO As ICostCentreDAO
  Private m_NLShortCodeDAO As INLShortCodeDAO
  Private m_CodeStructureProvider As CodeStructureProvider
  ''' <summary>
  ''' Defaults to ViaProjectOnly, the enum's zero value, so with DA0567 on, a caller that never sets
  ''' this has "D" codes rejected.
  ''' </summary>
  Private m_ProjectAllowDirect As ProjectAllowDirectEnum

#Region "Public Properties"

  Public Property NominalCodeDAO As INominalCodeDAO Implements IValidNominalCode.NominalCodeDAO
    Get
      Return m_NominalCodeDAO
    End Get
    Set(value As INominalCodeDAO)
      m_NominalCodeDAO = value
    End Set
  End Property

  Public Property AccountCodeDAO As IAccountCodeDAO Implements IValidNominalCode.AccountCodeDAO
    Get
      Return m_AccountCodeDAO
    End Get
    Set(value As IAccountCodeDAO)
      m_AccountCodeDAO = value
    End Set
  End Property

  Public Property CostCentreDAO As ICostCentreDAO Implements IValidNominalCode.CostCentreDAO
    Get
      Return m_CostCentreDAO
    End Get
    Set(value As ICostCentreDAO)
      m_CostCentreDAO = value
    End Set
  End Property

  Public Property NLShortCodeDAO As INLShortCodeDAO Implements IValidNominalCode.NLShortCodeDAO
    Get
      Return m_NLShortCodeDAO
    End Get
    Set(value As INLShortCodeDAO)
      m_NLShortCodeDAO = value
    End Set
  End Property

  Public Property CodeStructureProvider As CodeStructureProvider Implements IValidNominalCode.CodeStructureProvider
    Get
      Return m_CodeStructureProvider
    End Get
    Set(value As CodeStructureProvider)
      m_CodeStructureProvider = value
    End Set
  End Property

  Public Property ProjectAllowDirect As ProjectAllowDirectEnum Implements IValidNominalCode.ProjectAllowDirect
    Get
      Return m_ProjectAllowDirect
    End Get
    Set(value As ProjectAllowDirectEnum)
      m_ProjectAllowDirect = value
    End Set
  End Property

#End Region

#Region "Allow Options"

  ''' <summary>
  ''' False unless set, so Validate(code) does not accept short codes by default.
  ''' </summary>
  Private m_AllowShortCodes As Boolean
  Public Property AllowShortCodes As Boolean Implements IValidNominalCode.AllowShortCodes
    Set(value As Boolean)
      m_AllowShortCodes = value
    End Set
    Get
      Return m_AllowShortCodes
    End Get
  End Property

#End Region

#Region "Data"
  ''' <summary>
  ''' Nothing after Validate when the code matched a short code rather than a GL code.
  ''' </summary>
  Private m_postingCodeData As PostingCodeDTO
  Public ReadOnly Property PostingCodeData As PostingCodeDTO Implements IValidNominalCode.PostingCodeData
    Get
      Return m_postingCodeData
    End Get
  End Property

  Private m_shortCodeData As NLShortCodeDTO
  Public ReadOnly Property ShortCodeData As NLShortCodeDTO Implements IValidNominalCode.ShortCodeData
    Get
      Return m_shortCodeData
    End Get
  End Property

#End Region


  Private m_IsShortCode As Boolean
  Public Property IsShortCode As Boolean Implements IValidNominalCode.IsShortCode
    Set(value As Boolean)
      m_IsShortCode = value
    End Set
    Get
      Return m_IsShortCode
    End Get
  End Property

  Private m_AllowSuspended As Boolean
  Public Property AllowSuspended As Boolean Implements IValidNominalCode.AllowSuspended
    Set(value As Boolean)
      m_AllowSuspended = value
    End Set
    Get
      Return m_AllowSuspended
    End Get
  End Property

  ''' <summary>
  ''' Returns normally or throws. On return, either PostingCodeData holds the GL code (found or
  ''' built by TryAutoCreate), or ShortCodeData holds the short code and PostingCodeData is Nothing.
  ''' </summary>
  Public Sub Validate(code As String, shortCodesOK As Boolean) Implements IValidNominalCode.Validate

    Dim postCode As PostingCodeStructure = CodeStructureProvider.GetPostingCode

    ' Clear earlier results so data from a previous call is not returned for this code.
    m_postingCodeData = Nothing
    m_shortCodeData = Nothing

    ' the code must conform to the structure 
    Try
      ' Only a CodeStructureException falls back to the short-code lookup; any other exception is
      ' rethrown unchanged. A short code that is found here still continues to the GL lookup
      ' below.
      postCode.ValidateCode(code)
    Catch ex As CodeStructureException
      ' if its not a short code then not valid
      If Not TryShortCode(code, shortCodesOK) Then
        Throw New NLCodeNotFoundValidationException(code)
      End If
    Catch ex As Exception
      Throw
    End Try

    ' Check the Validation is active 
    NominalCodeDAO.GetDa0567 = ProjectConfig.DA0567

    ' The lookup uses the full code even when it matched as a short code. On a miss, TryShortCode
    ' runs again, repeating the lookup and refreshing ShortCodeData.
    m_postingCodeData = NominalCodeDAO.GetData(code)

    ' If not found and not a short code then 
    ' try to auto-create it 
    If (m_postingCodeData Is Nothing) AndAlso (Not TryShortCode(code, shortCodesOK)) Then
      ' Reached only for a code that is neither a GL code nor a short code. TryAutoCreate throws
      ' rather than returning Nothing, so after this PostingCodeData is Nothing only when a short
      ' code matched.
      m_postingCodeData = TryAutoCreate(code, postCode.CostCentre, postCode.AccountCode)

    End If

    ' Nothing here means a short code matched, so the suspension and project rules apply only to
    ' GL codes.
    If (m_postingCodeData IsNot Nothing) Then

      If m_postingCodeData.Suspended Then
        ' A suspended GL code passes only when AllowSuspended is set.
        If Not Me.AllowSuspended Then
          Throw New NLCodePcSuspendedValidationException(code)
        End If
      End If

      If ProjectConfig.DA0567 Then
        If (ProjectAllowDirect = ProjectAllowDirectEnum.NotViaProject) AndAlso (m_postingCodeData.PRPostType = "P") Then
          Throw New NLCodePRDirectNotAllowedException(code)
        End If
        If (ProjectAllowDirect = ProjectAllowDirectEnum.ViaProjectOnly) AndAlso (m_postingCodeData.PRPostType = "D") Then
          Throw New NLCodeProjectPostNotAllowedException(code)
        End If
      End If
    End If

  End Sub

  Public Sub Validate(code As String) Implements IValidNominalCode.Validate
    ' Uses the AllowShortCodes property in place of an explicit flag.
    Validate(code, AllowShortCodes)
  End Sub

  ''' <summary>
  ''' Returns True only when short codes are allowed, the code is at most 10 characters and
  ''' NLShortCodeDAO finds it. Longer codes return False without a lookup, so Validate goes on to
  ''' auto-creation. A lookup stores its result, found or Nothing, in ShortCodeData.
  ''' </summary>
  Protected Function TryShortCode(code As String, shortCodesOK As Boolean) As Boolean


    ' if the short code is > 10 then this method should return false
    ' so the code is checked to see if it can be auto created

    If (Not shortCodesOK) Or (code.Length > 10) Then
      Return False
    Else
      m_shortCodeData = NLShortCodeDAO.GetCode(code)
      If (m_shortCodeData Is Nothing) Then
        Return False
      Else
        Return True
      End If
    End If
  End Function

  ''' <summary>
  ''' If you got here then it is likely that the nominal could not be found, let's check if
  ''' we can auto-create it. Throw exception if not.
  ''' </summary>
  ''' <param name="code">The nominal check</param>
  ''' <param name="costCentre">Cost centre part of the nominal</param>
  ''' <param name="accountCode">Account code part of the nominal</param>
  Protected Function TryAutoCreate(code As String, costCentre As String, accountCode As String) As PostingCodeDTO
    ' get the create flag 
    If Not SageConfig.GetBool("NLAUTO") Then
      ' Auto-creation is off unless the NLAUTO setting is true; the code then counts as not found.
      Throw New NLCodeNotFoundValidationException(code)
    End If

    ' A blank or whitespace NLCCSTR setting also blocks auto-creation.
    If SageConfig.GetString("NLCCSTR").Trim().Length = 0 Then
      Throw New NLCodeNotFoundValidationException(code)
    End If

    ' try and get the costcentre
    Dim costCentreDTO As CostCentreDTO = CostCentreDAO.GetData(costCentre)
    ' Checks run on the cost centre first, then the account code, each for existence, suspension
    ' and AllowCreate. The first failure decides which exception is thrown.
    If costCentreDTO Is Nothing Then
      Throw New NLCodeCcNotFoundValidationException(code, costCentre)
    End If

    ' cost centre must NOT be suspended!
    If costCentreDTO.Suspended Then
      Throw New NLCodeCcSuspendedValidationException(code, costCentre)
    End If

    ' cost centre must allow  creation
    If Not costCentreDTO.AllowCreate Then
      Throw New NLCodeCcNoCreateValidationException(code, costCentre)
    End If

    ' try and get the Account Code
    Dim accountCodeDTO As AccountCodeDTO = AccountCodeDAO.GetData(accountCode)
    If accountCodeDTO Is Nothing Then
      Throw New NLCodeAcNotFoundValidationException(code, accountCode)
    End If

    ' account code must NOT be suspended!
    If accountCodeDTO.Suspended Then
      Throw New NLCodeAcSuspendedValidationException(code, accountCode)
    End If

    ' account code must allow  creation
    If Not accountCodeDTO.AllowCreate Then
      ' A new PostingCodeDTO is built from the two parts only when every check has passed.
      Throw New NLCodeAcNoCreateValidationException(code, accountCode)
    End If

    ' everything fine!
    Return New PostingCodeDTO(costCentreDTO, accountCodeDTO)
  End Function

End Class

End Namespace
