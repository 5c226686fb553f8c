' Validates a cash book DTO's Reference through the injected multi-company audit service. An
' exception from the service does not escape. Its message is recorded against the reference, and
' the DTO fails validation.
Imports Prilelia.API.Types.Interfaces
Imports Prilelia.IxleVo.Common
Imports Prilelia.IxleVo.Finance.Types.CB.DTO

Namespace Validation
    Public Class MultiCompanyReferenceValidator
        Inherits SEDTOValidatorNew(Of CBReceiptsBaseDTO)

        Public Property MultiCompanyAPIAudit As IMultiCompanyAPIAudit

        Protected Overrides Function InternalValidate(cbDetail As CBReceiptsBaseDTO) As Boolean

            Dim valid As Boolean
            Try
                valid = MultiCompanyAPIAudit.Validate(cbDetail.Reference)
            Catch ex As Exception
                ' The reference is passed along with the message, so the failure points at the
                ' value that caused it.
                AddMessage(ex.Message, cbDetail.Reference)
                valid = False
            End Try
            Return valid

        End Function

    End Class
End Namespace
