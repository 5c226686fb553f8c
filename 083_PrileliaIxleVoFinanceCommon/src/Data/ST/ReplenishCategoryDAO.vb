' Reads replenish categories from the strpctm table: a count query tests whether one exists, and a
' full select maps every row to a ReplenishCategoryDTO through the nested row mapper.
Imports Spring.Data.Generic

Imports Prilelia.API.Common.Extensions


Namespace Data.ST

#Region "ReplenishCategoryDAO"

    Public Class ReplenishCategoryDAO : Inherits Prilelia.IxleVo.Common.Data.SageBaseDAO : Implements IReplenishCategoryDAO

#Region "construction"
        ''' <summary>
        ''' Protected, so instances come only from a derived class or reflection-based creation.
        ''' </summary>
        Protected Sub New()
            MyBase.New(Prilelia.IxleVo.Common.Types.SageModules.Stock)
        End Sub
#End Region

#Region "methods"
        Public Function Exist(repCategory As String) As Boolean Implements IReplenishCategoryDAO.Exist
            Try
                ' Blank or Nothing categories return False without a query; others are trimmed on
                ' both ends and have quotes doubled.
                If String.IsNullOrWhiteSpace(repCategory) Then Return False

                Dim existSQL As String = "select count(*) from " & FullTableName(("strpctm")) & " where replenish_category = '" & repCategory.Trim().Replace("'", "''") & "'"
                Return (CInt(MyBase.AdoTemplate.ExecuteScalar(CommandType.Text, existSQL)) > 0)
            Catch ex As Exception
                Throw
            End Try
        End Function

        ''' <summary>
        ''' Returns every category unfiltered, in whatever order the database yields.
        ''' </summary>
        Public Function GetData() As List(Of Types.ReplenishCategoryDTO) Implements IReplenishCategoryDAO.GetData
            Dim sql As String
            sql = "select replenish_category, description from " & FullTableName(("strpctm"))
            Return MyBase.AdoTemplate.QueryWithRowMapper(Of Types.ReplenishCategoryDTO)(CommandType.Text, sql, New ReplenishCategoryDTORowMapper(Of Types.ReplenishCategoryDTO)())
        End Function

        Private Class ReplenishCategoryDTORowMapper(Of T As Types.ReplenishCategoryDTO)
            Implements IRowMapper(Of Types.ReplenishCategoryDTO)

            Public Function MapRow(ByVal reader As System.Data.IDataReader, ByVal rowNum As Integer) As Types.ReplenishCategoryDTO Implements IRowMapper(Of Types.ReplenishCategoryDTO).MapRow
                ' Ordinals 0 and 1 must match the select list in GetData: category, then
                ' description.
                Return New Types.ReplenishCategoryDTO With {.Category = reader.GetString(0), .Descriptiom = reader.GetString(1)}
            End Function

        End Class

#End Region


    End Class

#End Region

End Namespace
