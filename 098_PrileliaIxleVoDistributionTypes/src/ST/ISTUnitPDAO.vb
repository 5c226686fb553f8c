' Cache-backed data access for STUnitPDTO records, keyed by warehouse, product, base name and
' converted unit, with an insert.
Imports Prilelia.API.Types.Interfaces

Namespace ST
  Public Interface ISTUnitPDAO

    Inherits ICacheDataAccessed

    Function GetData(ByVal warehouse As String, ByVal product As String, ByVal basename As String,
      ByVal convertedunit As String) As STUnitPDTO
    Sub Insert(ByVal stUnitP As STUnitPDTO)
  End Interface
End Namespace
