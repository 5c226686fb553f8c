Imports Prilelia.DTO.Base
Imports Prilelia.IxleVo.Common
Imports Prilelia.IxleVo.Finance.Common.Data
Imports Prilelia.IxleVo.Finance.Types.Account
Imports Prilelia.IxleVo.Finance.Types.Financial

Namespace Validation.FinancialTransaction.Item
    ''' <summary>
    ''' Check if Account Code is valid. 
    ''' <para>If it is invalid, or if Account Code is blank, error is returned.</para>
    ''' </summary>
    Public MustInherit Class ValidAccountNew
        Inherits ItemValidatorNew

#Region " Constructor(s) "
        Protected Sub New()
            MyBase.New()
        End Sub
#End Region
#Region " Methods "

#Region " Overriden Methods "

        Public Overrides ReadOnly Property IsCritical() As Boolean
            Get
                Return True
            End Get
        End Property

        ''' <summary>
        ''' Checks to see if <see cref="FinancialTransItemDTO.Account"/> supplied is a valid account code.
        ''' </summary>
        ''' <param name="financialTrans">Financial Transaction Item DTO</param>
        ''' <returns>Boolean indicating whether validation was successfull</returns>
        Protected Overrides Function InternalValidate(ByVal financialTrans As BusinessDTO) As Boolean
            ' Throws InvalidCastException if the DTO does not implement IFinancialTransItem.
            Dim financialTransItem As IFinancialTransItem = DirectCast(financialTrans, IFinancialTransItem)

            ' The parameters are set before any check, so every message added below can carry the
            ' account code.
            MessageParameters = New List(Of String)(New String() {financialTransItem.Account})

            ' Stop if account field is blank
            If Not AccountNotBlank(financialTransItem) Then
                Return False
            End If

            ' A batch from another module's ledger is rejected before any lookup; each subclass
            ' supplies the ledger it expects.
            If financialTransItem.Batch.ModuleLedger <> ModuleLedger Then
                AddMessage("NotAValidModule")
                Return False
            End If

            ' Get account with code supplied
            Dim accountCodeDTO As AccountBaseDTO = AccountDAO.GetAccount(financialTransItem.Account)

            ' Nothing means no account exists with this code.
            If accountCodeDTO Is Nothing Then
                ' Account code was invalid, however if the client can enter the name in the account field to
                ' create a new account code, then we don't need to flag this back as an error as it is correct
                ' because the account is new.
                If Not CheckNameOnInvalidAccountCode(financialTransItem) Then
                    Me.AddMessage(NotFoundMessageID, financialTransItem.Account)
                    Return False
                End If
            Else

                ' An AccountDTO already on the item is kept; the looked-up account only fills an
                ' empty one. SettlementDiscountDatesValidatorNew later reads
                ' AccountDTO.SettlementCategory.
                If financialTransItem.AccountDTO Is Nothing Then
                    financialTransItem.AccountDTO = accountCodeDTO
                End If

            End If

            Return True
        End Function

        ''' <summary>
        ''' Checks to see if <see cref="FinancialTransItemDTO.Account"/> supplied is not blank.
        ''' </summary>
        ''' <param name="transItem">Financial Transaction Item DTO</param>
        ''' <returns>Boolean indicating whether validation was successfull</returns>
        Protected Overridable Function AccountNotBlank(ByVal transItem As IFinancialTransItem) As Boolean
            ' A code of only spaces counts as blank.
            If String.IsNullOrWhiteSpace(transItem.Account) Then
                AddMessage(BlankNotAllowedMessageID)
                Return False
            End If

            Return True
        End Function

        ''' <summary>
        ''' When adding a sales order through the UI, allowing the user to enter a name in the <see cref="FinancialTransItemDTO.Account">account</see>
        ''' field to allow quick creation of accounts. However this causes the validation not to run as account code is invalid, before the name 
        ''' is entered. We therefore need to carry out additional checks to ensure the name was entered, and that the name is not the same as
        ''' the account code supplied.
        ''' </summary>
        ''' <param name="transItem">Financial Transaction Item DTO</param>
        ''' <returns>Boolean indicating whether validation was successfull</returns>
        Protected Overridable Function CheckNameOnInvalidAccountCode(ByVal transItem As IFinancialTransItem) As Boolean
            ' Subclasses that allow quick account creation override this to accept the typed name.
            Return False
        End Function

#End Region

#End Region

#Region " Mustoverride properties and methods "

        Protected MustOverride ReadOnly Property ModuleLedger() As ModuleLedgerEnum

        ''' <summary>
        ''' Gets the message id of the message that indicates that the account code is not found (invalid).
        ''' </summary>
        Protected MustOverride ReadOnly Property NotFoundMessageID() As String

        ''' <summary>
        ''' Gets the message id of the message that indicates that the account code is blank.
        ''' </summary>
        Protected MustOverride ReadOnly Property BlankNotAllowedMessageID() As String

        ''' <summary>
        ''' Gets the concrete implementaion of <see cref="IAccountDAO"/> used to invoke
        ''' methods on this interface.
        ''' </summary>
        ''' <remarks>
        ''' This method should be implemented to allow the concrete implementation
        ''' of <see cref="IAccountDAO"/> to be passed back to the abstract class.
        ''' </remarks>
        Protected MustOverride ReadOnly Property AccountDAO() As IAccountDAO

#End Region

    End Class

End Namespace
