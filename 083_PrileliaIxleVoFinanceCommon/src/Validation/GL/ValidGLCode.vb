' Checks a posting code and returns Nothing when it may be used, or a ValidGLCodeResultDTO naming
' the first failure. Validate normalises the code through a PostingCodeStructure and writes the
' cost centre, account code and normalised code back into the caller's details object before
' looking the code up. When the structure is bad or no record exists, it falls back to
' TryShortCode, whose listed posting codes each go back through Validate, or to TryAutoCreate.
' Every DAO property and CodeStructureProvider must be set before Validate runs, and each call
' overwrites the _isShortCode instance state.
Imports Prilelia.IxleVo.Common.Core
Imports Prilelia.IxleVo.Finance.Types.GL
Imports Prilelia.IxleVo.Finance.Common.Data.GL
Imports Prilelia.IxleVo.Finance.Types


Namespace Validation.GL


    Public Class ValidGLCode
        Inherits SageBusinessObject
        Implements IValidGLCode

        ''' <summary>
        ''' Posting Code DAO
        ''' </summary>
        ''' <remarks></remarks>
        Private _NominalCodeDAO As INominalCodeDAO
        ''' <summary>
        ''' Validate reads posting code records through this. It also casts the object to
        ''' INominalCodeDAO(Of PostingCodeDTO), so the object set here must implement that interface
        ''' too, or Validate throws InvalidCastException.
        ''' </summary>
        Public Property NominalCodeDAO() As INominalCodeDAO
            Get
                Return _NominalCodeDAO
            End Get
            Set(ByVal value As INominalCodeDAO)
                _NominalCodeDAO = value
            End Set
        End Property

        ''' <summary>
        ''' Account Code DAO.
        ''' </summary>
        ''' <remarks></remarks>
        Private _AccountCodeDAO As IAccountCodeDAO
        ''' <summary>
        ''' Used for the suspended account code check in Validate and to find the account code when
        ''' a posting code is auto-created.
        ''' </summary>
        Public Property AccountCodeDAO() As IAccountCodeDAO
            Get
                Return _AccountCodeDAO
            End Get
            Set(ByVal value As IAccountCodeDAO)
                _AccountCodeDAO = value
            End Set
        End Property

        ''' <summary>
        ''' Cost Centre DAO.
        ''' </summary>
        ''' <remarks></remarks>
        Private _CostCentreDAO As ICostCentreDAO
        ''' <summary>
        ''' Used for the suspended cost centre check in Validate and to find the cost centre when a
        ''' posting code is auto-created.
        ''' </summary>
        Public Property CostCentreDAO() As ICostCentreDAO
            Get
                Return _CostCentreDAO
            End Get
            Set(ByVal value As ICostCentreDAO)
                _CostCentreDAO = value
            End Set
        End Property


        ''' <summary>
        ''' Short Code  DAO.
        ''' </summary>
        ''' <remarks></remarks>
        Private _NLShortCodeDAO As INLShortCodeDAO
        ''' <summary>
        ''' Only TryShortCode reads this, to look up a code that failed as a posting code.
        ''' </summary>
        Public Property NLShortCodeDAO() As INLShortCodeDAO
            Get
                Return _NLShortCodeDAO
            End Get
            Set(ByVal value As INLShortCodeDAO)
                _NLShortCodeDAO = value
            End Set
        End Property


        ''' <summary>
        ''' Access to posting/cost centre/accountcode strucure
        ''' </summary>
        ''' <remarks></remarks>
        Private _CodeStructureProvider As CodeStructureProvider
        ''' <summary>
        ''' Validate asks this for a PostingCodeStructure on every call and uses it to split and
        ''' normalise the code.
        ''' </summary>
        Public Property CodeStructureProvider() As CodeStructureProvider
            Get
                Return _CodeStructureProvider
            End Get
            Set(ByVal value As CodeStructureProvider)
                _CodeStructureProvider = value
            End Set
        End Property


        Public Logger As Prilelia.Logging.ILog


        ''' <summary>
        ''' Set to True when a short code matches; cleared at the start of each Validate call and
        ''' restored after the short code's own posting codes have been validated.
        ''' </summary>
        Private _isShortCode As Boolean
        ''' <summary>
        ''' Indicates whether the provided code was a short code
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property IsShortCode() As Boolean Implements IValidGLCode.IsShortCode
            Get
                Return _isShortCode
            End Get
        End Property


        ''' <summary>
        ''' The first failing check decides the result, in this order: structure and lookup, then
        ''' the short code or auto-create fallback, then ValidateCode, then the suspended cost
        ''' centre and account code records. The details object is changed in place, so the caller
        ''' sees the normalised values afterwards.
        ''' </summary>
        Public Function Validate(ByVal glCodeDTO As Types.GL.IGLCodeDetails, ByVal options As ValidGLCodeOptions) As ValidGLCodeResultDTO Implements IValidGLCode.Validate
            _isShortCode = False
            Dim myPostingCodeStructure As PostingCodeStructure = Me.CodeStructureProvider.GetPostingCode()

            ' Becomes False only when the structure rejects the code with a
            ' CodeStructureException. Such a code skips the record lookup but may still match a
            ' short code.
            Dim structureOK As Boolean = True
            Dim workingCode As String = glCodeDTO.NominalCode
            TraceLog("Validating code:{0}", workingCode)
            ' An empty code fits no structure and is no short code: it is not found.
            If workingCode Is Nothing Then Return New ValidGLCodeResultDTO("GLCodeNotFound")

            'Start logic in RS P&L and other report programmes.
            Try
                With myPostingCodeStructure
                    .AllowInsertOfDashes = True
                    ' The cost centre and account code parts are read from the structure after
                    ' this call, so they belong to the code it has just validated. NominalCode is
                    ' replaced by the returned form, so later lookups and error results use it.
                    workingCode = .ValidateCode(workingCode)
                    glCodeDTO.CostCentre = .CostCentre
                    glCodeDTO.AccountCode = .AccountCode
                    glCodeDTO.NominalCode = workingCode
                End With

                TraceLog("Code:{0} has a valid structure", workingCode)
            Catch ex As CodeStructureException
                ' 0013282 : g.e/c may have invalid characters, do not throw exception here
                structureOK = False
            Catch ex As Exception
                ' Any other exception is rethrown with its stack trace kept, so only structure
                ' failures lead to the short code fallback.
                Throw
            End Try
            ' The DA0567 setting is copied onto the DAO before GetData, so the lookup below runs
            ' with the current setting.
            CType(NominalCodeDAO, INominalCodeDAO(Of PostingCodeDTO)).GetDa0567 = ProjectConfig.DA0567
            If structureOK Then
                ' When the structure failed, PostingCodeData is left as it was, and the OrElse
                ' below never reads it.
                glCodeDTO.PostingCodeData = NominalCodeDAO.GetData(workingCode)
            End If

            ' A blank cost centre part means the code has none, so the suspended cost centre check
            ' below is skipped.
            Dim hasCostCentre As Boolean = Not String.IsNullOrWhiteSpace(myPostingCodeStructure.CostCentre)

            If (Not structureOK) OrElse glCodeDTO.PostingCodeData Is Nothing Then

                TraceLog("Code:{0} does not exist", workingCode)

                ' 0013282 : if not found, try short code feature
                Dim foundShortCode As Boolean = TryShortCode(glCodeDTO, options)
                ' Without a short code, a structurally bad code and a missing code both give
                ' GLCodeNotFound. Auto-creation is tried only for a code whose structure is valid,
                ' and only when options.AllowGeneratedCodes is set.
                If Not foundShortCode Then
                    TraceLog("Code:{0} is not a short code", workingCode)

                    If Not structureOK Then
                        Return New ValidGLCodeResultDTO("GLCodeNotFound", glCodeDTO.NominalCode)
                    ElseIf Not options.AllowGeneratedCodes Then
                        Return New ValidGLCodeResultDTO("GLCodeNotFound", glCodeDTO.NominalCode)
                    Else
                        'GL Code: Allow the automatic creation of unspecified account code,cost centres , GL codes
                        Return TryAutoCreate(glCodeDTO, myPostingCodeStructure.CostCentre, myPostingCodeStructure.AccountCode)
                    End If

                Else
                    ' Each posting code listed under the short code is validated with the same
                    ' options, and the first failure becomes this call's result.
                    Dim shortCodeResult As ValidGLCodeResultDTO = ValidateShortCodePostingCodes(glCodeDTO.ShortCodeData, options)
                    _isShortCode = True
                    Return shortCodeResult
                End If

            Else
                glCodeDTO.PostingCodeData.CostCentre = glCodeDTO.CostCentre

                'Assign the code structure's account code to the dto, so that 
                'it has been padded (if required) to the full code structure length
                glCodeDTO.PostingCodeData.AccountCode = glCodeDTO.AccountCode

                If Not glCodeDTO.PostingCodeData Is Nothing Then
                    ' ValidateCode returns a result for a failing RVS check, a suspended posting
                    ' code or a disallowed project posting type. Nothing lets the record checks
                    ' below run.
                    Dim validCode As ValidGLCodeResultDTO = ValidateCode(glCodeDTO.PostingCodeData, options)
                    If Not validCode Is Nothing Then
                        Return validCode
                    End If

                    ' When suspension is allowed, neither record is fetched. A DAO returning
                    ' Nothing for either record passes, because the suspended checks ignore a
                    ' missing record.
                    If Not options.AllowSuspended Then
                        If hasCostCentre Then
                            validCode = ValidateSuspendedCostCentre(CostCentreDAO.GetData(glCodeDTO.PostingCodeData.CostCentre))
                            If Not validCode Is Nothing Then
                                Return validCode
                            End If
                        End If

                        validCode = ValidateSuspendedAccountCode(AccountCodeDAO.GetData(glCodeDTO.PostingCodeData.AccountCode))
                        If Not validCode Is Nothing Then
                            Return validCode
                        End If
                    End If
                End If
            End If

            ' Only a found posting code that passed every check gets here, so Nothing means valid.
            Return Nothing
        End Function


        ''' <summary>
        ''' Validate each element of a short code
        ''' </summary>
        ''' <param name="shortCodeDTO"></param>
        ''' <param name="options"></param>
        ''' <remarks></remarks>
        Protected Function ValidateShortCodePostingCodes(ByVal shortCodeDTO As NLShortCodeDTO, ByVal options As ValidGLCodeOptions) As ValidGLCodeResultDTO
            ' Validate writes normalised values back into each entry. An empty list gives Nothing,
            ' so the short code passes. An entry that fails as a posting code may itself match a
            ' short code, since the same options are passed down.
            For Each shortcode As NLShortCodeDetailDTO In shortCodeDTO.NominalCodeList

                Dim postingCodeError As ValidGLCodeResultDTO = Validate(shortcode, options)
                If postingCodeError IsNot Nothing Then
                    Return postingCodeError
                End If

            Next

            Return Nothing
        End Function


        ''' <summary>
        ''' Perform custom validation on the code
        ''' </summary>
        ''' <param name="postingCodeData"></param>
        ''' <param name="options"></param>
        ''' <remarks></remarks>
        Protected Function ValidateCode(ByVal postingCodeData As PostingCodeDTO, ByVal options As ValidGLCodeOptions) As ValidGLCodeResultDTO
            'Check RVS permissions
            Dim RVSCheck As ValidGLCodeResultDTO = CheckRVSPermissions(postingCodeData.Code)
            ' The overridable CheckRVSPermissions runs first, so its result takes priority over
            ' the suspended and project posting type checks.
            If RVSCheck IsNot Nothing Then
                Return RVSCheck
            End If

            If postingCodeData.Suspended AndAlso Not options.AllowSuspended Then
                Return New ValidGLCodeResultDTO("PostingCodeSuspended")
            End If

            ' When DA0567 is on, NotViaProject rejects a PRPostType of "P" and Direct rejects a
            ' PRPostType of "D". Any other pairing passes.
            If ProjectConfig.DA0567 Then
                If options.ProjectAllowDirect = ProjectAllowDirectEnum.NotViaProject AndAlso postingCodeData.PRPostType = "P" Then
                    Return New ValidGLCodeResultDTO("PostingCodeOnlyAllowsViaPR")
                ElseIf options.ProjectAllowDirect = ProjectAllowDirectEnum.Direct AndAlso postingCodeData.PRPostType = "D" Then
                    Return New ValidGLCodeResultDTO("PostingCodeOnlyAllowsDirect")
                End If
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' Perform Sage Select/Pegasus specific checks
        ''' </summary>
        ''' <param name="code"></param>
        ''' <remarks></remarks>
        Protected Overridable Function CheckRVSPermissions(ByVal code As String) As ValidGLCodeResultDTO
            ' The base check passes every code; a subclass overrides this to return its own
            ' result.
            Return Nothing

        End Function


        ''' <summary>
        ''' Perform checks for short codes
        ''' </summary>
        ''' <param name="glCodeDTO"></param>
        ''' <param name="options"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Protected Function TryShortCode(ByVal glCodeDTO As IGLCodeDetails, ByVal options As ValidGLCodeOptions) As Boolean
            Dim code As String = glCodeDTO.NominalCode

            ' A code is looked up only when options.AllowShortCodes is set and the code is at most
            ' 10 characters long. For example, an 11-character code returns False at once.
            If Not options.AllowShortCodes Or code.Length > 10 Then
                Return False
            End If


            ' The lookup result is stored even when it is Nothing, so ShortCodeData never keeps an
            ' earlier match after a miss.
            glCodeDTO.ShortCodeData = NLShortCodeDAO.GetCode(code)

            If glCodeDTO.ShortCodeData Is Nothing Then
                Return False
            End If

            _isShortCode = True

            Return True
        End Function

        ''' <summary>
        ''' Create the posting code from its cost centre and account code when auto-creation is allowed
        ''' </summary>
        ''' <param name="glCodeDTO"></param>
        ''' <param name="costCentre"></param>
        ''' <param name="accountCode"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Protected Function TryAutoCreate(ByVal glCodeDTO As IGLCodeDetails, ByVal costCentre As String, ByVal accountCode As String) As ValidGLCodeResultDTO
            ' Auto-creation needs the NLAUTO setting on and a non-blank NLCCSTR setting. If either
            ' is missing, the result is GLCodeNotFound, just as when generation is not allowed.
            If Not SageConfig.GetBool("NLAUTO") Then
                Return New ValidGLCodeResultDTO("GLCodeNotFound", glCodeDTO.NominalCode)
            End If

            Dim [structure] As String = SageConfig.GetString("NLCCSTR").Trim()
            If [structure].Length = 0 Then
                Return New ValidGLCodeResultDTO("GLCodeNotFound", glCodeDTO.NominalCode)
            End If


            ' The cost centre is checked before the account code, so when both fail only the cost
            ' centre's result is returned.
            Dim costCentreDTO As CostCentreDTO = CostCentreDAO.GetData(costCentre)
            Dim [error] As ValidGLCodeResultDTO = ValidateCostCentre(costCentre, costCentreDTO)
            If [error] IsNot Nothing Then
                Return [error]
            End If

            Dim accountCodeDTO As AccountCodeDTO = AccountCodeDAO.GetData(accountCode)
            [error] = ValidateAccountCode(accountCode, accountCodeDTO)
            If [error] IsNot Nothing Then
                Return [error]
            End If


            ' A PostingCodeDTO is built from the two records only here. Returning Nothing tells
            ' Validate the code passes.
            glCodeDTO.PostingCodeData = New PostingCodeDTO(costCentreDTO, accountCodeDTO)

            Return Nothing
        End Function


        ''' <summary>
        ''' Checks validity of Cost Centre
        ''' </summary>
        ''' <param name="costCentre"></param>
        ''' <param name="costCentreDTO"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>

        Private Function ValidateCostCentre(ByVal costCentre As String, ByVal costCentreDTO As CostCentreDTO) As ValidGLCodeResultDTO

            ' The checks run in the order missing, suspended, then not allowed to create.
            ' ValidateAccountCode checks create permission before suspension. So a suspended
            ' record with AllowCreate False reports CostCentreSuspended here but
            ' AccountCodeNotAllowCreate there.
            If costCentreDTO Is Nothing Then
                Return New ValidGLCodeResultDTO("CostCentreNotFound", costCentre)
            End If

            Dim [error] As ValidGLCodeResultDTO = ValidateSuspendedCostCentre(costCentreDTO)
            If [error] IsNot Nothing Then
                Return [error]
            End If

            If costCentreDTO.AllowCreate = False Then
                Return New ValidGLCodeResultDTO("CostCentreNotAllowCreate", costCentreDTO.Code)
            End If

            Return Nothing
        End Function

        Private Function ValidateSuspendedCostCentre(ByVal costCentreDTO As CostCentreDTO) As ValidGLCodeResultDTO
            ' A missing record passes, because Validate hands in the raw DAO result, which may be
            ' Nothing.
            If costCentreDTO IsNot Nothing Then
                If costCentreDTO.Suspended Then
                    Return New ValidGLCodeResultDTO("CostCentreSuspended", costCentreDTO.Code)
                End If
            End If

            Return Nothing
        End Function

        ''' <summary>
        ''' Checks validity of account code
        ''' </summary>
        ''' <param name="accountCode"></param>
        ''' <param name="accountCodeDTO"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>

        Private Function ValidateAccountCode(ByVal accountCode As String, ByVal accountCodeDTO As AccountCodeDTO) As ValidGLCodeResultDTO

            If accountCodeDTO Is Nothing Then
                Return New ValidGLCodeResultDTO("AccountCodeNotFound", accountCode)
            End If

            If accountCodeDTO.AllowCreate = False Then
                Return New ValidGLCodeResultDTO("AccountCodeNotAllowCreate", accountCodeDTO.Code)
            End If


            Return ValidateSuspendedAccountCode(accountCodeDTO)
        End Function

        Private Function ValidateSuspendedAccountCode(ByVal accountCodeDTO As AccountCodeDTO) As ValidGLCodeResultDTO
            ' A missing record passes, as in ValidateSuspendedCostCentre.
            If accountCodeDTO IsNot Nothing Then
                If accountCodeDTO.Suspended Then
                    Return New ValidGLCodeResultDTO("AccountCodeSuspended", accountCodeDTO.Code)
                End If
            End If
            Return Nothing
        End Function

        Public Sub New()
        End Sub

        ''' <summary>
        ''' Arguments are formatted only when a logger is set. String.Format throws FormatException
        ''' if the braces in message do not match params.
        ''' </summary>
        Protected Sub TraceLog(ByVal message As String, ByVal ParamArray params() As Object)
            If Logger IsNot Nothing Then
                Logger.Trace(String.Format(message, params))
            End If
        End Sub


    End Class
End Namespace
