' Validates a posting code made from a cost centre and, optionally, an account code, and fills the
' posting code from those master records. PostCodeValidator splits the code to decide whether it
' stops at the cost centre. The two DAOs look up the cost centre and account, account settings are
' copied across, and BuildNLMastDescription produces the description. Either path ends by clearing
' Suspended and taking the cost centre's currency. A failed lookup adds one message and stops
' validation.
Imports Prilelia.IxleVo.Finance.Types.GL
Imports Prilelia.IxleVo.Common.Validation
Imports Prilelia.IxleVo.Finance.Common.Validation

Namespace PostingCode
''' <summary>
''' Holds the four cost centre and account descriptions plus an optional formula and turns them into
''' one description string; it keeps no other state, so BuildDescription gives the same result each
''' time for the same values.
''' </summary>
Public Class BuildNLMastDescription

    Private _NLAccountShortDescription As String
    Private _NLAccountDescription As String
    Private _NLCostShortDescription As String
    Private _NLCostDescription As String
    Private _DescriptionFormula As String

    Public Sub New(nlCostShortDescription As String, _
                   nlCostDescription As String, _
                   nlAccountShortDescription As String, _
                   nlAccountDescription As String, _
                   descriptionFormula As String)
        Me.NLAccountShortDescription = nlAccountShortDescription
        Me.NLAccountDescription = nlAccountDescription
        Me.NLCostShortDescription = nlCostShortDescription
        Me.NLCostDescription = nlCostDescription
        Me.DescriptionFormula = descriptionFormula
    End Sub

    Public Property NLAccountShortDescription As String
        Get
            Return _NLAccountShortDescription
        End Get
        Set(value As String)
            _NLAccountShortDescription = value
        End Set
    End Property

    Public Property NLAccountDescription As String
        Get
            Return _NLAccountDescription
        End Get
        Set(value As String)
            _NLAccountDescription = value
        End Set
    End Property

    Public Property NLCostShortDescription As String
        Get
            Return _NLCostShortDescription
        End Get
        Set(value As String)
            _NLCostShortDescription = value
        End Set
    End Property

    Public Property NLCostDescription As String
        Get
            Return _NLCostDescription
        End Get
        Set(value As String)
            _NLCostDescription = value
        End Set
    End Property

    Public Property DescriptionFormula As String
        Get
            Return _DescriptionFormula
        End Get
        Set(value As String)
            _DescriptionFormula = value
        End Set
    End Property

    Public Function BuildDescription() As String

        Dim strDescription As String
        Dim strCost As String
        Dim strAccount As String
        Dim openBrace As Integer
        Dim strCode As String
        Dim bTrim As Boolean
        Dim strNewDescription As String
        Dim iLength As Integer
        Dim bNoLength As Boolean

        ' With no formula, each side prefers its short description and falls back to the long one
        ' only when the short is blank; each is cut to 15 characters, trimmed and joined by one
        ' space. Example: cost short blank, cost long "Sales Department East", account short
        ' "Travel" gives "Sales Departmen Travel".
        If (String.IsNullOrWhiteSpace(DescriptionFormula)) Then
            ' Set description to cost centre and account descs
            If String.IsNullOrWhiteSpace(Me.NLCostShortDescription) Then
                strCost = Me.NLCostDescription
            Else
                strCost = Me.NLCostShortDescription
            End If
            If String.IsNullOrWhiteSpace(Me.NLAccountShortDescription) Then
                strAccount = Me.NLAccountDescription
            Else
                strAccount = Me.NLAccountShortDescription
            End If

            Return Left(strCost, 15).Trim() + " " + Left(strAccount, 15).Trim()
        Else
            strDescription = DescriptionFormula
            ' Each pass expands the first {...} field and replaces every identical copy of it,
            ' until no "{" remains. A field is an optional T or t (trim), one code letter, then
            ' optional digits for a length. Example: "{Tc10}-{A}" first becomes the cost short
            ' description cut to 10 and trimmed, then "{A}" has no length and becomes the whole
            ' account long description.
            Do
                openBrace = strDescription.IndexOf("{")
                Dim closeBrace As Integer = strDescription.IndexOf("}")
                If (openBrace = -1) Then Exit Do
                bTrim = False
                bNoLength = False
                If (closeBrace = 0) Then
                    Throw New Exception("Formula error found in BuildNLMastDescription ")
                End If

                Dim strField As String = strDescription.Substring(openBrace, closeBrace - openBrace + 1)
                Dim strLength As String
                strCode = strField.Substring(1, 1)
                ' If descr needs tailing blanks removed flag needs to be set
                If (UCase$(strCode) = "T") Then
                    bTrim = True
                    strCode = strField.Substring(2, 1)
                    ' After a trim marker the code letter is the third character, and the length
                    ' is everything between it and the closing brace; otherwise the length starts
                    ' at the third character. For "{c}" the length text is empty.
                    strLength = strField.Substring(3, strField.Length - 4)
                Else
                    strLength = strField.Substring(2, strField.Length - 3)
                End If

                If (String.IsNullOrEmpty(strLength)) Then
                    bNoLength = True
                Else
                    Try
                        ' A length that does not parse as an integer is rethrown with the whole
                        ' formula in the message.
                        iLength = Integer.Parse(strLength)
                    Catch e As Exception
                        Throw New Exception(String.Format("Invalid length {0} in description formula {1}", strLength, Me.DescriptionFormula))
                    End Try
                End If

                strNewDescription = "" ' set a default to catch inval chars.
                ' code = the first letter of the bit to build : A/a - account : C/c - cost centre
                ' capital letter creates the long descr,lower the short
                Select Case strCode
                    Case "c"
                        strNewDescription = Me.NLCostShortDescription
                    Case "C"
                        strNewDescription = Me.NLCostDescription
                    Case "a"
                        strNewDescription = Me.NLAccountShortDescription
                    Case "A"
                        strNewDescription = Me.NLAccountDescription
                End Select

                ' Trim with no length trims the whole description. Trim with a length truncates
                ' first, then trims. A length alone truncates without trimming. With neither, the
                ' description goes in unchanged.
                If (bNoLength And bTrim) Then                            ' remove all trailing blanks
                    strNewDescription = strNewDescription.Trim()
                ElseIf (bTrim) Then                   ' truncate & remove trailing blanks
                    strNewDescription = Left(strNewDescription, iLength).Trim()
                ElseIf (bNoLength = False) Then
                    strNewDescription = Left(strNewDescription, iLength)
                End If
                ' replace controll string with description
                strDescription = strDescription.Replace(strField, strNewDescription)
            Loop
            ' Return the replacement string
            Return strDescription
        End If

    End Function
End Class

Public Class CreatePCFromCCAndAccountValidator
    Inherits MasterDTOValidatorBase(Of PostingCodeDTO)

    ''' <summary>
    ''' None of these collaborators is created here. InternalValidate uses the first three on every
    ''' call and the account DAO only for codes that go beyond the cost centre.
    ''' </summary>
    Private _PostCodeValidator As Finance.Common.Validation.IPostCodeValidator
    Private _CodeStructureProvider As Finance.Common.CodeStructureProvider
    Private _CostCentreNotDetailOnlyDAO As Finance.Common.Data.GL.ICostCentreDAO
    Private _AccountCodeNotDetailOnlyDAO As Finance.Common.Data.GL.IAccountCodeDAO

    Public Property PostCodeValidator() As Finance.Common.Validation.IPostCodeValidator
        Get
            Return Me._PostCodeValidator
        End Get
        Set(ByVal value As Finance.Common.Validation.IPostCodeValidator)
            Me._PostCodeValidator = value
        End Set
    End Property

    Public Property CodeStructureProvider() As Finance.Common.CodeStructureProvider
        Get
            Return Me._CodeStructureProvider
        End Get
        Set(ByVal value As Finance.Common.CodeStructureProvider)
            Me._CodeStructureProvider = value
        End Set
    End Property

    Public Property CostCentreNotDetailOnlyDAO() As Finance.Common.Data.GL.ICostCentreDAO
        Get
            Return Me._CostCentreNotDetailOnlyDAO
        End Get
        Set(ByVal value As Finance.Common.Data.GL.ICostCentreDAO)
            Me._CostCentreNotDetailOnlyDAO = value
        End Set
    End Property

    Public Property AccountCodeNotDetailOnlyDAO() As Finance.Common.Data.GL.IAccountCodeDAO
        Get
            Return Me._AccountCodeNotDetailOnlyDAO
        End Get
        Set(ByVal value As Finance.Common.Data.GL.IAccountCodeDAO)
            Me._AccountCodeNotDetailOnlyDAO = value
        End Set
    End Property

    Protected Overrides Function InternalValidate(postingCodeDTO As Finance.Types.GL.PostingCodeDTO) As Boolean
        Dim costCentreOnly As Boolean
        Dim costCentreCode As Finance.Common.StructuredCode
        Dim costCentreDTO As CostCentreDTO
        Dim accountCodeDTO As AccountCodeDTO
        Dim descriptionBuilder As BuildNLMastDescription

        costCentreCode = Me.CodeStructureProvider.GetCostCentre()
        ' The cost centre structure must be given to PostCodeValidator before Validate, which then
        ' exposes the FullCode tested below.
        Me.PostCodeValidator.CostCentre = costCentreCode
        Me.PostCodeValidator.Validate(postingCodeDTO.Code, Nothing, Nothing, Nothing)
        ' A code no longer than the cost centre segment is treated as cost-centre-only. Example:
        ' with a 4-character cost centre, full code "1000" (length 4) is cost-centre-only while
        ' "1000AB12" is not. When the cost centre length is 0 this never applies.
        If costCentreCode.CodeLength <> 0 AndAlso Me.PostCodeValidator.FullCode.Length <= costCentreCode.CodeLength Then
            costCentreOnly = True
        End If

        ' The cost centre is checked for every code. A missing or suspended one adds its message
        ' and returns before any account lookup.
        costCentreDTO = Me.CostCentreNotDetailOnlyDAO.GetData(postingCodeDTO.CostCentre)
        If costCentreDTO Is Nothing Then
            Me.AddMessage("CreatePCUsingCostCentresValidator.InvalidCostCentre")
            Return False
        End If
        If costCentreDTO.Suspended Then
            Me.AddMessage("CreatePCUsingCostCentresValidator.CostCentreSuspended")
            Return False
        End If

        If Not costCentreOnly Then
            accountCodeDTO = Me.AccountCodeNotDetailOnlyDAO.GetData(postingCodeDTO.AccountCode)
            If accountCodeDTO Is Nothing Then
                Me.AddMessage("CreatePCUsingCostCentresValidator.InvalidAccountCode")
                Return False
            End If
            If accountCodeDTO.Suspended Then
                Me.AddMessage("CreatePCUsingCostCentresValidator.AccountCodeSuspended")
                Return False
            End If
            ' Account settings are copied before the description is built, and the built
            ' description is cut to 30 characters.
            CopyFromAccountCode(postingCodeDTO, accountCodeDTO)
            descriptionBuilder = New BuildNLMastDescription(costCentreDTO.ShortDescription,
                                                            costCentreDTO.Description,
                                                            accountCodeDTO.ShortDescription,
                                                            accountCodeDTO.Description,
                                                            postingCodeDTO.DescriptionFormula)
            postingCodeDTO.Description = Left(descriptionBuilder.BuildDescription(), 30)
        End If

        ' A cost-centre-only code takes the cost centre's alpha code and long description, is
        ' typed "C" and never revalues; these overwrite any values already on the DTO.
        If costCentreOnly Then
            With postingCodeDTO
                .Revalue = False
                .AlphaCode = costCentreDTO.AlphaCode
                .AccountType = "C"
                .Description = costCentreDTO.Description
            End With
        End If

        ' Reached only when every check passed: the posting code is left unsuspended and takes the
        ' cost centre's currency, replacing whatever the caller supplied.
        postingCodeDTO.Suspended = False
        postingCodeDTO.CurrencyCode = costCentreDTO.CurrencyCode
        Return True
    End Function

    ''' <summary>
    ''' Fields that are Nothing on the posting code take the account's value, so values the caller
    ''' supplied survive. This covers the short description, security category, memo, analysis
    ''' codes, alpha code and comments. Archive period, credit/debit indicator, direct and summary
    ''' posting, revalue and account type are always overwritten from the account. An empty string
    ''' is not Nothing and is kept.
    ''' </summary>
    Protected Overridable Sub CopyFromAccountCode(ByRef postingCodeDTO As PostingCodeDTO, ByRef accountCodeDTO As AccountCodeDTO)
        With postingCodeDTO
            If .ShortDescription Is Nothing Then
                .ShortDescription = accountCodeDTO.ShortDescription
            End If
            If .SecurityCategory Is Nothing Then
                .SecurityCategory = accountCodeDTO.SecurityCategory
            End If
            .ArchivePeriod = accountCodeDTO.ArchivePeriod
            .CreditDebitInd = accountCodeDTO.CreditDebitInd
            .DirectPosting = accountCodeDTO.DirectPosting
            .Revalue = accountCodeDTO.Revalue
            .AccountType = accountCodeDTO.AccountType
            If .Memo Is Nothing Then
                .Memo = accountCodeDTO.Memo
            End If
            .SummaryPosting = accountCodeDTO.SummaryPosting
            If .Analysis1 Is Nothing Then
                .Analysis1 = accountCodeDTO.Analysis1
            End If
            If .Analysis2 Is Nothing Then
                .Analysis2 = accountCodeDTO.Analysis2
            End If
            If .Analysis3 Is Nothing Then
                .Analysis3 = accountCodeDTO.Analysis3
            End If
            If .AlphaCode Is Nothing Then
                .AlphaCode = accountCodeDTO.AlphaCode
            End If
            If .Comments Is Nothing Then
                .Comments = accountCodeDTO.Comments
            End If
        End With
    End Sub
End Class
End Namespace
