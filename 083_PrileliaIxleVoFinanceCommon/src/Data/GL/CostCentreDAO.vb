' Provides cost-centre data access on top of the generic GL-code DAO. It names nlcostm as the
' master table and deletes rows by cost code. Through its Create overrides it gives the base class
' the cost-centre detail, browse and exists query builders, the download mapper and the DB helper.
' CostCentreDTO is the full record type and CostCentreDownloadDTO is the browse and download row
' type.
Imports Prilelia.IxleVo.Common.Data
Imports Prilelia.IxleVo.Finance.Types.GL
Imports Prilelia.IxleVo.Finance.Common.Data.GL


Namespace Data.GL

''' <summary>
''' Respnsible for DB Transactions of the CostCentre
''' </summary>
''' <remarks></remarks>
Public Class CostCentreDAO : Inherits GLCodeDAO(Of CostCentreDTO, CostCentreDownloadDTO) : Implements ICostCentreDAO

    Private _params As Spring.Data.Common.DbParameters

    Protected Property params() As Spring.Data.Common.DbParameters
        Get
            Return _params
        End Get
        Set(ByVal value As Spring.Data.Common.DbParameters)
            _params = value
        End Set
    End Property

    Protected Overrides ReadOnly Property MasterTableName() As String
        Get
            ' The bare table name is passed through the base FullTableName to get the qualified
            ' name used in SQL.
            Return MyBase.FullTableName("nlcostm")
        End Get
    End Property

    Public Overrides Sub Delete(ByVal costCentreCode As String)

        ' The code is embedded as a literal. Nothing becomes an empty string and each single quote
        ' is doubled, so AB'1 is sent as 'AB''1'. Every row matching that cost_code is deleted.
        Dim deleteSQL As String = "delete from " _
                                  & Me.MasterTableName _
                                  & " where cost_code = '" _
                                  & If(costCentreCode, String.Empty).Replace("'", "''") & "'"

        MyBase.AdoTemplate.ExecuteNonQuery(CommandType.Text, deleteSQL)
    End Sub

    Protected Overrides Function CreateBrowseMapper() As Spring.Data.Generic.IRowMapper(Of CostCentreDownloadDTO)
        ' The browse mapper must match the columns CostCentreBrowseQueryBuilder selects.
        Return New CostCentreDownloadMapper
    End Function

    Protected Overrides Function CreateQueryBuilder() As MasterDataExtQueryBuilderBase
        ' The detail, browse and exists builders are separate types, but all three fix the table
        ' and key to nlcostm.cost_code, so change them together.
        Return Me.CreateQueryBuilder(Of CostCentreQueryBuilder)
    End Function

    Protected Overrides Function CreateBrowseQueryBuilder() As MasterDataQueryBuilderBase
        Return Me.CreateQueryBuilder(Of CostCentreBrowseQueryBuilder)
    End Function

    Protected Overrides Function CreateExistsQueryBuilder() As MasterDataExistsQueryBuilderBase
        Return Me.CreateQueryBuilder(Of CostCentreExistQueryBuilder)
    End Function

    Protected Overrides Function CreateDBHelper() As MasterDBHelper(Of CostCentreDTO)
        Return New CostCentreDBHelper
    End Function

End Class
End Namespace
