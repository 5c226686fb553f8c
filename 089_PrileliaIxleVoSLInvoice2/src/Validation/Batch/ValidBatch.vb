' Normalises and checks a sales invoice batch: links each invoice to the batch, marks it as sales
' ledger, then trims the number, adds SI if absent and checks length and characters.
Imports System.Text.RegularExpressions
Imports Prilelia.IxleVo.Finance.Types.SL.DTO
Imports Prilelia.IxleVo.Finance.Types.Financial

Namespace Validation.Batch

    Public Class ValidBatch
        Inherits SLInvoiceBatchValidator

        Protected Overrides Function InternalValidate(ByVal objectToValidate As SLInvoiceBatchDTO) As Boolean
            ' Batch No
            For Each slInvoiceItem As SLInvoiceDTO In objectToValidate.SLInvoiceList
                ' Runs before the blank check, so invoices are linked even without a batch number.
                slInvoiceItem.Batch = objectToValidate
            Next
            ' The ledger the customer checks expect, set as the PL batch check sets its own.
            objectToValidate.ModuleLedger = ModuleLedgerEnum.SL


            If String.IsNullOrWhiteSpace(objectToValidate.BatchNo) Then
                Return True
            End If

            objectToValidate.BatchNo = objectToValidate.BatchNo.Trim()
            ' The prefix counts toward the six-character limit: "0042" becomes "SI0042" and
            ' passes, while "12345" becomes "SI12345" and fails.
            If Not objectToValidate.BatchNo.StartsWith("SI") Then
                objectToValidate.BatchNo = "SI" & objectToValidate.BatchNo
            End If
            Return Me.CheckBatchNumber(objectToValidate.BatchNo)
        End Function


        Protected Function CheckBatchNumber(ByVal batchNo As String) As Boolean
            Dim result As Boolean = True
            ' Length is tested first, so a number both too long and with other characters reports
            ' only the length error.
            If batchNo.Length > 6 Then
                AddMessage("ValidBatchException.BatchLengthError")
                result = False
            ElseIf Not Regex.IsMatch(batchNo, "^[a-zA-Z0-9]*$") Then
                AddMessage("ValidBatchException.NotAllowedCharError")
                result = False
            End If
            Return result
        End Function

    End Class

End Namespace
