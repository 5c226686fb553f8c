' Checks and normalises a batch before its items are used. A batch number is required when
' PLMULTCOMP is "YES". RegBatch defaults to "n", and only lower-case "y" or "n" is accepted. A
' supplied number gets the "PI" prefix and is then checked for length and characters. The ledger
' is set to PL, and every item is pointed back at the batch. All checks run and add their
' messages, and the result is False if any check fails.
Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.IxleVo.Common
Imports Prilelia.IxleVo.Finance.Types.Financial

Namespace Validation.Batch
Public Class ValidBatch
    Inherits Prilelia.IxleVo.Common.SEDTOValidatorNew(Of Prilelia.IxleVo.Finance.Types.PL.PLInvoiceBatchDTO)

    Protected Overrides Function InternalValidate(objectToValidate As PL.PLInvoiceBatchDTO) As Boolean
        Try
            Dim returnValue As Boolean = True

            ' The And evaluates both sides every time. Without PLMULTCOMP set to "YES", a blank
            ' number is allowed.
            If String.IsNullOrWhiteSpace(objectToValidate.BatchNo) _
                And SageConfig.GetString("PLMULTCOMP") = "YES" Then
                AddMessage("ValidBatch.PLMULTCOMPBatchNo")
                returnValue = False
            End If

            ' The comparison is exact, so "Y" or "N" fails. An empty or whitespace value becomes
            ' "n" and passes.
            If String.IsNullOrWhiteSpace(objectToValidate.RegBatch) Then
                objectToValidate.RegBatch = "n"
            ElseIf (objectToValidate.RegBatch <> "y" AndAlso
                objectToValidate.RegBatch <> "n") Then

                AddMessage("ValidBatch.InvalidRegBatchInd")
                returnValue = False
            End If

            If Not String.IsNullOrWhiteSpace(objectToValidate.BatchNo) Then
                ' For example, "123" becomes "PI123" and "PI123" stays as it is. The length limit
                ' is checked after prefixing, so at most four characters of the entered part fit.
                If Left(objectToValidate.BatchNo, 2) <> "PI" Then
                    objectToValidate.BatchNo = ("PI" & objectToValidate.BatchNo)

                End If
                If Not CheckBatchNumber(objectToValidate.BatchNo) Then
                    returnValue = False
                End If
            End If

            ' The ledger and the item back-references are set even when an earlier check has
            ' failed.
            objectToValidate.ModuleLedger = Financial.ModuleLedgerEnum.PL

            For Each item As Finance.Types.PL.PLInvoiceDTO In objectToValidate.PLInvoiceList
                item.Batch = objectToValidate
            Next
            Return returnValue
        Catch ex As Exception
            Throw
        End Try
    End Function

    Protected Function CheckBatchNumber(ByVal batchNo As String) As Boolean
        Dim returnValue As Boolean = True
        ' The limit of six includes the "PI" prefix. For example, "PI12345" (7 characters) gives a
        ' length error, and its characters are not checked.
        If batchNo.Length > 6 Then
            AddMessage("BatchValidator.BatchLengthError")
            returnValue = False
        Else
            Dim batchValues As String = "[abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZ0123456789]"
            ' Mid counts from 1, and Like with a bracket list matches any single listed letter or
            ' digit. Each disallowed character adds its own message, so "PI-1_" adds two.
            For loop1 As Integer = 1 To batchNo.Length() Step 1
                If Not Mid(batchNo, loop1, 1) Like batchValues Then
                    AddMessage("BatchValidator.NotAllowedCharError")
                    returnValue = False
                End If
            Next
        End If
        Return returnValue
    End Function
End Class
End Namespace
