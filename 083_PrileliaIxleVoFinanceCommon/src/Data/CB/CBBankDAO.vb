Imports Prilelia.API.Framework.Data
Imports Prilelia.IxleVo.Common.Data
Imports Prilelia.IxleVo.Common.Types
Imports Prilelia.IxleVo.Finance.Types.Data
Imports Spring.Data.Generic

Namespace Data.CB
    ''' <summary>
    ''' The cash book's bank accounts (cbbankm): the bank a batch is posted to, its currency,
    ''' nominal and suspense codes and analysis codes.
    ''' </summary>
    Public Class CBBankDAO
        Inherits SageBaseDAO
        Implements ICBBankDAO

        Public Sub New()
            MyBase.New(SageModules.Cash)
        End Sub

        ''' <summary>
        ''' Exists runs the whole GetData query and only checks whether a bank came back, so it
        ''' applies the same trimming and matching rules as GetData.
        ''' </summary>
        Public Function Exists(bankAccountNo As String) As Boolean Implements ICBBankDAO.Exists
            Return GetData(bankAccountNo) IsNot Nothing
        End Function

        ''' <summary>
        ''' Nothing when no bank has the account number.
        ''' </summary>
        Public Function GetData(bankAccountNo As String) As CBBankDTO Implements ICBBankDAO.GetData
            Dim parameters = CreateDbParametersBuilder()
            ' A Nothing account number becomes "", and trailing spaces are trimmed before the
            ' lookup, so "ABC  " is searched as "ABC". Leading spaces are kept.
            parameters.Create().Name("account").Type(DbType.String).Value(If(bankAccountNo, "").TrimEnd())
            ' FirstOrDefault returns the first mapped row, or Nothing when no bank has that
            ' account. The query uses select *, so the mapper reads each column by name rather
            ' than by position.
            Return AdoTemplate.QueryWithRowMapper(CommandType.Text, "select * from " & FullTableName("cbbankm") & " where account = @account",
                                                  New CBBankRowMapper(), parameters.GetParameters()).FirstOrDefault()
        End Function

        Public Function GetBanks() As IList(Of CBBankDTO) Implements ICBBankDAO.GetBanks
            ' Banks come back ordered by account number. An empty table gives an empty list, not
            ' Nothing.
            Return AdoTemplate.QueryWithRowMapper(CommandType.Text, "select * from " & FullTableName("cbbankm") & " order by account", New CBBankRowMapper()).ToList()
        End Function

        Private Class CBBankRowMapper
            Implements IRowMapper(Of CBBankDTO)

            Public Function MapRow(reader As IDataReader, rowNum As Integer) As CBBankDTO Implements IRowMapper(Of CBBankDTO).MapRow
                ' The assignment narrows the reader to NullMappingDataReader, so the mapper
                ' depends on being handed a reader of that type. Any other reader throws
                ' InvalidCastException here.
                Dim row As NullMappingDataReader = reader
                ' Every text column is trimmed only at the end, matching the end-trimmed account
                ' number GetData searches with.
                Return New CBBankDTO With {
                    .Account = row.GetString("account").TrimEnd(), .Name = row.GetString("name").TrimEnd(),
                    .Currency = row.GetString("currency").TrimEnd(), .NlCode = row.GetString("nl_code").TrimEnd(),
                    .RecSuspense = row.GetString("rec_suspense").TrimEnd(), .PaySuspense = row.GetString("pay_suspense").TrimEnd(),
                    .Analysis1 = row.GetString("analysis1").TrimEnd(), .Analysis2 = row.GetString("analysis2").TrimEnd(),
                    .Analysis3 = row.GetString("analysis3").TrimEnd(), .SortCode = row.GetString("sort_code").TrimEnd()}
            End Function
        End Class
    End Class
End Namespace
