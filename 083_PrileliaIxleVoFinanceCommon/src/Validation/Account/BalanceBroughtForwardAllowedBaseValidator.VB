Imports Prilelia.IxleVo.Common
Imports Prilelia.IxleVo.Common.Types
Imports Prilelia.IxleVo.Common.Validation
Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.IxleVo.Finance.Types.Account

Namespace Validation.Account
    Public MustInherit Class BalanceBroughtForwardAllowedBaseValidator
        Inherits MasterDTOValidatorBase(Of AccountBaseDTO)

        Public MustOverride ReadOnly Property SystemKey As String

        Protected Overrides Function InternalValidate(objectToValidate As AccountBaseDTO) As Boolean
            Dim IsBlank As Boolean = String.IsNullOrWhiteSpace(objectToValidate.BalanceBroughtForward)
            If Not IsBlank Then
                objectToValidate.BalanceBroughtForward = objectToValidate.BalanceBroughtForward.ToUpper
            End If
            If Not SageConfig.GetBool(SystemKey) AndAlso
            Not IsBlank AndAlso (objectToValidate.BalanceBroughtForward <> "N") Then
                Me.AddMessage("BalanceBroughtForwardValidatorException.BalanceBroughtForwardNotAllowed")
                Return False
            End If

            Return True
        End Function

        Protected Overrides ReadOnly Property PropertiesValidated As List(Of String) =
        {"BalanceBroughtForward"}.ToList
    End Class
End Namespace
