Imports Prilelia.IxleVo.Common.Data
Imports Prilelia.IxleVo.Common.Types
Imports Prilelia.IxleVo.Finance.Types

Namespace DAO
    ''' <summary>
    ''' The journal register (nljregm): one row per journal number with its status, U while the
    ''' journal is unposted.
    ''' </summary>
    Public Class NLJRegDAO
        Inherits SageBaseDAO
        Implements INLJRegDAO

        Public Sub New()
            MyBase.New(SageModules.GL)
        End Sub

        ''' <summary>
        ''' Builds the one journal_no parameter, sized 10 like the insert's, that DeleteForJournal
        ''' and GetData both use, so each matches the register key the same way InsertRow writes it.
        ''' </summary>
        Private Function JournalParameter(journalNumber As String) As Spring.Data.Common.IDbParameters
            Dim builder = CreateDbParametersBuilder()
            builder.Create().Name("journal_no").Type(DbType.String).Size(10).Value(journalNumber)
            Return builder.GetParameters()
        End Function

        ''' <summary>The status of the journal on the register, or Nothing when it is not there.</summary>
        Public Function Exist(journalNumber As String) As String Implements INLJRegDAO.Exist
            ' GetData already turns a missing row into Nothing, and the null-conditional carries
            ' that through instead of throwing; a found row gives its status with trailing spaces
            ' trimmed.
            Return GetData(journalNumber)?.Status
        End Function

        Public Sub InsertRow(journalNumber As String, status As String, description As String) Implements INLJRegDAO.InsertRow
            ' Each parameter is sized to its column (journal number 10, status 1, description 30);
            ' no existing row is looked for first.
            Dim builder = CreateDbParametersBuilder()
            builder.Create().Name("journal_no").Type(DbType.String).Size(10).Value(journalNumber)
            builder.Create().Name("status").Type(DbType.String).Size(1).Value(status)
            builder.Create().Name("description").Type(DbType.String).Size(30).Value(description)
            AdoTemplate.ExecuteNonQuery(CommandType.Text, "insert into " & FullTableName("nljregm") & " (journal_no, status, description) values (@journal_no, @status, @description)", builder.GetParameters())
        End Sub

        Public Sub DeleteForJournal(journalNumber As String) Implements INLJRegDAO.DeleteForJournal
            ' Removes every register row with this journal number; when there is none, the
            ' statement simply affects no rows.
            AdoTemplate.ExecuteNonQuery(CommandType.Text, "delete from " & FullTableName("nljregm") & " where journal_no = @journal_no", JournalParameter(journalNumber))
        End Sub

        Public Function GetData(journalNumber As String) As NLJRegDTO Implements INLJRegDAO.GetData
            ' Each column is trimmed of trailing spaces so padding never reaches callers, and
            ' FirstOrDefault keeps only the first row, or gives Nothing when none matches.
            Return AdoTemplate.QueryWithRowMapperDelegate(Of NLJRegDTO)(CommandType.Text, "select journal_no, status, description from " & FullTableName("nljregm") & " where journal_no = @journal_no",
                Function(reader, rowNum) New NLJRegDTO With {.JournalNo = reader.GetString(0).TrimEnd(), .Status = reader.GetString(1).TrimEnd(), .Description = reader.GetString(2).TrimEnd()},
                JournalParameter(journalNumber)).FirstOrDefault()
        End Function
    End Class
End Namespace
