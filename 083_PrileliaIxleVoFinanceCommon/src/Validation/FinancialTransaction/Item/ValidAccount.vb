' Template for validating an item's account code against one ledger, where subclasses supply the
' ledger, the data access object and the message IDs. Validate rejects a blank code, then an item
' whose batch belongs to another ledger, and only then looks the code up, so the lookup never sees
' a blank code or a foreign ledger. A found account is stored in AccountDTO, where later
' validators such as the settlement discount checks read its settlement category.
Imports Prilelia.API.Types
Imports Prilelia.IxleVo.Common
Imports Prilelia.IxleVo.Finance.Common.Data
Imports Prilelia.IxleVo.Finance.Types.Financial
Imports Prilelia.IxleVo.Finance.Types.Account

Namespace Validation.FinancialTransaction.Item
    ''' <summary>
    ''' Validates the account against incoming data
    ''' </summary>
    ''' <remarks></remarks>
    Public MustInherit Class ValidAccount
        Inherits ItemValidator

        Protected Overrides Function Validate(ByVal financialTransItem As IFinancialTransItem) As Boolean
            Dim account As AccountBaseDTO

            If Not AccountNotBlank(financialTransItem) Then
                Return False
            End If

            If financialTransItem.Batch.ModuleLedger <> ModuleLedger Then
                AddMessage("NotAValidModule")
                Return False
            End If

            account = AccountDAO.GetAccount(financialTransItem.Account)
            If account Is Nothing Then
                ' An unknown code fails unless a subclass overrides CheckNameOnInvalidAccountCode
                ' to accept it; when accepted this way, AccountDTO is not assigned.
                If Not CheckNameOnInvalidAccountCode(financialTransItem) Then
                    AddMessage(NotFoundMessageID, "Account")
                    Return False
                Else
                    Return True
                End If
            Else
                financialTransItem.AccountDTO = account
                Return True
            End If

        End Function


        Protected Overridable Function AccountNotBlank(ByVal transItem As IFinancialTransItem) As Boolean

            If String.IsNullOrWhiteSpace(transItem.Account) Then
                AddMessage(BlankNotAllowedMessageID)
                Return False
            End If

            Return True

        End Function

        ''' <summary>
        ''' Hook for subclasses; the default makes every unknown code fail.
        ''' </summary>
        Protected Overridable Function CheckNameOnInvalidAccountCode(ByVal transItem As IFinancialTransItem) As Boolean
            ' By default, return false.
            Return False
        End Function

        Protected MustOverride ReadOnly Property ModuleLedger() As ModuleLedgerEnum

        Protected MustOverride ReadOnly Property NotFoundMessageID() As String

        Protected MustOverride ReadOnly Property BlankNotAllowedMessageID() As String

        Protected MustOverride ReadOnly Property AccountDAO() As IAccountDAO

    End Class
End Namespace
