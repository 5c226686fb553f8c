' Data access contract that returns the cash book payment types as a list.
Imports Prilelia.IxleVo.Finance.Types.CB.DTO

Public Interface ICBPaymentTypesDAO
    Function GetPaymentTypes() As IList(Of CBPaymentTypeDTO)

End Interface
