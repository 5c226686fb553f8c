' Rejects a cash book item whose account code is blank or whitespace, adding the missing account
' message.
Imports Prilelia.IxleVo.Finance.Types.CB.DTO

Namespace Validation.CashItem

    Public Class PayerNoNotBlank
        Inherits CBItemValidator

        Protected Overrides Function InternalValidate(objectToValidate As CBItemDTO) As Boolean
            If String.IsNullOrWhiteSpace(objectToValidate.Account) Then
                AddMessage("ItemHeaderValidator.MissingAccountCode")
                Return False
            End If

            Return True
        End Function

    End Class

End Namespace
