' Runs the inherited yes/no check on a supplier's TransactionEmail field and reports
' InvalidTransactionEmail when the check fails.
Imports Prilelia.IxleVo.Finance.Common.Validation.Account
Imports Prilelia.IxleVo.Finance.Types

Public Class TransactionEmailValidator
    Inherits MasterBaseYesNoValidator(Of SupplierDTO)

    Private _PropertiesValidated As New List(Of String) From {"TransactionEmail"}

    ''' <summary>
    ''' Overrides the base default indexer so that it yields the supplier's TransactionEmail as the
    ''' code to test.
    ''' </summary>
    Default Public Overrides ReadOnly Property [GetCode](supplier As SupplierDTO) As String
        Get
            Return supplier.TransactionEmail
        End Get
    End Property

    Public Overrides ReadOnly Property MessageID As String
        Get
            Return "TransactionEmailValidatorException.InvalidTransactionEmail"
        End Get
    End Property

    Public Overrides ReadOnly Property PropertiesValidated As List(Of String)
        Get
            Return _PropertiesValidated
        End Get
    End Property

End Class
