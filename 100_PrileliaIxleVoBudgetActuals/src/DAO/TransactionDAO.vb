' Runs one transaction query per TransactionRange and concatenates the rows. A single
' TransactionWhereBuilder is reused, with its Param replaced before each build.
Imports Prilelia.API.Types
Imports Prilelia.IxleVo.Common.Data
Imports Prilelia.IxleVo.Common.Types
Imports Prilelia.IxleVo.Finance.Types.BudgetActuals
Imports Spring.Data

Namespace DAO
Public Class TransactionDAO
    Inherits SageBaseDAO
    Implements ITransactionDAO

    Public Sub New()
        MyBase.New(SageModules.NominalLedger)
    End Sub

    Public Function GetTransactions(transactionRanges As List(Of TransactionRange)) As List(Of TransactionDTO) Implements ITransactionDAO.GetTransactions
        Dim result = New List(Of TransactionDTO)
        Dim where = CreateQueryBuilder(Of TransactionWhereBuilder)()
        where.FullTableNameFunc = AddressOf FullTableName
        where.SageConfig = SageConfig

        ' Results keep the order of the ranges, and rows matched by overlapping ranges appear once
        ' per range. An empty list returns an empty result.
        For Each transRange In transactionRanges
            where.Param = transRange
            Dim whereStatement = where.BuildQuery()
            result.AddRange(AdoTemplate.QueryWithRowMapper(Of TransactionDTO)(CommandType.Text, whereStatement, New TransactionMapper()))
        Next

        Return result
    End Function
End Class
End Namespace
