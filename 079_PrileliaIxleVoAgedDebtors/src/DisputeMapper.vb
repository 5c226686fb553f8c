' Holds one dispute record and maps it from a query row. PopulateDispute in the DAO runs
' DisputeMapper over the rows for an item key and copies the code and five comment fields of the
' first row. The date and time are mapped here but are not read there.
Imports System.Data
Imports Prilelia.API.Framework.Data
Imports Spring.Data.Generic

Friend Class DisputeDto
  Public Property Code As String
  Public Property DisputeDate As Date
  Public Property DisputeTime As String
  Public Property Comments1 As String
  Public Property Comments2 As String
  Public Property Comments3 As String
  Public Property Comments4 As String
  Public Property Comments5 As String

End Class
Friend Class DisputeMapper
  Implements IRowMapper(Of DisputeDto)


  ''' <summary>
  ''' Reads all eight columns by name, so the dispute query must return each of them, and the reader
  ''' must be a NullMappingDataReader.
  ''' </summary>
  Public Function MapRow(reader As IDataReader, rowNum As Integer) As DisputeDto Implements IRowMapper(Of DisputeDto).MapRow
    Dim result = New DisputeDto

    Dim nullReader = CType(reader, NullMappingDataReader)
    With result
      .Code = nullReader.GetString("dispute_code")
      .DisputeDate = nullReader.GetDate("dispute_date")
      .DisputeTime = nullReader.GetString("dispute_time")
      .Comments1 = nullReader.GetString("dispute_comments1")
      .Comments2 = nullReader.GetString("dispute_comments2")
      .Comments3 = nullReader.GetString("dispute_comments3")
      .Comments4 = nullReader.GetString("dispute_comments4")
      .Comments5 = nullReader.GetString("dispute_comments5")

    End With

    Return result


  End Function
End Class
