' Turns each row of the cost-centre browse query into a download DTO carrying the code, long
' description and currency, reading the columns by name.
Imports Prilelia.IxleVo.Finance.Types.GL
Imports Prilelia.API.Framework.Data

Namespace Data.GL
''' <summary>
''' Used for mapping the data which to be downloaded to the user
''' </summary>
''' <remarks></remarks>
Public Class CostCentreDownloadMapper : Implements Spring.Data.Generic.IRowMapper(Of CostCentreDownloadDTO)

    Public Function MapRow(ByVal reader As System.Data.IDataReader, ByVal rowNum As Integer) As CostCentreDownloadDTO Implements Spring.Data.Generic.IRowMapper(Of CostCentreDownloadDTO).MapRow
        ' The implicit conversion needs a NullMappingDataReader at runtime. The three column names
        ' must match the ones CostCentreBrowseQueryBuilder selects.
        Dim myReader As NullMappingDataReader = reader
        Dim myDTO As New CostCentreDownloadDTO
        With myDTO
            .Code = myReader.GetString("cost_code")
            .Description = myReader.GetString("long_description")
            .Currency = myReader.GetString("currency_code")
        End With

        Return myDTO
    End Function
End Class
End Namespace
