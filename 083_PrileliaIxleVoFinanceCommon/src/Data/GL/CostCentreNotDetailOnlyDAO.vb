' Cost-centre DAO that is identical to CostCentreDAO except that _detailOnly starts as False.
Namespace Data.GL

Public Class CostCentreNotDetailOnlyDAO : Inherits CostCentreDAO
        Public Sub New()
            MyBase.New()
            _detailOnly = False
        End Sub
    End Class

End Namespace
