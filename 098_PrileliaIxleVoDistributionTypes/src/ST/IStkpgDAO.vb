' Data access for StkpgDTO records, fetched either by product group or as a full list.
Imports Prilelia.IxleVo.Distribution.Types.DTO

Namespace ST
  Public Interface IStkpgDAO

    Function GetData(ByVal productGroup As String) As StkpgDTO
    Function GetData() As List(Of StkpgDTO)

  End Interface
End Namespace
