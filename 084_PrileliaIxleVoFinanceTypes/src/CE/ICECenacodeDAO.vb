' Data access for codes grouped by kind, offering an existence check, a single fetch and a listing
' per kind; it inherits ICacheDataAccessed.
Imports Prilelia.API.Types.Interfaces

Namespace CE
Public Interface ICECenacodeDAO
    Inherits ICacheDataAccessed

    Function Exist(kind As String, code As String) As Boolean

    Function GetData(kind As String, code As String) As CECenacodeDTO

    Function GetCodes(kind As String) As List(Of CECenacodeDTO)

End Interface
End Namespace
