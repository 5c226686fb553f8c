' Fixes SEDTOValidatorNew's type to BusinessDTO, giving item validators one non-generic base with
' no added members.
Imports Prilelia.IxleVo.Common
Imports Prilelia.IxleVo.Finance.Types.Financial
Imports Prilelia.API.Utilities
Imports Prilelia.API.Framework

Namespace Validation.FinancialTransaction.Item

    Public MustInherit Class ItemValidatorNew : Inherits SEDTOValidatorNew(Of Prilelia.DTO.Base.BusinessDTO)

    End Class ' ItemValidatorNew

End Namespace ' Prilelia.IxleVo.Finance.Common.Validation.FinancialTransaction.Item
