' For a new posting code, creates the missing higher-level header codes formed from its leading
' segments. SplitPostCode validates each prefix, and NominalCodeNotDetailOnlyDAO checks whether it
' already exists. An absent prefix is run through CreatePCFromCCAndAccountValidator, which fills
' it in, and is then collected in the parent's SubLevels. All four properties must be set before
' validation.
Imports Prilelia.IxleVo.Common.Validation
Imports Prilelia.IxleVo.Finance.Types.GL
Imports Prilelia.IxleVo.NLPC2.PostingCode
Imports Prilelia.IxleVo.Common.Validation.Interfaces
Imports Prilelia.IxleVo.Finance.Common.Validation

Namespace PostingCode
Public Class SubHeaderCreationValidator
    Inherits MasterDTOValidatorBase(Of PostingCodeDTO)

    Private _CodeStructureProvider As Finance.Common.CodeStructureProvider
    Private _CreatePCFromCCAndAccountValidator As CreatePCFromCCAndAccountValidator
    Private _PCSplitPostCode As SplitPostCode
    Private _NominalCodeNotDetailOnlyDAO As Finance.Common.Data.GL.INominalCodeDAO
    Public Property CodeStructureProvider() As Finance.Common.CodeStructureProvider
        Get
            Return Me._CodeStructureProvider
        End Get
        Set(ByVal value As Finance.Common.CodeStructureProvider)
            Me._CodeStructureProvider = value
        End Set
    End Property

    Public Property CreatePCFromCCAndAccountValidator() As CreatePCFromCCAndAccountValidator
        Get
            Return Me._CreatePCFromCCAndAccountValidator
        End Get
        Set(ByVal value As CreatePCFromCCAndAccountValidator)
            Me._CreatePCFromCCAndAccountValidator = value
        End Set
    End Property

    Public Property PCSplitPostCode() As SplitPostCode
        Get
            Return Me._PCSplitPostCode
        End Get
        Set(ByVal value As SplitPostCode)
            Me._PCSplitPostCode = value
        End Set
    End Property

    Public Property NominalCodeNotDetailOnlyDAO() As Finance.Common.Data.GL.INominalCodeDAO
        Get
            Return Me._NominalCodeNotDetailOnlyDAO
        End Get
        Set(ByVal value As Finance.Common.Data.GL.INominalCodeDAO)
            Me._NominalCodeNotDetailOnlyDAO = value
        End Set
    End Property



    ''' <summary>
    ''' Overridden to implement this object specific validation
    ''' </summary>
    ''' <param name="postingCodeDTO">Object to validate</param>
    ''' <returns></returns>
    Protected Overrides Function InternalValidate(postingCodeDTO As Finance.Types.GL.PostingCodeDTO) As Boolean
        ' Existing posting codes skip header creation and leave SubLevels untouched.
        If postingCodeDTO.IsNew = False Then
            Return True
        End If

        Return CreateSubHeaders(postingCodeDTO)

    End Function


    Private Function CreateSubHeaders(postingCodeDTO As PostingCodeDTO) _
                    As Boolean
        Dim subHeaderPostCode As Finance.Types.GL.PostingCodeDTO
        Dim postCode As Finance.Common.StructuredCode

        postCode = Me.CodeStructureProvider.GetPostingCode

        ' SubLevels is replaced on every run, so repeated validation does not pile up headers.
        ' ExtractSegments must run before ElementsUsed and LeadSectionLengths are read.
        postingCodeDTO.SubLevels = New PostingCodeList()
        postCode.ExtractSegments(postingCodeDTO.Code)

        ' Indexes run from ElementsUsed - 2 down to 0, skipping the last used element. Example:
        ' with three elements used, prefixes of length LeadSectionLengths(1) then
        ' LeadSectionLengths(0) are tried. With one element the loop does not run and the method
        ' returns True with SubLevels empty.
        For idx As Integer = postCode.ElementsUsed - 2 To 0 Step -1
            Dim postingCodeForCreationDTO As New PostingCodeBaseDTO()
            subHeaderPostCode = New PostingCodeDTO
            postingCodeForCreationDTO.Children.AddChild(subHeaderPostCode)
            subHeaderPostCode.Code = postingCodeDTO.Code.Substring(0, postCode.LeadSectionLengths(CShort(idx)))
            ' Each sub-header inherits the parent's description formula, so its description is
            ' built by the same formula.
            subHeaderPostCode.DescriptionFormula = postingCodeDTO.DescriptionFormula

            ' Any failure returns False at once; headers already added to SubLevels stay there.
            If Not Me.PCSplitPostCode.Validate(subHeaderPostCode) Then
                Return False
            End If

            ' Headers already stored are neither revalidated nor added to SubLevels.
            If Not Me.NominalCodeNotDetailOnlyDAO.Exists(subHeaderPostCode.Code) Then
                If Not Me.CreatePCFromCCAndAccountValidator.Validate(subHeaderPostCode) Then
                    Return False
                End If
                postingCodeDTO.SubLevels.Add(subHeaderPostCode)
            End If
        Next
        Return True
    End Function

    ''' <summary>
    ''' Allows child classes to set the message parameters that will be used to show the validation failure message
    ''' </summary>
    ''' <param name="objectToValidate">object being validated</param>
    Protected Overrides Sub SetMessageParameters(objectToValidate As PostingCodeDTO)
        Me.MessageParameters = New List(Of String) From {objectToValidate.CostCentre,
                                                         objectToValidate.AccountCode}
    End Sub
End Class
End Namespace
