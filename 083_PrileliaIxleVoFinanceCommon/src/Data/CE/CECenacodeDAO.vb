' Looks up code rows in the cenacodem table by kind and code: an existence check, a single row,
' and all codes of one kind in code order. Exist and GetData carry Spring's CacheResult attribute
' on the shared SageCompanyCache, so a repeated call with the same arguments can be answered from
' the cache without a query. DataAccessed is raised only when a method body actually runs. Inputs
' are trimmed and have single quotes doubled before going into the SQL text, and rows map to
' CECenacodeDTO by column position.
Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports System.Data
Imports Prilelia.IxleVo.Common.Data
Imports Prilelia.IxleVo.Common.Types
Imports Prilelia.IxleVo.Finance.Types.CE
Imports Spring.Caching
Imports Spring.Data
Imports Spring.Data.Core
Imports Prilelia.IxleVo.Finance.Types
Imports Spring.Data.Generic

Namespace Data.CE
Public Class CECenacodeDAO
    Inherits SageBaseDAO
    Implements ICECenacodeDAO

    Public Sub New()
        MyBase.New(SageModules.FIN)
    End Sub
    ''' <summary>
    ''' The length prefix keeps kind and code apart in the key: kind A:B with code C gives 3:A:B:C,
    ''' while kind A with code B:C gives 1:A:B:C.
    ''' </summary>
    <CacheResult("SageCompanyCache", "'CECenacodeDAO.Exist:' + #kind.Length.ToString() + ':' + #kind + ':' + #code")>
    Function Exist(kind As String, code As String) As Boolean Implements ICECenacodeDAO.Exist
        DataAccessed = DataAccessed + 1
        Dim querystr As String = "select count(*) from " + FullTableName("cenacodem") + " where kind = '" + kind.Trim.Replace("'", "''") + "' and code = '" + code.Trim.Replace("'", "''") + "'"
        Return CType(AdoTemplate.ExecuteScalar(CommandType.Text, querystr), Integer) > 0
    End Function

    ''' <summary>
    ''' The key uses kind and code untrimmed, so values that differ only in spaces are cached
    ''' separately even though they run the same query.
    ''' </summary>
    <CacheResult("SageCompanyCache", "'CeCenacodeDTO.Kind=' + #kind + ' and CeCenacodeDTO.Code=' + #code")>
    Function GetData(kind As String, code As String) As CECenacodeDTO Implements ICECenacodeDAO.GetData
        '  return the cenacodem for this particular kindtyper
        Dim Sql As String
        Sql = "select * from " + FullTableName("cenacodem") + " where kind = '" + kind.Trim.Replace("'", "''") + "' and code = '" + code.Trim.Replace("'", "''") + "'"
        DataAccessed = DataAccessed + 1
        ' A missing kind and code pair gives Nothing; a duplicated pair raises.
        Try
            Return AdoTemplate.QueryForObject(Of CECenacodeDTO)(CommandType.Text, Sql, New CeCenacodeDTORowMapper(Of CECenacodeDTO)())
        Catch ex As Spring.Dao.EmptyResultDataAccessException
            Return Nothing
        End Try
    End Function
    Public Function GetCodes(kind As String) As List(Of CECenacodeDTO) Implements ICECenacodeDAO.GetCodes
        Try
            Dim Sql As String
            ' An unknown kind gives an empty list rather than an exception.
            Sql = "select * from " + FullTableName("cenacodem") + " where kind= '" + kind.Trim.Replace("'", "''") + "' order by code"
            Return CType(AdoTemplate.QueryWithRowMapper(Of CECenacodeDTO)(CommandType.Text,
               Sql, New CeCenacodeDTORowMapper(Of CECenacodeDTO)()), List(Of CECenacodeDTO))
        Catch ex As Exception
            Throw
        End Try
    End Function

    Private Class CeCenacodeDTORowMapper(Of T As {CECenacodeDTO})
        Implements IRowMapper(Of CECenacodeDTO)

        ''' <summary>
        ''' Reads kind, code and description by ordinal, so select * depends on those being the
        ''' table's first three columns.
        ''' </summary>
        Public Function MapRow(ByVal reader As System.Data.IDataReader, ByVal rowNum As Integer) As CECenacodeDTO Implements Spring.Data.Generic.IRowMapper(Of CECenacodeDTO).MapRow
            Return New CECenacodeDTO() With {
                .Kind = reader.GetString(0),
                .Code = reader.GetString(1),
                .Description = reader.GetString(2)}
        End Function
    End Class

End Class
End Namespace
