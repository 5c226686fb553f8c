' Sets up the inherited account check for customers: AccountDAO returns CustomerDAO, the ledger is
' the sales ledger, and the not-found and blank cases report customer message IDs. CustomerDAO
' must be assigned before validation, because AccountDAO only hands it back.
Imports Prilelia.IxleVo.Common.Types.Interfaces
Imports Prilelia.IxleVo.Finance.Common.Data
Imports Prilelia.IxleVo.Finance.Common.Data.SL
Imports Prilelia.IxleVo.Finance.Types.Financial

Namespace Validation.FinancialTransaction.Item
Public Class ValidCustomerNew
    Inherits ValidAccountNew

    Private _CustomerDAO As ICustomerDAO

    Public Property CustomerDAO As ICustomerDAO
        Get
            Return _CustomerDAO
        End Get
        Set(ByVal value As ICustomerDAO)
            _CustomerDAO = Value
        End Set
    End Property

    Protected Overrides ReadOnly Property AccountDAO As IAccountDAO
        Get
            ' Returns Nothing if CustomerDAO was never assigned.
            Return CustomerDAO
        End Get
    End Property

    Protected Overrides ReadOnly Property ModuleLedger As ModuleLedgerEnum
        Get
            Return ModuleLedgerEnum.SalesLedger
        End Get
    End Property

    Protected Overrides ReadOnly Property NotFoundMessageID As String
        Get
            Return "ValidCustomerInvalidCustomer"
        End Get
    End Property

    Protected Overrides ReadOnly Property BlankNotAllowedMessageID As String
        Get
            Return "CustomerValidatorException.BlankCustomer"
        End Get
    End Property

End Class
End Namespace
