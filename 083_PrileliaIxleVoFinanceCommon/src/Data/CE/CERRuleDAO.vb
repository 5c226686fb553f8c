' Looks up one row of the cerrulem table by its round_rule key and maps it into a CERRuleDTO.
' Results are cached per key value in the company cache, so repeated lookups of the same rule do
' not go back to the database.
Imports Prilelia.IxleVo.Common.Data
Imports Prilelia.IxleVo.Common.Types
Imports Prilelia.IxleVo.Finance.Types.CE
Imports Spring.Data.Generic
Imports Prilelia.API.Framework
Imports Prilelia.API.Framework.Data
Imports Prilelia.API.Framework.Cache

Namespace Data.CE
Public Class CERRuleDAO
    Inherits SageBaseDAO
    Implements ICERRuleDAO
    Const _cacheName As String = "SageCompanyCache"
    Const _useTypeNameInCacheKey As Boolean = True

#Region "Constructors"
    Protected Sub New()
        MyBase.New(SageModules.AP)
    End Sub
#End Region

    <CacheResultsByParameter(_cacheName, _useTypeNameInCacheKey)> _
    Public Function GetData(ByVal roundrule As String) As CERRuleDTO Implements ICERRuleDAO.GetData

        'No need Sage cleared...this is a look-up table...

        Dim Sql = "select * from " & FullTableName("cerrulem") & " where round_rule = '" & roundrule.TrimEnd.Replace("'", "''") & "'"

        DataAccessed += 1
        ' The key has its trailing spaces trimmed and its quotes doubled before it is written into
        ' the SQL. QueryForObject expects exactly one row, and nothing here catches its exception,
        ' so an unknown rule ends in an exception rather than Nothing.
        Return AdoTemplate.QueryForObject(Of CERRuleDTO) _
            (CommandType.Text, Sql, New CERRuledDTORowMapper(Of CERRuleDTO))

    End Function


    Private Class CERRuledDTORowMapper(Of T As CERRuleDTO)
        Implements IRowMapper(Of CERRuleDTO)

        ''' <summary>
        ''' Reads the five values by position, so it depends on the column order that select *
        ''' returns from cerrulem.
        ''' </summary>
        Public Function MapRow(ByVal reader As System.Data.IDataReader, ByVal rowNum As Integer) As CERRuleDTO Implements Spring.Data.Generic.IRowMapper(Of CERRuleDTO).MapRow

            Dim CERRuleDTO = New CERRuleDTO()
            CERRuleDTO.RoundRule = reader.GetString(0)
            CERRuleDTO.Description = reader.GetString(1)
            CERRuleDTO.RoundMethod = reader.GetString(2)
            CERRuleDTO.UseTransDp = reader.GetString(3)
            CERRuleDTO.SmallestUnit = reader.GetDouble(4)
            Return CERRuleDTO

        End Function
    End Class
End Class
End Namespace
