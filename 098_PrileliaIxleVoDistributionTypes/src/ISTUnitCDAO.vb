' Cache-backed data access that looks up an STUnitCDTO conversion by base name and unit code.
Imports Prilelia.API.Types.Interfaces
Imports Prilelia.IxleVo.Distribution.Types.ST

Public Interface ISTUnitCDAO

  Inherits ICacheDataAccessed

  Function GetConversion(ByVal baseName As String, ByVal unitCode As String) As STUnitCDTO

End Interface
