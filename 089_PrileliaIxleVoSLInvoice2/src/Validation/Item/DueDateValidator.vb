' Fills in a missing due date on a sales invoice, and the check always passes. When no due date is
' set, it reads a credit-category setting keyed by the customer's category, or the general one
' when the category is blank. It then passes that setting and the invoice date to the inherited
' GetDueDate.
Imports Prilelia.IxleVo.Common.Types
Imports Prilelia.IxleVo.Finance.Common.Data
Imports Prilelia.IxleVo.Finance.Common.Data.CE
Imports Prilelia.IxleVo.Finance.Common.Validation.FinancialTransaction.Item
Imports Prilelia.IxleVo.Finance.Types
Imports Prilelia.IxleVo.Finance.Types.SL.DTO

Namespace Validation.Item

    Public Class DueDateValidator
        Inherits DueDateValidatorBaseNew


        Protected Overrides Function InternalValidate(transItem As Prilelia.DTO.Base.BusinessDTO) As Boolean

            Dim mySLInvoiceDTO As SLInvoiceDTO = CType(transItem, SLInvoiceDTO)

            ' get due date only if its empty
            If Not mySLInvoiceDTO.DueDate.HasValue Then

                Dim defaultCreditCategoryModuleCode As String

                ' get customer's credit category
                Dim customerDTO As Finance.Types.Data.CustomerDTO = CType(mySLInvoiceDTO.AccountDTO, Finance.Types.Data.CustomerDTO)

                If Not String.IsNullOrWhiteSpace(customerDTO.CreditCategory) Then

                    ' Trailing spaces are trimmed, so a padded category such as "A  " reads the
                    ' key "SLCREDCATA".
                    Dim moduleCode As String = "SLCREDCAT" & customerDTO.CreditCategory.TrimEnd()
                    defaultCreditCategoryModuleCode = SageConfig.GetString(moduleCode)

                Else

                    defaultCreditCategoryModuleCode = SageConfig.GetString("SLCREDCAT")

                End If

                ' Dated.Value is read without a check, so the invoice date must already be set
                ' here.
                mySLInvoiceDTO.DueDate = GetDueDate(mySLInvoiceDTO.Dated.Value, defaultCreditCategoryModuleCode)

            End If

            Return True

        End Function

    End Class


End Namespace
