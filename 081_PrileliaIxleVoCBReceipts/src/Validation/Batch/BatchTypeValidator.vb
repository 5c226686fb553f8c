' Checks a cash book batch's payment type against its ledger, after first pointing every item's
' Batch back at this batch. Purchase ledger batches need a payment type that matches one returned
' by the payment types DAO. Other ledgers have their payment type cleared and always pass.
Imports Prilelia.IxleVo.Common
Imports Prilelia.IxleVo.Finance.Types.CB.DTO
Imports Prilelia.IxleVo.Finance.Types.Financial

Namespace Validation.Batch

    Public Class BatchTypeValidator
        Inherits CBBatchValidator

        ''' <summary>
        ''' A reference to the payment types
        ''' </summary>
        Public Property CBPaymentTypesDAO As ICBPaymentTypesDAO

        Public Overrides ReadOnly Property IsCritical As Boolean
            Get
                Return True
            End Get
        End Property
        Protected Overrides Function InternalValidate(cbBatchDTO As CBBatchDTO) As Boolean
            For Each detail As CBItemDTO In cbBatchDTO.CBItemDTOList
                detail.Batch = cbBatchDTO
            Next
            If cbBatchDTO.ModuleLedger = ModuleLedgerEnum.PL Then
                If String.IsNullOrWhiteSpace(cbBatchDTO.PaymentType) Then
                    AddMessage("BatchValidatorMissingPayType")
                    Return False
                End If

                ' The batch value is trimmed but stored types are compared as returned, so a
                ' stored type with trailing spaces never matches.
                If CBPaymentTypesDAO.GetPaymentTypes().Any(Function(paymentTypeDTO) paymentTypeDTO.PaymentType = cbBatchDTO.PaymentType.Trim()) Then
                    Return True
                Else
                    AddMessage("BatchValidatorInvalidPayType", cbBatchDTO.PaymentType)
                    Return False
                End If
            End If

            cbBatchDTO.PaymentType = ""
            Return True
        End Function

    End Class

End Namespace
