' Declares stock unit lookups by code, a lookup of all units, and an existence check.
Imports Prilelia.IxleVo.Common.Types.DAO
Imports Prilelia.IxleVo.Finance.Types.PriceList

Public Interface ISTUnitDAO

    Function GetData(unitCode As String) As STUnitDTO

    Function GetData() As IList(Of STUnitDTO)

    Function Exist(unitCode As String) As Boolean

End Interface
