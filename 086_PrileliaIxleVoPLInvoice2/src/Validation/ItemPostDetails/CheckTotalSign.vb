' Rejects a negative ItemTotal with TotalErrorNegativeValues unless the batch's ModuleLedger is
' Credit; a zero or positive total always passes.
Namespace Validation.ItemPostDetails
    Public Class CheckTotalSign
        Inherits PLInvoicePostDetailValidator

        Protected Overrides Function Validate(slItem As Finance.Types.PL.PLInvoiceDTO) As Boolean

            With slItem
                If .ItemTotal < 0 And Not .Batch.ModuleLedger = Finance.Types.Financial.ModuleLedgerEnum.Credit Then
                    AddMessage("TotalErrorNegativeValues")
                    Return False
                Else
                    Return True
                End If

            End With

        End Function

    End Class
End Namespace
