' Binds the account check to the supplier ledger: batches must be supplier-ledger batches, codes
' are looked up through PLSupplierDAO, and supplier-specific message IDs are reported.
Imports Prilelia.IxleVo.Common
Imports Prilelia.IxleVo.Finance.Common.Data.PL
Imports Prilelia.IxleVo.Finance.Common.Data
Imports Prilelia.IxleVo.Finance.Types.Financial
Imports Prilelia.IxleVo.Finance.Types.Account

Namespace Validation.FinancialTransaction.Item
    ''' <summary>
    ''' Validates the account against incoming data
    ''' </summary>
    ''' <remarks></remarks>
    Public Class ValidSupplier
        Inherits ValidAccount

        ''' <summary>
        ''' Must be assigned before validation; AccountDAO returns it unchanged for the base lookup.
        ''' </summary>
        Public Property PLSupplierDAO() As ISupplierDAO

        Protected Overrides ReadOnly Property AccountDAO() As IAccountDAO
            Get
                Return PLSupplierDAO
            End Get
        End Property


        Protected Overrides ReadOnly Property ModuleLedger() As ModuleLedgerEnum
            Get
                Return ModuleLedgerEnum.Supplier
            End Get
        End Property

        ''' <summary>
        ''' Reported with the "Account" property name when the code is not found.
        ''' </summary>
        Protected Overrides ReadOnly Property NotFoundMessageID() As String
            Get
                Return "AccountValidator.SupplierNotFound"
            End Get
        End Property

        ''' <summary>
        ''' Reported when the code is blank, before any lookup.
        ''' </summary>
        Protected Overrides ReadOnly Property BlankNotAllowedMessageID() As String
            Get
                Return "SupplierItemValidator.SupplierCodeMissing"
            End Get
        End Property

    End Class
End Namespace
