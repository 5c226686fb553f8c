' Price list existence checks and a full PriceListDTO list. Because it inherits
' ICacheDataAccessed, implementers carry that interface's members too.
Imports System.Collections.Generic
Imports Prilelia.API.Types.Interfaces
Imports Prilelia.IxleVo.Finance.Types

Namespace Data
    Public Interface IPriceListDAO
        Inherits ICacheDataAccessed

        Function Exists(ByVal priceList As String) As Boolean
        Function GetData() As List(Of PriceListDTO)
    End Interface
End Namespace
