' Declares lookups that return one POServiceDTO for a product code, or all of them.
Imports Prilelia.IxleVo.Common.Types.DAO
Imports Prilelia.IxleVo.Finance.Types.PriceList

Public Interface IPOServiceDAO

    Function GetData(product as String) as POServiceDTO

    Function GetAllData() as List(Of POServiceDTO)

End Interface
