' Declares lookups that return one OPServiceDTO for a product code, or all of them.
Imports Prilelia.IxleVo.Common.Types.DAO
Imports Prilelia.IxleVo.Finance.Types.PriceList

Public Interface IOPServiceDAO

    Function GetData(product as String) as OPServiceDTO

    Function GetAllData() as List(Of OPServiceDTO)

End Interface
