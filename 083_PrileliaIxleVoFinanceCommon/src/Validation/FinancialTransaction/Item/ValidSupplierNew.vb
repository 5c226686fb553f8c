' Sets up the inherited account check for suppliers: AccountDAO returns PLSupplierDAO, the ledger
' is the purchase ledger, and the not-found and blank-code cases report supplier message IDs. Only
' the data source, ledger and message keys differ from the customer variant; the checking itself
' is inherited.
Imports Prilelia.IxleVo.Finance.Common.Data
Imports Prilelia.IxleVo.Finance.Common.Data.PL
Imports Prilelia.IxleVo.Finance.Types.Financial

Namespace Validation.FinancialTransaction.Item
Public Class ValidSupplierNew
    Inherits ValidAccountNew

    Private _PLSupplierDAO As ISupplierDAO

    Public Property PLSupplierDAO As ISupplierDAO
        Get
            Return _PLSupplierDAO
        End Get
        Set(ByVal value As ISupplierDAO)
            _PLSupplierDAO = value
        End Set
    End Property

    Protected Overrides ReadOnly Property AccountDAO As IAccountDAO
        Get
            ' PLSupplierDAO must be assigned before validation runs.
            Return PLSupplierDAO
        End Get
    End Property

    Protected Overrides ReadOnly Property ModuleLedger As ModuleLedgerEnum
        Get
            Return ModuleLedgerEnum.PurchaseLedger
        End Get
    End Property

    Protected Overrides ReadOnly Property NotFoundMessageID As String
        Get
            Return "AccountValidator.SupplierNotFound"
        End Get
    End Property

    Protected Overrides ReadOnly Property BlankNotAllowedMessageID As String
        Get
            Return "SupplierItemValidator.SupplierCodeMissing"
        End Get
    End Property

End Class
End Namespace
