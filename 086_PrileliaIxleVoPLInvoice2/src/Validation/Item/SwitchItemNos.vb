' Reconciles an invoice's item number with its payment reference. An invoice that carries both
' fails when its batch neither exists yet nor calculates VAT. With the extended item-number
' setting, ItemNo is copied into PaymentReference and the length limit rises from 10 to 30. With
' the extended payment-reference setting, a blank ItemNo marks the invoice as generated.
Imports Prilelia.IxleVo.Common
Imports Prilelia.IxleVo.Finance.Types.PL
Imports Prilelia.IxleVo.Finance.Common.Validation.FinancialTransaction.Item

Namespace Validation.Item
    Public Class SwitchItemNos
        Inherits SEDTOValidatorNew(Of PLInvoiceDTO)

        Public Overrides ReadOnly Property IsCritical() As Boolean
            Get
                Return True
            End Get
        End Property

        Protected Overrides Function InternalValidate(plInvoice As PLInvoiceDTO) As Boolean

            Dim itemNoLength As Integer = 10

            With plInvoice
                If (Not String.IsNullOrWhiteSpace(.InvoiceExtra.PaymentReference) _
                AndAlso (Not String.IsNullOrWhiteSpace(.ItemNo)) _
                AndAlso Not .PLInvoiceBatchDTO.IsExist _
                AndAlso Not .PLInvoiceBatchDTO.CalculateVAT) Then
                    AddMessage("CannotUseBothPaymentReferenceAndItemNo") 'Error message on validation
                    Return False
                End If

            End With

            If DA0904Functionality.UsePrileliaExtendedItemNoFunctionality(MyBase.ProjectConfig, MyBase.SageConfig) Then
                With plInvoice
                    If (Not String.IsNullOrWhiteSpace(.ItemNo())) Then
                        .InvoiceExtra.PaymentReference = .ItemNo
                    End If
                End With
                itemNoLength = 30
            End If

            'Allow extended payment reference to be calculated for bacs export file
            If (DA0904Functionality.UseExtendedPaymentReference(Me.ProjectConfig, Me.SageConfig) AndAlso String.IsNullOrWhiteSpace(plInvoice.ItemNo)) Then
                plInvoice.IsInvoiceGenerated = True
            End If

            ' Len of Nothing is 0, so a missing ItemNo passes; a 12-character ItemNo fails at the
            ' default limit of 10 but passes at 30.
            If Len(plInvoice.ItemNo) > itemNoLength Then
                AddMessage("SwitchItemNos.LengthValidationError")
                Return False
            End If

            Return True


        End Function
    End Class

End Namespace
