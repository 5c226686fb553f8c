' Reads the bin master rows for one warehouse from the stock module's stkbinm table and turns each
' row into an STBinDTO. GetDataForWarehouse runs a parameterised query and passes every returned
' row through BuildDto. BuildDto copies the columns across and translates the one-letter status
' code into a BinStatus value.
Option Explicit On
Option Strict On

Imports Prilelia.IxleVo.Common.Types
Imports Prilelia.IxleVo.Common.Data
Imports Prilelia.IxleVo.Distribution.Types
Imports Spring.Data.Core
Imports Prilelia.IxleVo.Distribution.Types.Stock
Imports Prilelia.IxleVo.POReceipts.Stock

Namespace Stock

    Public Class STBinDAO
        Inherits SageBaseDAO
            Implements ISTBinDAO

        Public Sub New()
            MyBase.New(SageModules.Stock)
        End Sub

        Public Function GetDataForWarehouse(warehouse As String) As System.Collections.Generic.List(Of STBinDTO) Implements ISTBinDAO.GetDataForWarehouse
            ' The warehouse is passed as a parameter rather than joined into the SQL text.
            Dim selectSql As String = "select * from " & FullTableName("stkbinm") &
                " where warehouse=@warehouse"
            Dim p(0) As IDataParameter
            p(0) = CreateStringParameter("warehouse", warehouse)
            Dim ds As DataSet = GetData(selectSql, p)

            ' When there are no rows the method returns Nothing, not an empty list, so callers
            ' must test for Nothing before iterating.
            If ds.Tables(0).Rows.Count = 0 Then
                Return Nothing ' no bins
            Else
                ' DataTable.Rows is non-generic, so each item is cast to DataRow before it is
                ' mapped.
                Return (From dr In ds.Tables(0).Rows Select row = CType(dr, DataRow) Select BuildDto(row)).ToList()
            End If
        End Function
        Private Function BuildDto(row As DataRow) As STBinDTO
            Dim stBin As STBinDTO = New STBinDTO()
            With stBin
                .Code = row.Field(Of String)("bin_code")
                ' Any status other than A, F or E, including a null column, leaves Status at its
                ' default value.
                Select Case row.Field(Of String)("bin_status")
                    Case "A"
                        .Status = BinStatus.Active
                    Case "F"
                        .Status = BinStatus.Frozen
                    Case "E"
                        .Status = BinStatus.Expired
                End Select
                .Comments = row.Field(Of String)("comments")
                .AlphaCode = row.Field(Of String)("alpha_code")
                .AnalysisCode1 = row.Field(Of String)("analysis_code1")
                .AnalysisCode2 = row.Field(Of String)("analysis_code2")
                .AnalysisCode3 = row.Field(Of String)("analysis_code3")
                .Warehouse = row.Field(Of String)("warehouse")
                .VolumeUnit = row.Field(Of String)("volume_unit")
                ' Field(Of Double) throws if vol is DBNull, because Double cannot hold null. The
                ' string fields, by contrast, come back as Nothing.
                .Volume = row.Field(Of Double)("vol")
                .Priority = row.Field(Of String)("bin_priority")

            End With
            Return stBin
        End Function

    End Class

End Namespace
