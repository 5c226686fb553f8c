' Rejects an account whose SettlementCategory CESettDAO.Exist reports as missing. Blank or missing
' categories pass without a lookup. CESettDAO must be assigned before a non-blank category is
' validated, and the failing category becomes the message parameter.
Imports Prilelia.IxleVo.Common.Validation
Imports Prilelia.IxleVo.Finance.Common.Data.CE
Imports Prilelia.IxleVo.Finance.Types.Account
Imports Prilelia.IxleVo.Finance.Types.CE

Namespace Validation.Account
    Public Class SettlementDiscountCategoryValidator(Of T As {AccountBaseDTO}) : Inherits MasterDTOValidatorBase(Of T)

        Public Property CESettDAO As ICESettDAO

        Protected Overrides Function InternalValidate(objectToValidate As T) As Boolean
            If Not String.IsNullOrWhiteSpace(objectToValidate.SettlementCategory) Then
                ' Example: "" or "  " skip this lookup and pass. Any other value passes only when
                ' Exist returns True.
                If Not CESettDAO.Exist(objectToValidate.SettlementCategory) Then
                    Me.AddMessage("SettlementDiscountCategoryValidatorException.InvalidSettlementCategory")
                    Return False
                End If
            End If

            Return True
        End Function

        Protected Overrides Sub SetMessageParameters(objectToValidate As T)
            Me.MessageParameters = {objectToValidate.SettlementCategory}.ToList
        End Sub

        Protected Overrides ReadOnly Property PropertiesValidated() As List(Of String) =
        {"SettlementCategory"}.ToList
    End Class
End Namespace
