' Rejects an account whose VATType is not found by CECenacodeDAO.GetData under the lookup key
' "006". Blank or missing values pass without a lookup. CECenacodeDAO must be set before a
' non-blank value is checked, and the rejected value becomes the message parameter.
Imports Prilelia.IxleVo.Common.Validation
Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.IxleVo.Finance.Types.Account
Imports Prilelia.IxleVo.Finance.Types.CE

Namespace Validation.Account
    Public Class VatTypeValidator(Of T As {AccountBaseDTO}) : Inherits MasterDTOValidatorBase(Of T)

        Public Property CECenacodeDAO As ICECenacodeDAO

        Protected Overrides Function InternalValidate(objectToValidate As T) As Boolean
            If Not String.IsNullOrWhiteSpace(objectToValidate.VATType) Then
                ' Any result that is not Nothing counts as a valid type.
                If CECenacodeDAO.GetData("006", objectToValidate.VATType) Is Nothing Then
                    Me.AddMessage("VatTypeValidatorException.InvalidVATType")
                    Return False
                End If
            End If

            Return True
        End Function

        Protected Overrides Sub SetMessageParameters(objectToValidate As T)
            Me.MessageParameters = {objectToValidate.VATType}.ToList
        End Sub

        Protected Overrides ReadOnly Property PropertiesValidated() As List(Of String) =
        {"VATType"}.ToList
    End Class
End Namespace
