' Maps nominal codes between PostingCodeDTO objects and the nlmastm master table, with an optional
' left-joined nlprxm table that supplies post_type. The DB helper supplies column bindings for
' generic reads and writes. NominalCodeMapper and NominalCodeDownloadMapper turn reader rows into
' DTOs. Three query builders produce the full, existence and browse queries keyed on nominal_code.
' The nlprxm switch is held separately on each piece (ProjectConfig.DA0567, MapDa567Columns,
' GetDa0567), so a mapper set to read post_type needs a query built with the nlprxm join.
Imports Prilelia.API.Framework.Data
Imports Prilelia.API.Framework.QueryBuilder
Imports Prilelia.API.Types
Imports Prilelia.DTO.Base
Imports Prilelia.IxleVo.Common
Imports Prilelia.IxleVo.Common.Data
Imports Prilelia.IxleVo.Common.Types
Imports Prilelia.IxleVo.Common.Types.Interfaces
Imports Prilelia.IxleVo.Finance.Common.Data.Framework
Imports Prilelia.IxleVo.Finance.Types.GL
Imports Prilelia.Logging

Namespace Data.GL
''' <summary>
''' Closes the generic helper over PostingCodeDTO for callers that need no derived DTO type.
''' </summary>
Public Class NominalCodeDBHelper
    Inherits NominalCodeDBHelper(Of PostingCodeDTO)
End Class

''' <summary>
''' T must be a PostingCodeDTO with a parameterless constructor, since CopyFieldToDTO casts each DTO
''' to PostingCodeDTO.
''' </summary>
Public Class NominalCodeDBHelper(Of T As {PostingCodeDTO, New})
    Inherits AccountCodeCommonDBHelper(Of T)

#Region "Properties"

    ''' <summary>
    ''' Key column of nlmastm, returned through CodeColumnName to the base helper.
    ''' </summary>
    Private _CodeColumnName As String = "nominal_code"
    Protected Overrides ReadOnly Property CodeColumnName As String
        Get
            Return _CodeColumnName
        End Get
    End Property

#End Region

#Region "Data bindings"

    ''' <summary>
    ''' Keeps all base bindings and adds post_type from the nlprxm table; with ProjectConfig.DA0567
    ''' on, this binding's mode is None, otherwise DBToDTO.
    ''' </summary>
    Protected Overrides Function CreateDTOToDBBindings() As DTOToDBBindings
        Dim bindings As DTOToDBBindings = MyBase.CreateDTOToDBBindings()
        bindings.Add(New DTOBinding("PRPostType", "post_type", NLPRTableName, If(ProjectConfig.DA0567, DTOBindingMode.None, DTOBindingMode.DBToDTO)))

        Return bindings
    End Function

    ''' <summary>
    ''' Spare uses the plain Add, while the other five columns are bound with DTOToOptionalDB mode.
    ''' </summary>
    Protected Overrides Function CreateBaseTableMappings() As DTOToDBBindings
        Dim bindings As DTOToDBBindings = MyBase.CreateBaseTableMappings()

        bindings.Add("Spare", "spare")
        bindings.Add(New DTOBinding("AccountCode", "account_code", DTOBindingMode.DTOToOptionalDB))
        bindings.Add(New DTOBinding("CostCentre", "cost_code", DTOBindingMode.DTOToOptionalDB))
        bindings.Add(New DTOBinding("DescriptionFormula", "description_formula", DTOBindingMode.DTOToOptionalDB))
        bindings.Add(New DTOBinding("ProjectFlag", "project_flag", DTOBindingMode.DTOToOptionalDB))
        bindings.Add(New DTOBinding("ShortDescription", "short_description", DTOBindingMode.DTOToOptionalDB))

        Return bindings
    End Function

#End Region

    Protected Overrides ReadOnly Property MasterTableName As String
        Get
            Return Me.FullTableName("nlmastm")
        End Get
    End Property

#Region "Data access"

    Protected ReadOnly Property NLPRTableName As String
        Get
            Return Me.FullTableName("nlprxm")
        End Get
    End Property

    ''' <summary>
    ''' Runs once per copied property after the base copy; only for the Code property does it also
    ''' fill TrailingElements index 3 from element5, so the row being read is expected to carry an
    ''' element5 column.
    ''' </summary>
    Protected Overrides Sub CopyFieldToDTO(ByVal propAttrInf As PropsAndAttributesDTO,
                                           ByVal dto As Object,
                                           ByVal nullreader As NullMappingDataReader,
                                           ByVal tempObjectStack As List(Of String))
        MyBase.CopyFieldToDTO(propAttrInf, dto, nullreader, tempObjectStack)
        If propAttrInf.PropInfo.Name = "Code" Then
            CType(dto, PostingCodeDTO).TrailingElements(3) = nullreader.GetString("element5")
        End If
    End Sub

#End Region

End Class

''' <summary>
''' Conversion binder whose ConvertTo hands back the incoming value unchanged.
''' </summary>
Public Class ConvertPostingCodeToAccountCode
    Inherits ConversionBinder

    Public Property SageConfig As ISageConfiguration

    Public Overrides Function ConvertTo(value As Object) As Object
        Return value
    End Function

End Class


Public Class NominalCodeMapper
    Inherits AccountCodeCommonMapper(Of PostingCodeDTO)
    Implements Spring.Data.Generic.IRowMapper(Of PostingCodeDTO)

    ''' <summary>
    ''' When true, mapping also reads element5 into TrailingElements index 3 and post_type into
    ''' PRPostType; post_type is bound to nlprxm, so the query must have joined it.
    ''' </summary>
    Public Property MapDa567Columns As Boolean

    ''' <summary>
    ''' MapData fills the base fields, archive period and flagged columns; the steps after it set
    ''' the same properties again from the same row.
    ''' </summary>
    Public Overridable Function MapRow(reader As System.Data.IDataReader, ByVal rowNum As Integer) As PostingCodeDTO Implements Spring.Data.Generic.IRowMapper(Of PostingCodeDTO).MapRow
        Dim dbReader As NullMappingDataReader = reader

        Dim codeDTO = New PostingCodeDTO()

        Me.MapData(codeDTO, dbReader)

        codeDTO.ArchivePeriod = dbReader.GetDouble("archive_period")
        If (codeDTO.ArchivePeriod = 0) Then
            codeDTO.ArchivePeriod = Nothing
        End If

        If Me.MapDa567Columns Then
            codeDTO.TrailingElements(3) = dbReader.GetString("element5")
            codeDTO.PRPostType = dbReader.GetString("post_type")
        End If

        Return codeDTO
    End Function

    ''' <summary>
    ''' Overloads the base MapData so every base field is mapped first, then the nominal-specific
    ''' fields are layered on.
    ''' </summary>
    Protected Overridable Overloads Sub MapData(ByVal financialCodeDTO As PostingCodeDTO, nullReader As NullMappingDataReader)

        MyBase.MapData(financialCodeDTO, nullReader)

        With financialCodeDTO

            .ArchivePeriod = nullReader.GetDouble("archive_period")
            ' A stored archive period of 0 is replaced with Nothing; any other value, such as 3,
            ' is kept as read.
            If (.ArchivePeriod = 0) Then
                .ArchivePeriod = Nothing
            End If

            If Me.MapDa567Columns Then
                .TrailingElements(3) = nullReader.GetString("element5")
                .PRPostType = nullReader.GetString("post_type")
            End If

        End With

    End Sub

    Protected Overrides ReadOnly Property CodeColumnName As String
        Get
            Return "nominal_code"
        End Get
    End Property

End Class

''' <summary>
''' Reads exactly the four columns that NominalCodeBrowseQueryBuilder selects, so the two must
''' change together.
''' </summary>
Public Class NominalCodeDownloadMapper
    Implements Spring.Data.Generic.IRowMapper(Of PostingCodeDownloadDTO)

    Public Function MapRow(reader As System.Data.IDataReader, ByVal rowNum As Integer) As PostingCodeDownloadDTO Implements Spring.Data.Generic.IRowMapper(Of PostingCodeDownloadDTO).MapRow
        Dim nullReader As NullMappingDataReader = reader

        Dim codeDTO = New PostingCodeDownloadDTO()

        With codeDTO
            .Code = nullReader.GetString("nominal_code")
            .Description = nullReader.GetString("description")
            .Direct = nullReader.GetString("direct_posting")
            .Type = nullReader.GetString("kind")
        End With

        Return codeDTO


    End Function
End Class

''' <summary>
''' Builds the full nominal-code query over nlmastm, optionally widened with every nlprxm column.
''' </summary>
Public Class NominalCodeQueryBuilder
    Inherits GLCodeQueryBuilder

    Public Property GetDa0567 As Boolean

    Public Overrides ReadOnly Property KeyColumn As String = "nominal_code"

    Protected Overrides Sub AddColumns()
        Dim columnsArray As New List(Of String)
        columnsArray.Add(MainTableFullName() & ".*")

        ' Adding nlprxm.* must stay gated by the same flag as the join in JoinMasterTables, or the
        ' column list would name a table that is not in the query.
        If Me.GetDa0567 Then
            columnsArray.Add(FullTableNameFunc("nlprxm") & ".*")
        End If

        MyBase.SelectColumns(columnsArray.ToArray())
    End Sub

    Protected Overrides Sub AddWhereConditions()
        MyBase.AddWhereConditions()

        ' With DetailOnly, codes are kept only when their length equals the posting-code
        ' structure's CodeLength; for a CodeLength of 8, a code "4000" is excluded and "40001000"
        ' passes.
        If Me.DetailOnly Then
            Dim accountCode = CodeStructureProvider.GetPostingCode()
            Dim whereCondition As New WhereClause("{fn length(nominal_code)}", Enums.Comparison.Equals, accountCode.CodeLength)

            _whereStatement.Add(whereCondition)
        End If
    End Sub

    Protected Overrides ReadOnly Property MainTableName As String = "nlmastm"

    Protected ReadOnly Property NLPrxFullName As String
        Get
            Return FullTableNameFunc("nlprxm")
        End Get
    End Property

    Protected Overrides Sub JoinMasterTables()
        If Me.GetDa0567 Then
            ' A left join on nl_key = nominal_code keeps nominal codes that have no nlprxm row,
            ' leaving their nlprxm columns null.
            AddJoin(Enums.JoinType.LeftJoin, NLPrxFullName, "nl_key", Enums.Comparison.Equals, Me.MainTableFullName(), "nominal_code")
        End If
    End Sub
End Class

Public Class NominalCodeExistQueryBuilder
    Inherits GLCodeExistsQueryBuilder

    Protected Overrides ReadOnly Property MainTableName As String = "nlmastm"
    Public Overrides ReadOnly Property KeyColumn As String = "nominal_code"

End Class

''' <summary>
''' Browse query returning only the columns needed for a code picker list.
''' </summary>
Public Class NominalCodeBrowseQueryBuilder
    Inherits GLCodeBrowseQueryBuilder

    Protected Overrides ReadOnly Property MainTableName As String = "nlmastm"
    Public Overrides ReadOnly Property KeyColumn As String = "nominal_code"

    Protected Overrides Sub AddColumns()
        ' One array element holds the whole comma-separated list of four columns.
        MyBase.SelectColumns({"nominal_code,description,direct_posting,kind"})
    End Sub

    ''' <summary>
    ''' Does not call MyBase.AddWhereConditions, so the DetailOnly length filter is the only
    ''' condition this builder adds.
    ''' </summary>
    Protected Overrides Sub AddWhereConditions()
        If Me.DetailOnly Then
            Dim accountCode = Me.CodeStructureProvider.GetPostingCode
            Dim whereCondition As New WhereClause("{fn length(nominal_code)}", Enums.Comparison.Equals, accountCode.CodeLength)

            _whereStatement.Add(whereCondition)
        End If
    End Sub
End Class
End Namespace
