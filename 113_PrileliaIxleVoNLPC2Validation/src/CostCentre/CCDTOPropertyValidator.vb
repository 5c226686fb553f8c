' Applies the shared master property-length checks to cost-centre records.
Imports Prilelia.IxleVo.Finance.Types.GL
Imports Prilelia.IxleVo.Finance.Common.Validation.Account

Namespace CostCentre
    Public Class CCDTOPropertyValidator
        Inherits MasterPropertyLengthValidator(Of CostCentreDTO)
    End Class
End Namespace
