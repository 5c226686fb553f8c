Namespace Validation.FinancialTransaction.Item
    ''' <summary>
    ''' Valid Invoice Account Validator
    ''' </summary>
    ''' <remarks></remarks>
    Public MustInherit Class ValidInvoiceAccount

    End Class
End Namespace
