' Fills cost-centre defaults on every record, new or stored: suspension is always cleared, and
' AllowCreate takes the NLAUTO setting only while it is still Nothing.
Imports Prilelia.IxleVo.Finance.Types.GL
Imports Prilelia.IxleVo.Common.Validation

Namespace CostCentre

    Public Class SetDefaultValues
        Inherits MasterDTOValidatorBase(Of CostCentreDTO)

        Protected Overrides Function InternalValidate(objectToValidate As CostCentreDTO) As Boolean
            With objectToValidate
                .Suspended = False
                If .AllowCreate Is Nothing Then .AllowCreate = SageConfig.GetBool("NLAUTO")
            End With

            Return True
        End Function
    End Class
End Namespace
