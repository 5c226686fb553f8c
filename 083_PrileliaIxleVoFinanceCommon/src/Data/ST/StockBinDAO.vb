' Reads, checks, inserts and deletes stock bins in the stkbinm table, keyed by warehouse and bin
' code together. Lookups build SQL text with doubled quotes and map rows to StockBinBrowseDTO
' through the nested row mapper. Insert instead creates a parameter set, fills it from a
' StockBinDTO with SetParameter and runs InsertSQL with it.
Imports Spring.Data.Generic

Imports Prilelia.API.Framework
Imports Prilelia.IxleVo.Distribution.Types.DTO
Imports Prilelia.IxleVo.Finance.Types

Namespace Data.ST

#Region "StockBinDAO"

    Public Class StockBinDAO : Inherits Prilelia.IxleVo.Common.Data.SageBaseDAO : Implements IStockBinDAO

#Region "construction"
        ''' <summary>
        ''' Protected constructor; the DAO is created through a derived type or by reflection.
        ''' </summary>
        Protected Sub New()
            MyBase.New(Prilelia.IxleVo.Common.Types.SageModules.Stock)
        End Sub
#End Region

#Region "const"

#End Region

#Region "fields"
        ''' <summary>
        ''' Holds the parameter set for the current Insert; Insert recreates it on each call before
        ''' SetParameter writes into it.
        ''' </summary>
        Protected Property params() As Spring.Data.Common.DbParameters
#End Region

#Region "properties"

        Protected ReadOnly Property TableName() As String
            Get
                Return FullTableName(("stkbinm"))
            End Get
        End Property

#End Region


#Region "methods"

        Public Function Exist(warehouse As String, bin As String) As Boolean Implements IStockBinDAO.Exist
            Try
                ' Both parts of the key are required; a blank warehouse or bin returns False
                ' without a query.
                If String.IsNullOrWhiteSpace(warehouse) OrElse String.IsNullOrWhiteSpace(bin) Then Return False

                ' Only trailing spaces are trimmed, so leading spaces stay part of the match,
                ' unlike ReplenishCategoryDAO.Exist, which trims both ends.
                Dim existSQL As String = "select count(*) from " & FullTableName(("stkbinm")) & " where warehouse = '" & warehouse.TrimEnd().Replace("'", "''") & "' and bin_code = '" & bin.TrimEnd().Replace("'", "''") & "'"
                Return (CInt(MyBase.AdoTemplate.ExecuteScalar(CommandType.Text, existSQL)) > 0)
            Catch ex As Exception
                Throw
            End Try
        End Function


        Public Function GetData(warehouse As String) As List(Of StockBinBrowseDTO) Implements IStockBinDAO.GetData

            ' A blank warehouse returns Nothing rather than an empty list, so callers must test
            ' for Nothing.
            If String.IsNullOrWhiteSpace(warehouse) Then Return Nothing
            Dim sql As String
            sql = "select bin_code,alpha_code,bin_priority,bin_status,comments from " & FullTableName(("stkbinm")) & " where warehouse = '" & warehouse.TrimEnd().Replace("'", "''") & "'"
            ' A warehouse may hold any number of bins, so each row is one item of the list.
            Return MyBase.AdoTemplate.QueryWithRowMapper(Of StockBinBrowseDTO)(CommandType.Text, sql, New STKbinmDTORowMapper(Of StockBinBrowseDTO)())
        End Function

        ''' <summary>
        ''' Lists bins of every warehouse; warehouse is neither selected nor mapped, so equal bin
        ''' codes from different warehouses cannot be told apart in the result.
        ''' </summary>
        Public Function GetData() As List(Of StockBinBrowseDTO) Implements IStockBinDAO.GetData
            Dim sql As String
            sql = "select bin_code,alpha_code,bin_priority,bin_status,comments from " & FullTableName(("stkbinm"))
            Return MyBase.AdoTemplate.QueryWithRowMapper(Of StockBinBrowseDTO)(CommandType.Text, sql, New STKbinmDTORowMapper(Of StockBinBrowseDTO)())
        End Function


#Region "Create/Insert Data"

        ''' <summary>
        ''' Sizes cap each string column, e.g. two characters for warehouse and ten for bin_code;
        ''' vol is the one numeric parameter.
        ''' </summary>
        Protected Function CreateParameters() As Spring.Data.Common.IDbParameters
            Dim builder As Spring.Data.Common.IDbParametersBuilder = Me.CreateDbParametersBuilder()
            builder.Create().Name("warehouse").[Type](DbType.[String]).Size(2)
            builder.Create().Name("bin_code").[Type](DbType.[String]).Size(10)
            builder.Create().Name("bin_status").[Type](DbType.[String]).Size(1)
            builder.Create().Name("bin_priority").[Type](DbType.[String]).Size(4)
            builder.Create().Name("alpha_code").[Type](DbType.[String]).Size(10)
            builder.Create().Name("comments").[Type](DbType.[String]).Size(20)
            builder.Create().Name("analysis_code1").[Type](DbType.[String]).Size(10)
            builder.Create().Name("analysis_code2").[Type](DbType.[String]).Size(10)
            builder.Create().Name("analysis_code3").[Type](DbType.[String]).Size(10)
            builder.Create().Name("volume_unit").[Type](DbType.[String]).Size(4)
            builder.Create().Name("spare").[Type](DbType.[String]).Size(50)
            builder.Create().Name("vol").[Type](DbType.[Double])

            Return builder.GetParameters()
        End Function

        ''' <summary>
        ''' Fills the set built by CreateParameters, so params must be assigned first and every
        ''' entry named here must exist there.
        ''' </summary>
        Protected Sub SetParameter(stockBin As StockBinDTO)

            With stockBin
                Me.params("@warehouse").Value = .Warehouse.GetValueOrDefault()
                Me.params("@bin_code").Value = .BinNumber.GetValueOrDefault()
                Me.params("@bin_status").Value = .Status.GetValueOrDefault()
                Me.params("@bin_priority").Value = .Priority.GetValueOrDefault()
                Me.params("@alpha_code").Value = .AlphaCode.GetValueOrDefault()
                Me.params("@comments").Value = .Description.GetValueOrDefault()
                Me.params("@analysis_code1").Value = .BinAnalysisA.GetValueOrDefault()
                Me.params("@analysis_code2").Value = .BinAnalysisB.GetValueOrDefault()
                Me.params("@analysis_code3").Value = .BinAnalysisC.GetValueOrDefault()
                Me.params("@volume_unit").Value = .BinVolumeUnit.GetValueOrDefault()
                Me.params("@spare").Value = .Spare.GetValueOrDefault()
                Me.params("@vol").Value = .Volume.GetValueOrDefault()

            End With
        End Sub

        ''' <summary>
        ''' Each @ placeholder needs a parameter of the same name in CreateParameters and a value in
        ''' SetParameter, so all three change together when a column is added.
        ''' </summary>
        Protected Function InsertSQL() As String
            Return "INSERT INTO " & TableName & " ( warehouse,bin_code,bin_status,bin_priority,alpha_code,comments,analysis_code1,analysis_code2,analysis_code3,volume_unit,vol,spare) VALUES ( @warehouse,@bin_code,@bin_status,@bin_priority,@alpha_code,@comments,@analysis_code1,@analysis_code2,@analysis_code3,@volume_unit,@vol,@spare)"
        End Function

        ''' <summary>
        ''' No blank guard here: Nothing for either argument throws from TrimEnd, and blank values
        ''' delete only rows holding those blank values.
        ''' </summary>
        Public Sub Delete(warehouse As String, bin As String) Implements IStockBinDAO.Delete
            Dim deleteSQL As String = "delete from " & TableName & " where warehouse = '" & warehouse.TrimEnd().Replace("'", "''") & "' and bin_code = '" & bin.TrimEnd().Replace("'", "''") & "'"
            MyBase.AdoTemplate.ExecuteNonQuery(CommandType.Text, deleteSQL)
        End Sub

        Public Sub Insert(stkBin As StockBinDTO) Implements IStockBinDAO.Insert
            Try
                ' Order matters: the set is built, then filled, then passed to the insert; the
                ' catch only rethrows, so failures reach the caller unchanged.
                Me.params = CreateParameters()
                Dim insSql As String = InsertSQL()
                SetParameter(stkBin)
                MyBase.AdoTemplate.ExecuteScalar(CommandType.Text, insSql, Me.params)
            Catch ex As Exception
                Throw
            End Try
        End Sub
#End Region


#End Region


        Private Class STKbinmDTORowMapper(Of T As StockBinBrowseDTO)
            Implements IRowMapper(Of StockBinBrowseDTO)

            Public Function MapRow(ByVal reader As System.Data.IDataReader, ByVal rowNum As Integer) As StockBinBrowseDTO Implements IRowMapper(Of StockBinBrowseDTO).MapRow
                ' Ordinals 0 to 4 follow the select lists in both GetData overloads: bin_code,
                ' alpha_code, bin_priority, bin_status, comments; reordering either list breaks
                ' the mapping.
                Return New StockBinBrowseDTO With {.BinNumber = reader.GetString(0), .AlphaCode = reader.GetString(1), .Priority = reader.GetString(2), .Status = reader.GetString(3), .Description = reader.GetString(4)}

            End Function

        End Class


    End Class

#End Region

End Namespace
