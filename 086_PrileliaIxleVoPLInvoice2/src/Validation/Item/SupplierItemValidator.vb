' Checks a purchase invoice against its supplier and copies supplier defaults onto the invoice.
' The item-number and multi-company checks return at once. The blocked-supplier check only records
' a failure, so the name, alpha, VAT register, retention code and pay indicator defaults are still
' filled in. AccountDTO must already hold a SupplierDTO, or the validator throws.
Imports Prilelia.IxleVo.Common.Types
Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.IxleVo.Finance.Types.Account
Imports Prilelia.IxleVo.Finance.Types.Financial

Namespace Validation.Item
Public Class SupplierItemValidator
    Inherits Common.SEDTOValidatorNew(Of Finance.Types.PL.PLInvoiceDTO)

    Protected Overrides Function InternalValidate(plInvoiceDTO As Finance.Types.PL.PLInvoiceDTO) As Boolean
        Dim validationOK As Boolean = True
        MessageParameters = {plInvoiceDTO.ItemNo, plInvoiceDTO.Account}.ToList
        If Not ProjectConfig.DA0904 AndAlso String.IsNullOrWhiteSpace(plInvoiceDTO.ItemNo) Then
            AddMessage("SupplierItemValidator.ItemNoMissing")
            Return False
        End If
        ' With PLMULTCOMP set to YES, the account's first character must match the first character
        ' of the batch number once "PI" is removed. For example, batch PI2001 becomes 2001, so
        ' account 2ABC passes and 3ABC fails.
        If SageConfig.GetString("PLMULTCOMP") = "YES" AndAlso Left(plInvoiceDTO.Account, 1) <> Left(Replace(plInvoiceDTO.PLInvoiceBatchDTO.BatchNo, "PI", ""), 1) Then
            AddMessage("SupplierItemValidator.PLMULTCOMPWrongSupplier")
            Return False
        End If
        If plInvoiceDTO.AccountDTO Is Nothing Then
            Throw New Spring.Validation.ValidationException("SupplierItemValidator called without supplier being set")
        Else
            Dim supplier As SupplierDTO = CType(plInvoiceDTO.AccountDTO, SupplierDTO)
            If supplier.PayIndicator = "X" OrElse (ProjectConfig.DA0383 AndAlso supplier.PayIndicator = "Z") Then
                AddMessage("SupplierItemValidator.SupplierBlocked")
                validationOK = False
            End If
            If String.IsNullOrWhiteSpace(plInvoiceDTO.Name) Then
                ' Name is only filled when it is blank, but Alpha is always overwritten from the
                ' supplier.
                plInvoiceDTO.Name = supplier.Name
            End If
            plInvoiceDTO.Alpha = supplier.Alpha
            If ProjectConfig.DA0370 Then
                If String.IsNullOrWhiteSpace(plInvoiceDTO.VATRegister) Then
                    plInvoiceDTO.VATRegister = supplier.VATRegister
                End If
                ' Default supplier retention code
                If SageConfig.GetBool("CODPLRET", False) Then
                    If String.IsNullOrWhiteSpace(plInvoiceDTO.DefaultRetentionCode) Then
                        plInvoiceDTO.DefaultRetentionCode = supplier.RetentionCode
                    End If
                End If
            End If
            If ProjectConfig.DA1173 Then
                ' An indicator already set on the invoice is kept. Otherwise a supplier value of Y
                ' leaves it empty, and any other value is copied.
                If String.IsNullOrWhiteSpace(plInvoiceDTO.DA1173Extension.PayIndicator) Then
                    If supplier.PayIndicator = "Y" Then
                        plInvoiceDTO.DA1173Extension.PayIndicator = Nothing
                    Else
                        plInvoiceDTO.DA1173Extension.PayIndicator = supplier.PayIndicator
                    End If
                End If
            End If
        End If
        Return validationOK
    End Function

    Public Sub New()
        MyBase.New()
    End Sub

End Class
End Namespace
