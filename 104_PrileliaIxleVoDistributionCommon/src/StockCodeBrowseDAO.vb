' Loads every stockm row as a StockCodeBrowseDTO for a stock code browse list. GetData runs one
' unfiltered query through the base class's DataSet helper and passes each row to BuildDTO.
' BuildDTO copies the columns across with trailing spaces removed.
Imports Prilelia.IxleVo.Common.Data
Imports Prilelia.IxleVo.Common.Types
Imports Prilelia.IxleVo.Distribution.Types.ST
Imports Prilelia.IxleVo.Finance.Types

Public Class StockCodeBrowseDAO
    Inherits SageBaseDAO
    Implements IStockCodeBrowseDAO

    Protected Sub New()
        MyBase.New(SageModules.Distribution)
    End Sub

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Get the codes from stockm
    ''' </summary>
    ''' -----------------------------------------------------------------------------

    Public Function GetData() As IList(Of StockCodeBrowseDTO) Implements IStockCodeBrowseDAO.GetData
        Try
            Dim stockCodes As New List(Of StockCodeBrowseDTO)
            ' The query builds stockcode by joining warehouse and product, so warehouse "01" with
            ' product "ABC" gives "01ABC". BuildDTO reads that alias.
            Dim sql As String = "select stockcode=warehouse+product,alpha,description,bin_number,analysis_a,analysis_b,analysis_c,unit_code from " & Me.FullTableName("stockm")

            Dim ds As DataSet = MyBase.GetData(sql)
            ' An empty table yields an empty list, never Nothing.
            If (ds.Tables(0).Rows.Count > 0) Then
                For Each dr As DataRow In ds.Tables(0).Rows
                    stockCodes.Add(Me.BuildDTO(dr, 2))
                Next
            End If
            Return stockCodes
        Catch ex As Exception
            Throw
        End Try

    End Function

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Build a Browse DTO from a dataset row
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Private Function BuildDTO(ByVal row As DataRow, ByVal type As Integer) As StockCodeBrowseDTO
        Dim dto As StockCodeBrowseDTO = New StockCodeBrowseDTO
        With dto
            ' ToString turns a DBNull column into an empty string, so null columns arrive as empty
            ' text instead of throwing.
            .StockCode = row.Item("stockcode").ToString.TrimEnd
            .Description = row.Item("description").ToString.TrimEnd
            .AlphaCode = row.Item("alpha").ToString.TrimEnd
            .BinNumber = row.Item("bin_number").ToString.TrimEnd
            .GroupA = row.Item("analysis_a").ToString.TrimEnd
            .GroupB = row.Item("analysis_b").ToString.TrimEnd
            .GroupC = row.Item("analysis_c").ToString.TrimEnd
            .Unit = row.Item("unit_code").ToString.TrimEnd
        End With
        Return dto
    End Function

End Class
