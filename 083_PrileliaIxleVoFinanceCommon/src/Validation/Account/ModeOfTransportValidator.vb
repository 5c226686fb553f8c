' Rejects an account whose TransportMode is not found by CECenacodeDAO.GetData under the lookup
' key "091". Blank or missing values pass without a lookup. CECenacodeDAO must be assigned before
' a non-blank value is checked, and the rejected value becomes the message parameter.
Imports Prilelia.IxleVo.Common.Validation
Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.IxleVo.Finance.Types.Account
Imports Prilelia.IxleVo.Finance.Types.CE

Namespace Validation.Account
    Public Class ModeOfTransportValidator(Of T As {AccountBaseDTO}) : Inherits MasterDTOValidatorBase(Of T)

        Public Property CECenacodeDAO As ICECenacodeDAO

        Protected Overrides Function InternalValidate(objectToValidate As T) As Boolean
            If Not String.IsNullOrWhiteSpace(objectToValidate.TransportMode) Then
                ' Only a Nothing result counts as a miss.
                If CECenacodeDAO.GetData("091",
                                         objectToValidate.TransportMode) Is Nothing Then
                    Me.AddMessage("ModeOfTransportValidatorException.InvalidModeOfTransport")
                    Return False
                End If
            End If

            Return True
        End Function

        Protected Overrides Sub SetMessageParameters(objectToValidate As T)
            Me.MessageParameters = {objectToValidate.TransportMode}.ToList
        End Sub

        Protected Overrides ReadOnly Property PropertiesValidated() As List(Of String) =
        {"TransportMode"}.ToList
    End Class
End Namespace
