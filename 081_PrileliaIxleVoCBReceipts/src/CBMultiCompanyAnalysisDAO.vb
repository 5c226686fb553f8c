Imports Prilelia.IxleVo.Common.Data
Imports Prilelia.IxleVo.Common.Types
Imports Prilelia.IxleVo.Finance.Types

''' <summary>
''' Marks a saved cash book batch (cbbatchm) with the multi-company reference it was saved under,
''' in its third analysis code, where CBMultiCompanyAuditDAO finds the reference's batches again.
''' </summary>
Public Class CBMultiCompanyAnalysisDAO
    Inherits SageBaseDAO
    Implements IMultiCompanyAnalysisDAO

    Public Sub New()
        MyBase.New(SageModules.Cash)
    End Sub

    Public Function UpdateAnalysisCode(analysisCodeValue As String, batchNo As String) As Boolean Implements IMultiCompanyAnalysisDAO.UpdateAnalysisCode
        Return UpdateAnalysisCode(analysisCodeValue, batchNo, Nothing)
    End Function

    ''' <summary>With an item number only that receipt or payment (its cheque number) is marked.</summary>
    Public Function UpdateAnalysisCode(analysisCodeValue As String, batchNo As String, itemNo As String) As Boolean Implements IMultiCompanyAnalysisDAO.UpdateAnalysisCode
        Dim parameters = CreateDbParametersBuilder()
        parameters.Create().Name("analysis").Type(DbType.String).Value(analysisCodeValue)
        parameters.Create().Name("batchNo").Type(DbType.String).Value(batchNo)
        parameters.Create().Name("itemNo").Type(DbType.String).Value(If(itemNo, ""))
        Return AdoTemplate.ExecuteNonQuery(CommandType.Text, "update " & FullTableName("cbbatchm") & " set analysis3 = @analysis where batch_no = @batchNo" &
                                           If(itemNo Is Nothing, "", " and cheque_no = @itemNo"), parameters.GetParameters()) > 0
    End Function
End Class
