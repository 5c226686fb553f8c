' Data access for StkwhDTO records, fetched either by warehouse or as a full list.
Imports Prilelia.IxleVo.Distribution.Types.DTO

Namespace ST
  Public Interface IStkwhDAO

    Function GetData(ByVal warehouse As String) As StkwhDTO
    Function GetData() As IList(Of StkwhDTO)

  End Interface

End Namespace
