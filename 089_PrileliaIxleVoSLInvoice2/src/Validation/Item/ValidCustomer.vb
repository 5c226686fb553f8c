' Customer validator that exposes the base rule unchanged in this namespace.
Imports Prilelia.IxleVo.Finance.Common.Validation.FinancialTransaction.Item
Namespace Validation.Item
    Public Class ValidCustomer
        Inherits ValidCustomerNew

    End Class
End Namespace
