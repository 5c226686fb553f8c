' Reads retention code rows from the cercodem table, either one row by code or every row, and
' turns each row into a CeracodeDTO. Both lookups send plain SQL through the base class's
' AdoTemplate and hand the reader to the same private row mapper. The mapper reads columns by
' position, so the lookups depend on the table's column order as returned by "select *".
Imports Prilelia.IxleVo.Finance.Types.CE
Imports Spring.Data.Generic
Imports Spring.Data.Common
Imports Prilelia.IxleVo.Common.Data
Imports Prilelia.IxleVo.Common.Types
Imports System.Data


Namespace Data.CE
    ''' <summary>
    ''' CERacodeDAO contains retention code database functionality 
    ''' </summary>
    Public Class CERacodeDAO
        Inherits SageBaseDAO
        Implements ICERaCodeDAO

#Region "Constructor"
        ''' <summary>
        ''' Constructor for CERacodeDAO class.
        ''' </summary>
        ''' <remarks>Sets Sage Module.</remarks>
        Public Sub New()
            MyBase.New(SageModules.Ce)
        End Sub
#End Region

        Public Function GetData(RetentionCode As String) As CeracodeDTO Implements ICERaCodeDAO.GetData
            ' A null, empty or whitespace-only code returns Nothing without touching the database.
            If String.IsNullOrWhiteSpace(RetentionCode) Then
                GetData = Nothing
                Exit Function
            End If
            Dim sql As String = "select * from " & FullTableName("cercodem") & " where retention_code = @RetentionCode"
            Dim parameters As IDbParameters = AdoTemplate.CreateDbParameters()
            ' Only trailing spaces are trimmed before binding, so "RC1  " is looked up as "RC1",
            ' but " RC1" keeps its leading space.
            parameters.AddWithValue("RetentionCode", RetentionCode.TrimEnd())

            Dim results As IList(Of CeracodeDTO) = AdoTemplate.QueryWithRowMapper(CommandType.Text, sql, New CeraCodeDDTORowMapper(Of CeracodeDTO)(), parameters)
            ' When several rows share the code, only the first one the database returns is used;
            ' no match or a null list gives Nothing.
            If Not results Is Nothing AndAlso results.Count > 0 Then
                Return results(0)
            Else
                Return Nothing
            End If
        End Function

        Public Function GetData() As List(Of CeracodeDTO) Implements ICERaCodeDAO.GetData
            Dim sql As String = "select * from " & FullTableName("cercodem")

            ' No filter or ordering is applied, so every retention code comes back in whatever
            ' order the database returns them.
            Return AdoTemplate.QueryWithRowMapper(CommandType.Text, sql, New CeraCodeDDTORowMapper(Of CeracodeDTO)())

        End Function

#Region " DTO Mapper"
        ''' <summary>
        ''' Row Mapper for the cercodem table.
        ''' </summary>
        ''' <remarks>Maps cercodem table fields to CeracodeDTO properties.</remarks>
        Private Class CeraCodeDDTORowMapper(Of T As CeracodeDTO)
            Implements IRowMapper(Of CeracodeDTO)

            ''' <summary>
            ''' Columns are read by ordinal: 0 is the code, 1 the description, 2 to 6 the five
            ''' retention types and 7 to 11 the five percentages. A NULL in any of them makes the
            ''' typed getter fail instead of yielding Nothing.
            ''' </summary>
            Public Function MapRow(reader As System.Data.IDataReader, rowNum As Integer) As CeracodeDTO _
               Implements IRowMapper(Of CeracodeDTO).MapRow
                Dim result As CeracodeDTO = New CeracodeDTO()
                result.RetentionCode = reader.GetString(0)
                result.Description = reader.GetString(1)
                result.RetentionType1 = reader.GetString(2)
                result.RetentionType2 = reader.GetString(3)
                result.RetentionType3 = reader.GetString(4)
                result.RetentionType4 = reader.GetString(5)
                result.RetentionType5 = reader.GetString(6)
                result.Percentage1 = reader.GetDouble(7)
                result.Percentage2 = reader.GetDouble(8)
                result.Percentage3 = reader.GetDouble(9)
                result.Percentage4 = reader.GetDouble(10)
                result.Percentage5 = reader.GetDouble(11)

                Return result

            End Function
        End Class
#End Region

    End Class
End Namespace
