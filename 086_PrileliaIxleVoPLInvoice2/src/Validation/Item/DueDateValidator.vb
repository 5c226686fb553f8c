' Fills in a missing due date on a purchase invoice from its Dated value and a payment-terms code,
' and never fails validation.
Imports Prilelia.IxleVo.Finance.Types.PL
Imports Prilelia.IxleVo.Finance.Common.Validation.FinancialTransaction.Item
Imports Prilelia.DTO.Base
Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.IxleVo.Finance.Types.Financial

Namespace Validation.Item
    <Serializable()>
    Public Class DueDateValidator
		Inherits DueDateValidatorBaseNew

        ''' <remarks>
        ''' Calculates due date based on Payment Terms in the system/the supplier
        ''' </remarks>
        Protected Overrides Function InternalValidate(objectToValidate As BusinessDTO) As Boolean

            Dim plInvoice As PLInvoiceDTO = CType(objectToValidate, PLInvoiceDTO)
            Dim finItem As IFinancialTransItem = CType(objectToValidate, IFinancialTransItem)

            ' A due date that is already set is kept, and the function returns True either way.
            If Not plInvoice.DueDate.HasValue Then
                Dim supplier As SupplierDTO
                supplier = CType(plInvoice.AccountDTO, SupplierDTO)

                ' The supplier's own payment category wins; when it is blank, the system-wide
                ' PLPAYTERMS setting is used instead. Dated must have a value, because reading
                ' .Value on an empty nullable throws.
                If Not String.IsNullOrWhiteSpace(supplier.PaymentCategory) Then
                    plInvoice.DueDate = MyBase.GetDueDate(finItem.Dated.Value, supplier.PaymentCategory)
                Else
                    plInvoice.DueDate = MyBase.GetDueDate(finItem.Dated.Value, Me.SageConfig.GetString("PLPAYTERMS"))
                End If

            End If
            Return True
        End Function

    End Class
End Namespace
