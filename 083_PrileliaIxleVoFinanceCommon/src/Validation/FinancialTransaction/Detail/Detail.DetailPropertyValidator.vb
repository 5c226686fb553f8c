' Two empty subclasses fix the generic property-validator bases to detail-line types, BusinessDTO
' for one and IFinancialTransDetail for the other, and add no behaviour.
Imports Prilelia.IxleVo.Finance.Types.Financial
Imports Prilelia.API.Framework.Validation
Namespace Validation.FinancialTransaction.Detail

    Public Class DetailPropertyValidatorNew
        Inherits Prilelia.IxleVo.Common.DTOPropertyValidatorBase(Of Prilelia.DTO.Base.BusinessDTO)

    End Class

    Public Class DetailPropertyValidator
        Inherits DTOPropertyValidator(Of IFinancialTransDetail)
    End Class

End Namespace
