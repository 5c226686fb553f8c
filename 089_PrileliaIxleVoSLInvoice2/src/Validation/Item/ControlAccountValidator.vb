' Gives the shared control-account check the type code "R" that this ledger's validation uses.
Namespace Validation.Item
    Public Class ControlAccountValidator
        Inherits Finance.Common.Validation.FinancialTransaction.Item.ControlAccountBaseValidatorNew

        Protected Overrides ReadOnly Property Type() As String
            Get
                Return "R"
            End Get
        End Property

    End Class
End Namespace
