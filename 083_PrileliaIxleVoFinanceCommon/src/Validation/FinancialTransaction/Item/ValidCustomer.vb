' Binds the account check to the customer ledger: batches must be customer-ledger batches, codes
' are looked up through CustomerDAO, and customer-specific message IDs are reported.
Imports Prilelia.IxleVo.Common
Imports Prilelia.IxleVo.Finance.Common.Data.SL
Imports Prilelia.IxleVo.Finance.Common.Data
Imports Prilelia.IxleVo.Finance.Types.Financial
Imports Prilelia.IxleVo.Finance.Types.Account

Namespace Validation.FinancialTransaction.Item
    ''' <summary>
    ''' Validates the account against incoming data
    ''' </summary>
    ''' <remarks></remarks>
    Public Class ValidCustomer
        Inherits ValidAccount

        ''' <summary>
        ''' Must be assigned before validation, since it is the only source AccountDAO returns.
        ''' </summary>
        Public Property CustomerDAO() As ICustomerDAO

#Region " Methods that overload default strategy "

        ''' <summary>
        ''' Hands the injected customer DAO to the base lookup in ValidAccount.Validate.
        ''' </summary>
        Protected Overrides ReadOnly Property AccountDAO() As IAccountDAO
            Get
                Return CustomerDAO
            End Get
        End Property

#End Region

#Region " Properties that overload abstract parents "


        Protected Overrides ReadOnly Property ModuleLedger() As ModuleLedgerEnum
            Get
                Return ModuleLedgerEnum.Customer
            End Get
        End Property

        ''' <summary>
        ''' Reported with the "Account" property name when the code is not found.
        ''' </summary>
        Protected Overrides ReadOnly Property NotFoundMessageID() As String
            Get
                Return "ValidCustomerInvalidCustomer"
            End Get
        End Property

        ''' <summary>
        ''' Reported when the code is blank, before any lookup.
        ''' </summary>
        Protected Overrides ReadOnly Property BlankNotAllowedMessageID() As String
            Get
                Return "CustomerValidatorException.BlankCustomer"
            End Get
        End Property

#End Region

    End Class

End Namespace
