' Looks up one retention type row in the GL module's certypem table and maps its first three
' columns onto a CEraTypeDTO. GetData builds the query and hands each row to the private row
' mapper.
Imports Prilelia.IxleVo.Common.Data
Imports Prilelia.IxleVo.Common.Types
Imports Prilelia.IxleVo.Common
Imports Prilelia.IxleVo.Finance.Types.CE
Imports Prilelia.IxleVo.Common.Types.Classes

Imports System.Data
Imports System.Data.OleDb
Imports Prilelia.API.Framework.Data

Namespace Data.CE
Public Class CEratypeDAO
    Inherits SageBaseDAO
    Implements ICEratypeDAO

    Public Sub New()
        MyBase.New(sageModule:=SageModules.GL)
    End Sub


    Public Function GetData(type As String) As CEraTypeDTO Implements ICEratypeDAO.GetData
        Dim query As String
        ' Trailing spaces are trimmed and each single quote is doubled so the value stays one SQL
        ' literal, e.g. "AB'C  " becomes 'AB''C'.
        query = "select * from " & Me.FullTableName("certypem") & " where retention_type = '" & type.TrimEnd().Replace("'", "''") & "'"
        ' A retention type with no matching row, or with more than one, yields Nothing.
        Dim rows As System.Collections.Generic.IList(Of CEraTypeDTO) = AdoTemplate.QueryWithRowMapper(CommandType.Text, query, New CeraTypeDTORowMapper(Of CEraTypeDTO))
        If rows Is Nothing OrElse rows.Count <> 1 Then Return Nothing
        Return rows(0)

    End Function

    Private Class CeraTypeDTORowMapper(Of T As CEraTypeDTO)

        Implements Spring.Data.Generic.IRowMapper(Of CEraTypeDTO)

        Public Function MapRow(reader As System.Data.IDataReader, rowNum As Integer) As CEraTypeDTO Implements Spring.Data.Generic.IRowMapper(Of CEraTypeDTO).MapRow

            ' Columns are read by position from select *, so this mapping depends on the table's
            ' column order.
            Return New CEraTypeDTO With {
                .RetentionType = reader.GetString(0),
                .Description = reader.GetString(1),
                .GLCode = reader.GetString(2)
            }
        End Function

    End Class

End Class
End Namespace
