' Reads rows of the ceregsm table. GetAll returns every row and is not cached. GetData fetches one
' register by key, caches the result per key value and turns a missing row into Nothing. Both
' queries go through the same positional row mapper.
Imports Prilelia.IxleVo.Finance.Types.CE
Imports Prilelia.IxleVo.Common.Data
Imports Prilelia.IxleVo.Common.Types
Imports Spring.Data.Generic
Imports Prilelia.API.Framework
Imports Prilelia.API.Framework.Cache
Imports Prilelia.API.Framework.Data

Namespace Data.CE
Public Class CERegsdDAO
    Inherits SageBaseDAO
    Implements ICERegsdDAO
    Const _cacheName As String = "SageCompanyCache"
    Const _useTypeNameInCacheKey As Boolean = True


#Region "Constructors"
    Protected Sub New()
        MyBase.New(SageModules.AP)
    End Sub
#End Region


    Public Function GetAll() As System.Collections.Generic.IList(Of CeregsdDTO) Implements ICERegsdDAO.GetAll

        ' There is no filter and no cache attribute, so each call reads the whole table.
        Dim sql = "select * from " & FullTableName("ceregsm")
        DataAccessed += 1
        Return AdoTemplate.QueryWithRowMapper(Of CeregsdDTO) _
        (CommandType.Text, sql, New CeregsDDTORowMapper(Of CeregsdDTO))

    End Function

    ''' <summary>
    ''' Results are cached by the register argument. The key has its trailing spaces trimmed and its
    ''' quotes doubled before it is written into the SQL.
    ''' </summary>
    <CacheResultsByParameter(_cacheName, _useTypeNameInCacheKey)> _
    Public Function GetData(ByVal register As String) As CeregsdDTO Implements ICERegsdDAO.GetData

        'No need Sage cleared...this is a look-up table...
        'U001...Standard Registers

        Dim sql = "select * from " & FullTableName("ceregsm") & " where register = '" & register.TrimEnd.Replace("'", "''") & "'"

        DataAccessed += 1
        ' An unknown register gives Nothing, which the callers report; several matches throw.
        Try
            Return AdoTemplate.QueryForObject(Of CeregsdDTO) _
                (CommandType.Text, sql, New CeregsDDTORowMapper(Of CeregsdDTO))
        Catch ex As Spring.Dao.EmptyResultDataAccessException
            Return Nothing
        End Try

    End Function


    ''' <summary>
    ''' Fills the DTO from the first four columns by position, so it depends on the column order
    ''' that select * returns from ceregsm.
    ''' </summary>
    Private Class CeregsDDTORowMapper(Of T As CeregsdDTO)
        Implements IRowMapper(Of CeregsdDTO)

        Public Function MapRow(ByVal reader As System.Data.IDataReader, ByVal rowNum As Integer) As CeregsdDTO Implements Spring.Data.Generic.IRowMapper(Of CeregsdDTO).MapRow
            Dim CeRegDTO As New CeregsdDTO
            ' The cast works only when the template passes a NullMappingDataReader; any other
            ' reader type throws InvalidCastException here.
            Dim nullMappingReader = DirectCast(reader, NullMappingDataReader)
            CeRegDTO.Register = nullMappingReader.GetString(0)
            CeRegDTO.Description = nullMappingReader.GetString(1)
            CeRegDTO.RegisterType = nullMappingReader.GetString(2)
            CeRegDTO.NormalRegister = nullMappingReader.GetString(3)
            Return CeRegDTO
        End Function
    End Class

End Class
End Namespace
