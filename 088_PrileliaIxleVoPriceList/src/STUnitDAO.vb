Imports Prilelia.IxleVo.Common.Data
Imports Prilelia.IxleVo.Common.Types
Imports Prilelia.IxleVo.Finance.Types.PriceList

''' <summary>
''' The company's stock units (stunitdm): the look-up of a price list line's unit.
''' </summary>
Public Class STUnitDAO
    Inherits SageBaseDAO
    Implements ISTUnitDAO

    Public Sub New()
        MyBase.New(SageModules.Stock)
    End Sub

    ''' <summary>Nothing when the company has no such unit.</summary>
    Public Function GetData(unitCode As String) As STUnitDTO Implements ISTUnitDAO.GetData
        ' Nothing becomes an empty string and trailing spaces are trimmed before matching, so "EA
        ' " looks up "EA"; FirstOrDefault gives Nothing when no unit matches.
        Dim parameters = CreateDbParameters()
        parameters.AddWithValue("unit_code", If(unitCode, String.Empty).TrimEnd())
        Return AdoTemplate.QueryWithRowMapperDelegate(Of STUnitDTO)(CommandType.Text, "select unit_code, description, long_desc, dec_places, spare from " & FullTableName("stunitdm") & " where unit_code = @unit_code", AddressOf MapRow, parameters).FirstOrDefault()
    End Function

    Public Function GetData() As IList(Of STUnitDTO) Implements ISTUnitDAO.GetData
        ' Every unit, sorted by code, mapped by the same MapRow as the single look-up.
        Return AdoTemplate.QueryWithRowMapperDelegate(Of STUnitDTO)(CommandType.Text, "select unit_code, description, long_desc, dec_places, spare from " & FullTableName("stunitdm") & " order by unit_code", AddressOf MapRow)
    End Function

    Public Function Exist(unitCode As String) As Boolean Implements ISTUnitDAO.Exist
        ' Exist reads the whole row through GetData, so the same trimming and Nothing handling
        ' decide the answer.
        Return GetData(unitCode) IsNot Nothing
    End Function

    Private Function MapRow(reader As IDataReader, rowNum As Integer) As STUnitDTO
        ' dec_places is read with GetValue and ToString, so whatever numeric type the column holds
        ' becomes text, e.g. 2 becomes "2"; the text columns are trimmed of trailing spaces.
        Return New STUnitDTO() With {.UnitCode = reader.GetString(0).TrimEnd(), .Description = reader.GetString(1).TrimEnd(),
            .LongDescription = reader.GetString(2).TrimEnd(), .DecimalPlace = reader.GetValue(3).ToString(), .Spare = reader.GetString(4).TrimEnd()}
    End Function
End Class
