Imports System.Data
Imports Prilelia.API.Framework.Cache
Imports Prilelia.IxleVo.Common
Imports Prilelia.IxleVo.Common.Data
Imports Prilelia.IxleVo.Common.Types
Imports Prilelia.IxleVo.Distribution.Types
Imports Prilelia.IxleVo.Finance.Common.Data.GL
Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.IxleVo.Finance.Types.GL
Imports Spring.Data.Common
Imports Spring.Data.Generic
Imports System.Linq

Namespace Data.GL

    ''' <summary>
    ''' Fixes the generic DAO to PostingCodeDTO so it can serve the non-generic INominalCodeDAO.
    ''' </summary>
    Public Class NominalCodeDAO
        Inherits NominalCodeDAO(Of PostingCodeDTO)
        Implements INominalCodeDAO


    End Class

    ''' <summary>
    ''' Defines an implmentation of Nominal Codes.
    ''' </summary>
    ''' <remarks></remarks>
    Public Class NominalCodeDAO(Of T As {PostingCodeDTO, New})
        Inherits AccountCodeCommonDAO(Of T, PostingCodeDownloadDTO)
        Implements INominalCodeDAO(Of T)

        ''' <summary>
        ''' This is the nominal master table used by the base class and by Delete.
        ''' </summary>
        Protected Overrides ReadOnly Property MasterTableName As String
            Get
                Return FullTableName("nlmastm")
            End Get
        End Property

        ''' <summary>
        ''' The value is copied into each query builder when the builder is created. Changing it
        ''' afterwards affects only builders created later.
        ''' </summary>
        Public Property GetDa0567 As Boolean Implements INominalCodeDAO(Of T).GetDa0567

        ''' <summary>
        ''' Returns the DTO for the given code.
        ''' </summary>
        ''' <param name="code">Unique key to Nominal record.</param>
        ''' <returns>The data transfer object.</returns>
        ''' <remarks></remarks>
        <CacheResultsByParameter("SageMasterCompanyCache", True)>
        Public Overrides Function GetData(code As String) As T
            Dim dto As T = MyBase.GetData(code)
            If dto Is Nothing Then Return dto
            Dim CodeStructure As PostingCodeStructure

            ' AccountCode and CostCentre are read from the structure after ValidateCode has
            ' processed code, so ValidateCode must stay before those reads.
            CodeStructure = CodeStructureProvider.GetPostingCode()
            CodeStructure.ValidateCode(code)

            dto.AccountCode = CodeStructure.AccountCode
            dto.CostCentre = CodeStructure.CostCentre

            Return dto
        End Function

        ''' <summary>
        ''' Creates a new query builder for nominal code queries.
        ''' </summary>
        ''' <returns>New query builder for nominal code queries.</returns>
        Protected Overrides Function CreateQueryBuilder() As MasterDataExtQueryBuilderBase
            Dim builder As NominalCodeQueryBuilder = CreateQueryBuilder(Of NominalCodeQueryBuilder)()

            builder.GetDa0567 = GetDa0567

            Return builder
        End Function

        ''' <summary>
        ''' Deletes the given nominal code.
        ''' </summary>
        ''' <param name="nominalCode">Unique key to Nominal record.</param>
        ''' <remarks></remarks>
        Public Overrides Sub Delete(nominalCode As String)
            Dim sql As String

            ' The master row is deleted first. The nlprxm delete is a separate statement, so if it
            ' fails the master row is already gone unless an enclosing transaction rolls it back.
            sql = "delete from " & MasterTableName & " where nominal_code = '" & nominalCode.TrimEnd().Replace("'", "''") & "'"

            AdoTemplate.ExecuteNonQuery(System.Data.CommandType.Text, sql)

            ' This delete is controlled by ProjectConfig.DA0567, not by the GetDa0567 property of
            ' this instance.
            If ProjectConfig.DA0567 Then
                Dim nlProductCheck = "delete from " & FullTableName("nlprxm") & " where nl_key = '" & nominalCode.TrimEnd().Replace("'", "''") & "'"

                AdoTemplate.ExecuteNonQuery(System.Data.CommandType.Text, nlProductCheck)
            End If
        End Sub

        ''' <summary>
        ''' Browse results are mapped to PostingCodeDownloadDTO rows, not to T.
        ''' </summary>
        Protected Overrides Function CreateBrowseMapper() As IRowMapper(Of PostingCodeDownloadDTO)
            Return New NominalCodeDownloadMapper()
        End Function

        ''' <summary>
        ''' Creates a new instance of BrowseQueryBuilder. The query is used to 
        ''' select nominal codes for Browse purposes.
        ''' </summary>
        ''' <returns>BrowseQueryBuilder implementar</returns>
        Protected Overrides Function CreateBrowseQueryBuilder() As MasterDataQueryBuilderBase
            Return CreateQueryBuilder(Of NominalCodeBrowseQueryBuilder)()
        End Function

        ''' <summary>
        ''' Creates a new instance of ExistsQueryBuilder. The query is used to 
        ''' check if a record exist with a given key.
        ''' </summary>
        ''' <returns>ExistsQueryBuilder implementar</returns>
        Protected Overrides Function CreateExistsQueryBuilder() As MasterDataExistsQueryBuilderBase
            Return CreateQueryBuilder(Of NominalCodeExistQueryBuilder)()
        End Function

        ''' <summary>
        ''' This method create a new instance of the NominalCodeDbHelper
        ''' </summary>
        ''' <returns>NominalCodeDBHelper</returns>
        Protected Overrides Function CreateDBHelper() As MasterDBHelper(Of T)
            Return New NominalCodeDBHelper(Of T)
        End Function

    End Class


    ''' <summary>
    ''' Behaves like NominalCodeDAO, but clears _detailOnly after the base constructor has run.
    ''' </summary>
    Public Class NominalCodeNotDetailOnlyDAO
        Inherits NominalCodeDAO
        Public Sub New()
            _detailOnly = False
        End Sub
    End Class


End Namespace
