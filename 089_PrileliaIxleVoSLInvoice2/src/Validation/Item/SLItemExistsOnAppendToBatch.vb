' Append-to-batch item check that converts the object to the item interface and leaves the whole
' decision to the base rule.
Imports Prilelia.DTO.Base
Imports Prilelia.IxleVo.Finance.Types.Financial
Imports Prilelia.IxleVo.Finance.Common.Validation.FinancialTransaction.Item

Namespace Validation.Item
    Public Class SLItemExistsOnAppendToBatch
        Inherits ItemExistsOnAppendToBatchNew

        Protected Overrides Function InternalValidate(ByVal objectToValidate As BusinessDTO) As Boolean

            ' Throws a cast error if the object does not implement the item interface.
            Dim finItem As IFinancialTransItem = objectToValidate
            Return MyBase.InternalValidate(finItem)

        End Function

    End Class
End Namespace
