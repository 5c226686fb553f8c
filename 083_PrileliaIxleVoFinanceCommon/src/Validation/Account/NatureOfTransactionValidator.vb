' Rejects an account whose Nature is not found by CECenacodeDAO.GetData under the lookup key
' "092". Blank or missing values pass without a lookup. CECenacodeDAO must be assigned before a
' non-blank value is checked, and the rejected value becomes the message parameter.
Imports Prilelia.IxleVo.Common.Validation
Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.IxleVo.Finance.Types.Account
Imports Prilelia.IxleVo.Finance.Types.CE

Namespace Validation.Account
    Public Class NatureOfTransactionValidator(Of T As {AccountBaseDTO}) : Inherits MasterDTOValidatorBase(Of T)

        Public Property CECenacodeDAO As ICECenacodeDAO

        Protected Overrides Function InternalValidate(objectToValidate As T) As Boolean
            If Not String.IsNullOrWhiteSpace(objectToValidate.Nature) Then
                ' Whitespace-only values skip this lookup, so they pass.
                If CECenacodeDAO.GetData("092", objectToValidate.Nature) Is Nothing Then
                    Me.AddMessage("NatureOfTransactionValidatorException.InvalidNatureOfTransaction")
                    Return False
                End If
            End If

            Return True
        End Function

        Protected Overrides Sub SetMessageParameters(objectToValidate As T)
            Me.MessageParameters = {objectToValidate.Nature}.ToList
        End Sub

        Protected Overrides ReadOnly Property PropertiesValidated() As List(Of String) =
        {"Nature"}.ToList
    End Class
End Namespace
