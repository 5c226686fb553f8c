' Reads control-account rows from the cecontm table. ReadCECont fetches the single row that
' matches section, account type, transaction type and currency, and returns Nothing when none
' matches. AccountTypeExists reports whether any row has the given section and account type.
' Neither result is cached.
Imports Prilelia.IxleVo.Common.Data
Imports Prilelia.IxleVo.Common.Types
Imports Prilelia.IxleVo.Finance.Types.CE
Imports Spring.Data.Generic

Namespace Data
Public Class CEContDAO
    Inherits SageBaseDAO
    Implements ICEContDAO

#Region "Constructors"

    Protected Sub New()
        MyBase.New(SageModules.AP)
    End Sub
#End Region

    Public Function ReadCECont(ByVal sectn As String, ByVal accounttype As String, ByVal trasactiontype As String, ByVal curr As String) As ControlAccountDTO Implements ICEContDAO.ReadCECont

        ' Each key has its trailing spaces trimmed and its quotes doubled before it is written
        ' into the SQL.
        Dim sql = "select * from " & FullTableName("cecontm") _
        & " where sectn = '" & sectn.TrimEnd.Replace("'", "''") & "' and account_type = '" & accounttype.TrimEnd.Replace("'", "''") & _
        "' and transaction_type = '" & trasactiontype.TrimEnd.Replace("'", "''") & "' and currency = '" & curr.TrimEnd.Replace("'", "''") & "'"
        ' The four keys identify one row. When none matches, Nothing is returned, so the caller
        ' can try its fallback keys; several matches still throw.
        Try
            Return AdoTemplate.QueryForObject(Of ControlAccountDTO) _
            (CommandType.Text, sql, New CEContDToRowMapper(Of ControlAccountDTO)())
        Catch ex As Spring.Dao.EmptyResultDataAccessException
            Return Nothing
        End Try
    End Function

    Public Function AccountTypeExists(ByVal Section As String, _
                                  ByVal AccountType As String) As Boolean Implements ICEContDAO.AccountTypeExists

        ' String.Format receives finished text with no placeholders. Matches are counted across
        ' all transaction types and currencies.
        Dim SQL As String = String.Format _
            ("select count(*) from " & FullTableName("cecontm") & _
               " where sectn = '" & Section.TrimEnd.Replace("'", "''") & "' and account_type = '" & AccountType.TrimEnd.Replace("'", "''") & "'")

        ' The scalar count is converted with CInt, and any count above zero means the pair exists.
        Return CInt(AdoTemplate.ExecuteScalar(CommandType.Text, SQL)) > 0

    End Function

    ''' <summary>
    ''' Maps ten columns by position, so it depends on the column order that select * returns from
    ''' cecontm.
    ''' </summary>
    Private Class CEContDToRowMapper(Of T As ControlAccountDTO)

        Implements IRowMapper(Of ControlAccountDTO)

        Public Function MapRow(ByVal reader As System.Data.IDataReader, ByVal rowNum As Integer) As ControlAccountDTO Implements Spring.Data.Generic.IRowMapper(Of ControlAccountDTO).MapRow
            Return New ControlAccountDTO() With {
                .Sectn = reader.GetString(0),
                .AccountType = reader.GetString(1),
                .TransactionType = reader.GetString(2),
                .Currency = reader.GetString(3),
                .ControlAccount = reader.GetString(4),
                .AuthSettDisc = reader.GetString(5),
                .UnauthSettDisc = reader.GetString(6),
                .InterestCharge = reader.GetString(7),
                .ExchangeDiff = reader.GetString(8),
                .JournalAccount = reader.GetString(9)
            }
        End Function
    End Class


End Class
End Namespace
