' Cache-backed data access for STUnitDDTO records, fetched either by unit code or as a full list.
Imports Prilelia.API.Types.Interfaces

Namespace ST
  Public Interface ISTUnitDDAO

    Inherits ICacheDataAccessed

    Function GetData(ByVal unitCode As String) As STUnitDDTO
    Function GetData() As List(Of STUnitDDTO)

  End Interface
End Namespace
