Imports System.Data
Imports Prilelia.API.Framework.Data
Imports Prilelia.API.Framework.QueryBuilder
Imports Prilelia.IxleVo.Common.Core
Imports Prilelia.IxleVo.Common.Data
Imports Prilelia.IxleVo.Common.Types
Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.IxleVo.Finance.Types.CE
Imports Prilelia.IxleVo.Finance.Types.GL
Imports Spring.Data.Generic

Namespace Data.GL

    ''' <summary>
    ''' Account codes normally live in nlaccm, keyed by account_code. When ForceUseNLMast is true,
    ''' every table, key column, mapper and builder switches to nlmastm, keyed by nominal_code.
    ''' </summary>
    Public Class AccountCodeDAO
        Inherits AccountCodeCommonDAO(Of AccountCodeDTO, AccountCodeDownloadDTO)
        Implements IAccountCodeDAO

        ' Do not attempt to use nlaccm or nlsumm tables on upgrade, or the company might be unable to start.
        Private Function ForceUseNLMast() As Boolean
            ' This is true when the NLCCSTR setting is missing, empty or whitespace. The setting
            ' is read on every call and not cached, so a change applies to later calls.
            Return String.IsNullOrWhiteSpace(SageConfig.GetString("NLCCSTR"))
        End Function

        ''' <summary>
        ''' The name of the main nominal ledger code table- normally nlaccm, but can be forced to nlmast
        ''' </summary>
        Protected Overrides ReadOnly Property MasterTableName As String
            Get
                Return FullTableName(If(ForceUseNLMast, "nlmastm", "nlaccm"))
            End Get
        End Property

        Protected Overrides Function CreateBrowseMapper() As IRowMapper(Of AccountCodeDownloadDTO)
            ' The mapper must get the same flag as the browse builder, because both leave out the
            ' build column when nlmastm is used.
            Return New AccountCodeDownloadMapper(ForceUseNLMast)
        End Function

        ' These are overriden so that the QueryBuilders can be configured for NLMAST (if necessery)
        Protected Overrides Function CreateQueryBuilder() As MasterDataExtQueryBuilderBase
            Dim qb = MyBase.CreateQueryBuilder(Of AccountCodeQueryBuilder)()
            ' Each builder gets the same flag so its table and key column match the DB helper and
            ' the mapper.
            qb.ForceUseNLMast = ForceUseNLMast()
            Return qb
        End Function

        Protected Overrides Function CreateBrowseQueryBuilder() As MasterDataQueryBuilderBase
            Dim qb = MyBase.CreateQueryBuilder(Of AccountCodeBrowseQueryBuilder)()
            qb.ForceUseNLMast = ForceUseNLMast()
            Return qb
        End Function

        Protected Overrides Function CreateExistsQueryBuilder() As MasterDataExistsQueryBuilderBase
            Dim qb = MyBase.CreateQueryBuilder(Of AccountCodeExistQueryBuilder)()
            qb.ForceUseNLMast = ForceUseNLMast()
            Return qb
        End Function

        Protected Overrides Function CreateDBHelper() As MasterDBHelper(Of AccountCodeDTO)
            Return New AccountCodeDBHelper(ForceUseNLMast)
        End Function
    End Class

    ''' <summary>
    ''' A DAO which does not auto-set the detail only flag. This is needed for Traders' Summary as the Account Code
    ''' can be set to analysis code A, B or C level
    ''' </summary>
    Public Class AccountCodeNotDetailOnlyDAO
        Inherits AccountCodeDAO
        ''' <summary>
        ''' The _detailOnly initializer in GLCodeDAO runs first and sets it to True. This
        ''' constructor then clears it, so no builder adds the code-length filter and codes at every
        ''' level are returned.
        ''' </summary>
        Public Sub New()
            _detailOnly = False ' set the field directly - no propert setter for it but XML for NLT3000 will not have the setting so auto-sets to true by default
        End Sub
    End Class

    Public Class AccountCodeDownloadMapper
        Implements IRowMapper(Of AccountCodeDownloadDTO)

        ' Need to know whether to force the usage of the nlmast table for the upgrade
        Public Property ForceUseNLMast As Boolean = False

        Public Sub New(forceNLMast As Boolean)
            ForceUseNLMast = forceNLMast
        End Sub

        Public Function MapRow(reader As IDataReader, rowNum As Integer) As AccountCodeDownloadDTO Implements IRowMapper(Of AccountCodeDownloadDTO).MapRow
            ' The reader must be a NullMappingDataReader, otherwise the cast throws
            ' InvalidCastException.
            Dim nullreader = CType(reader, NullMappingDataReader)

            Dim dto = New AccountCodeDownloadDTO With {
            .Code = nullreader.GetString(CodeColumnName),
            .Description = nullreader.GetString("description"),
            .Type = nullreader.GetString("kind"),
            .Direct = nullreader.GetString("direct_posting")
            }

            ' The build column is only selected for nlaccm. Reading it on the nlmastm path would
            ' ask for a column that is not in the result set, so Create is left unset there.
            If Not ForceUseNLMast Then
                dto.Create = nullreader.GetString("build")
            End If

            Return dto
        End Function

        Protected ReadOnly Property CodeColumnName As String
            Get
                ' This must name the same column as KeyColumn in the account query builders.
                Return If(ForceUseNLMast, "nominal_code", "account_code")
            End Get
        End Property

    End Class

    ''' <summary>
    ''' A subclass of AnalysisCodeDAO which handles the difference in CE codes used for GL validation (08* codes).
    ''' </summary>
    Public Class NLAnalysisCodeDAO
        Inherits AnalysisCodeDAO
        Implements INLAnalysisCodeDAO


        Private _useDeptForAnalysis As Boolean

        ''' <summary>
        ''' Analysis types A, B and C map to kinds 082, 083 and 084. Any other type throws
        ''' ArgumentException, which then comes out of Validate and GetAnalysisCodes.
        ''' </summary>
        Protected Overrides Function CenaCodeKind(codeType As analysisCodeType) As String
            Select Case codeType
                Case analysisCodeType.A
                    Return "082"
                Case analysisCodeType.B
                    Return "083"
                Case analysisCodeType.C
                    Return "084"
                Case Else
                    Throw New ArgumentException("Only Analysis Code A to C supported for direct GL transactions")
            End Select
        End Function
    End Class

    ''' <summary>
    ''' Subclasses supply the code kind for each analysis type. Both CE DAOs must be set before
    ''' Validate or GetAnalysisCodes is called.
    ''' </summary>
    Public MustInherit Class AnalysisCodeDAO
        Inherits SageBusinessObject
        Implements IAnalysisCodeDAO

        Public Property CECenacodeDAO As ICECenacodeDAO Implements IAnalysisCodeDAO.CECenacodeDAO
        Public Property CECenatypeDAO As ICECenatypeDAO Implements IAnalysisCodeDAO.CECenatypeDAO


        Protected MustOverride Function CenaCodeKind(codeType As analysisCodeType) As String

        Public Overridable Function Validate(codeType As analysisCodeType, analysisCode As String) As Boolean Implements IAnalysisCodeDAO.Validate
            ' Whether a code is mandatory is not checked here. A null or whitespace code passes
            ' without any lookup.
            If String.IsNullOrWhiteSpace(analysisCode) Then
                Return True ' blank is OK when not mandatory
            End If

            ' For a non-blank code, an unsupported analysis type throws here, before any data
            ' access.
            Dim kind = CenaCodeKind(codeType)
            Dim codeTypeDTO = CECenatypeDAO.GetData(kind)

            ' The Valid flag is accepted in either case. Any other value, including Nothing, means
            ' codes of this kind are not checked.
            If codeTypeDTO.Valid = "Y" Or codeTypeDTO.Valid = "y" Then
                Return CECenacodeDAO.Exist(kind, analysisCode)
            End If

            Return True ' No validation required
        End Function

        Public Function GetAnalysisCodes(analysisCode As analysisCodeType) As List(Of CECenacodeDTO) Implements IAnalysisCodeDAO.GetAnalysisCodes
            ' Returns every code of the kind. An unsupported analysis type throws.
            Return CECenacodeDAO.GetCodes(CenaCodeKind(analysisCode))
        End Function
    End Class
End Namespace
