' Declares the single extraction contract that BaseDAO implements, which turns aged debtors
' parameters into a filled report object of type T.
Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.DTO.Base.Core
Imports Prilelia.IxleVo.Finance.Types.SL.Debtors
Imports Prilelia.IxleVo.Finance.Types.Data

Public Interface IAgedDebtorsDAO(Of TChild As {New, BaseCreditorsDebtorsDTO}, TList As BusinessListBase(Of TChild), T As {New, AgedCreditorsDebtorsMainBaseDTO(Of TChild, TList)})
  Function Extract(parameters As AgedDebtorsParameters) As T

End Interface
