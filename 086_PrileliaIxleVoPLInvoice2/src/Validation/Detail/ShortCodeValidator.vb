' Checks the short code on a PL invoice detail line against INLShortCodeDAO.GetCode. A supplied
' code with no match adds ShortCodeValidator.ShortCodeNotFound and fails; a line with no
' ShortCodeData passes.
Imports Prilelia.IxleVo.Common
Imports Prilelia.IxleVo.Finance.Common.Data.GL
Imports Prilelia.IxleVo.Finance.Types.PL
Imports Spring.Context

Namespace Validation.Detail
    Public Class ShortCodeValidator
        Inherits SEDTOValidatorNew(Of PLInvoiceDetailDTO)

        <Spring.Objects.Factory.Attributes.Autowired>
        Public Property NLShortCodeDAO As INLShortCodeDAO

        Protected Overloads Overrides Function InternalValidate(objectToValidate As PLInvoiceDetailDTO) As Boolean

            Dim IsValid As Boolean = True

            Try
                'To check if short code exist.
                If objectToValidate.ShortCodeData IsNot Nothing AndAlso
                    NLShortCodeDAO.GetCode(objectToValidate.ShortCodeData.ShortCode) Is Nothing Then
                    AddMessage("ShortCodeValidator.ShortCodeNotFound")
                    IsValid = False
                End If

            Catch ex As Exception
                ' Rethrows unchanged, so a lookup error reaches the caller instead of becoming a
                ' validation message.
                Throw
            End Try

            Return IsValid

        End Function

    End Class
End Namespace
